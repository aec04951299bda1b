''' <summary>
''' Lets the user choose, from several saved analysis files, the one whose final position is closest
''' to the real end of the game. On activation, when the form's Tag is True, LoadDati parses each
''' file in VKTerminali into a grid row holding a move count and a frame number. Tag is then set to
''' False, which stops a reload and lets selection changes take effect. Each selection loads that
''' frame in frmMain and redraws the file's position on the mini board through LoadPosizione. OK and
''' Cancel both end in Pulizia, which keeps one file, recycles the others and leaves the kept row's
''' move count in Tag.
''' </summary>
Public Class frmEndgame

#Region "Funzioni locali"

    ''' <summary>
    ''' Returns {moves, frame}, and each part stays D("n/a") when its label is absent or the file
    ''' can't be read. The frame is searched only after the "[moves]" marker, so it belongs to that
    ''' block.
    ''' </summary>
    Private Function LoadDati(ByVal FileName As String) As String()
        Dim IndexPos As Integer, FrameIndex As String, TurniIndex As String, Pezzo As String

        FrameIndex = D("n/a")
        TurniIndex = D("n/a")
        Pezzo = ""
        Try
            Dim fr As New System.IO.StreamReader(FileName)
            Pezzo = fr.ReadToEnd()
            fr.Close()
        Catch ex As Exception
            ' lascia tutto vuoto...
        End Try
        If Not String.IsNullOrEmpty(Pezzo) Then
            IndexPos = InStr(Pezzo, D("Positions : "))
            If IndexPos > 0 Then
                ' The value runs from the end of the label to the next CRLF.
                TurniIndex = Mid(Pezzo, IndexPos + Len(D("Positions : ")), InStr(IndexPos, Pezzo, vbCrLf) - IndexPos - Len(D("Positions : ")))
            End If
            IndexPos = InStr(Pezzo, "[" & TurniIndex & "]")
            If IndexPos > 0 Then
                ' Legge il frame della posizione...
                IndexPos = InStr(IndexPos, Pezzo, D("Frame ....: "))
                If IndexPos > 0 Then
                    FrameIndex = Mid(Pezzo, IndexPos + Len(D("Frame ....: ")), InStr(IndexPos, Pezzo, vbCrLf) - IndexPos - Len(D("Frame ....: ")))
                End If
            End If
        End If
        IndexPos = CInt(Val(FrameIndex))
        ' For example, 12345 becomes "12,345" with the culture's separator; the row Tag strips it
        ' again.
        If IndexPos > 999 Then FrameIndex = Format(IndexPos, "#,###,##0")
        Return {TurniIndex, FrameIndex}

    End Function

    ''' <summary>
    ''' Parses the board text after IndiceMossa into Posizione slot 1000, draws it, and puts a red
    ''' marker on the move that was read.
    ''' </summary>
    Private Sub LoadPosizione(ByVal FileName As String, ByVal IndiceMossa As String)
        Dim i As Integer, j As Integer, IndexPos As Integer
        Dim P As New System.Drawing.Point(-1, -1)
        Dim DatoS As String, Pezzo As String

        Pezzo = ""
        Try
            Dim fr As New System.IO.StreamReader(FileName)
            Pezzo = fr.ReadToEnd()
            fr.Close()
        Catch ex As Exception
            ' lascia tutto vuoto...
        End Try
        ' Clearing the slot first means a file without the block shows an empty board.
        For j = 0 To frmMain.DG1
            For i = 0 To frmMain.DG1
                frmMain.Partita.Posizione(i, j, 1000) = 0
            Next
        Next
        IndexPos = InStr(Pezzo, IndiceMossa)
        If IndexPos > 0 Then
            ' Legge la mossa della posizione, se gioca o passa...
            i = InStr(IndexPos, Pezzo, D("Move .....: "))
            If i > 0 Then
                ' Reads up to Max(Len("Pass"), 3) characters, starting 4 past the label, and trims
                ' them for Go2XY. Otherwise P stays (-1, -1) and no marker is drawn.
                P = frmMain.Go2XY(Trim(Mid(Pezzo, i + Len(D("Move .....: ")) + 4, Math.Max(Len(D("Pass")), 3))))
            End If
            ' Legge la posizione della mossa...
            IndexPos = InStr(IndexPos, Pezzo, Strings.Left("   A B C D E F G H J K L M N O P Q R S T", 2 * (frmMain.DG + 1)))
            If IndexPos > 0 Then
                ' Skips the header and its line break, which is 42 characters for DG = 19.
                IndexPos += 2 * (frmMain.DG + 2)
                Pezzo = Mid(Pezzo, IndexPos)
                For j = 0 To frmMain.DG1
                    IndexPos = InStr(Pezzo, vbCrLf)
                    If IndexPos > 1 Then
                        DatoS = Strings.Left(Pezzo, IndexPos - 1)
                        ' Drops the 3-character row label. Each point then takes 2 characters: "●"
                        ' gives 1, "o" gives -1 and anything else leaves 0.
                        DatoS = Strings.Right(DatoS, Len(DatoS) - 3)
                        For i = 0 To frmMain.DG1
                            If DatoS.StartsWith("●") Then frmMain.Partita.Posizione(i, j, 1000) = 1
                            If DatoS.StartsWith("o") Then frmMain.Partita.Posizione(i, j, 1000) = -1
                            DatoS = Strings.Right(DatoS, Len(DatoS) - 2)
                        Next
                        ' Advances by a fixed width of 2 * (DG + 3) + 1 characters, which is 45
                        ' for DG = 19. This only works if every row has that width.
                        Pezzo = Strings.Right(Pezzo, Len(Pezzo) - 2 * (frmMain.DG + 3) - 1)
                    End If
                Next
            End If
        End If
        ' Disegna la posizione...
        frmMain.DisegnaMiniGoban(1000, -1, -1, True)
        If P.X >= 0 And P.Y >= 0 And P.X <= frmMain.DG1 And P.Y <= frmMain.DG1 Then
            Dim g As System.Drawing.Graphics
            Dim Lato As Integer, Delta As Integer

            g = Drawing.Graphics.FromImage(frmMain.picStones.Image)
            ' With DG = 19, Lato is 13 and 19 * 13 = 247, so there is no centring offset and Delta
            ' is 0. With DG = 9, Lato is 27 and the offset is (247 - 243) \ 2 = 2, plus a Delta of
            ' 1.
            Lato = 247 \ frmMain.DG
            Delta = 1
            If frmMain.DG = 19 Then Delta = 0
            g.FillRectangle(Brushes.Red, New Rectangle(20 + (247 - frmMain.DG * Lato) \ 2 + Delta + P.X * Lato + Lato \ 4, 20 + P.Y * Lato + Lato \ 3, 2 * (Lato \ 4) + 1, 2 * (Lato \ 6) + 1))
            frmMain.picStones.Refresh()
            g.Dispose()
        End If
        frmMain.DisegnaDecorazioniGoban(True, True, FontStyle.Bold, frmMain.DG * P.Y + P.X, True)

    End Sub

    ''' <summary>
    ''' Keeps the file at Selezione, sends the other files to the recycle bin, records the kept
    ''' row's move count in Tag and closes.
    ''' </summary>
    Private Sub Pulizia(ByVal Selezione As Integer)
        Dim i As Integer, FileKeep As String

        FileKeep = VKTerminali(Selezione)
        Me.Cursor = Cursors.WaitCursor
        ' Deletion errors are ignored, so one failing file does not stop the rest.
        On Error Resume Next
        For i = 0 To VKTerminali.Count - 1
            If i <> Selezione Then FileIO.FileSystem.DeleteFile(VKTerminali(i), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
        Next
        On Error GoTo 0
        VKTerminali.Clear()
        VKTerminali.Add(FileKeep)
        ' Tag now carries the result rather than the reload flag.
        Me.Tag = CStr(dgvVK.Item(0, Selezione).Value)
        Me.Cursor = Cursors.Default
        Me.Close()

    End Sub

#End Region

#Region "Funzioni Pubbliche"

    Private Sub Traduzione()
        ' Imposta le lingue...
        Me.Text = "VideoKifu - " + D("End game")
        dgvVK.Columns.Item(0).HeaderText = D("Moves")
        dgvVK.Columns.Item(1).HeaderText = D("Frames")
        ' Messaggio e comandi...
        lblVK.Text = D("It looks like the game ended before the analysis was stopped. Please, select the position most resembling the real final one (further edits will be possible later).")
        cmdOK.Text = D("&OK")
        cmdAnnulla.Text = D("&Cancel")

    End Sub

#End Region

#Region "Gestione eventi"

    Private Sub frmEndgame_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        Dim Dato(1) As String

        If CBool(Me.Tag) Then
            ' Carica i dati...
            dgvVK.Rows.Clear()
            For i As Integer = 0 To VKTerminali.Count - 1
                Dato = LoadDati(VKTerminali(i))
                dgvVK.Rows.Add(Dato(0), Dato(1))
                dgvVK.Rows.Item(i).HeaderCell.Value = Format(i + 1, "")
                ' Separators are removed so Val in SelectionChanged reads the whole number, e.g.
                ' "12,345" gives 12345.
                dgvVK.Rows.Item(i).Tag = Dato(1).Replace(",", "").Replace(".", "")
            Next
            ' SelectionChanged ignores events while Tag is True, so adding rows loads nothing.
            ' Clearing Tag before setting CurrentCell makes the last row load.
            Me.Tag = False
            dgvVK.CurrentCell = dgvVK.Rows(Math.Max(0, dgvVK.Rows.Count - 1)).Cells(0)
        End If

    End Sub

    Private Sub frmEndgame_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Traduzione()
        cmdOK.Image = frmMain.imlIcone.Images.Item("OK.png")
        cmdAnnulla.Image = frmMain.imlIcone.Images.Item("Cancel.png")

    End Sub

    Private Sub cmdAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAnnulla.Click
        ' Cancel keeps the last file, the same row for which OK is disabled.
        Pulizia(VKTerminali.Count - 1)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Pulizia(dgvVK.SelectedRows(0).Index)
    End Sub

    Private Sub dgvVK_SelectionChanged(sender As Object, e As EventArgs) Handles dgvVK.SelectionChanged
        ' Mono also raises this while the selection is empty, between the old row and the new.
        If Not CBool(Me.Tag) AndAlso dgvVK.SelectedRows.Count > 0 Then
            frmMain.LoadFrame(CInt(Val(dgvVK.Rows.Item(dgvVK.SelectedRows(0).Index).Tag)))
            ' The block marker is the move count minus one, e.g. 120 gives "[119]".
            LoadPosizione(VKTerminali(dgvVK.SelectedRows(0).Index), "[" & Val(CStr(dgvVK.Item(0, dgvVK.SelectedRows(0).Index).Value)) - 1 & "]")
            ' OK is disabled on the last row and on any row where either value is n/a.
            cmdOK.Enabled = (dgvVK.SelectedRows(0).Index <> dgvVK.Rows.Count - 1) And (CStr(dgvVK.Item(0, dgvVK.SelectedRows(0).Index).Value) <> D("n/a")) And (CStr(dgvVK.Item(1, dgvVK.SelectedRows(0).Index).Value) <> D("n/a"))
        End If

    End Sub

#End Region

End Class
