' Event handlers of the main form for editing the move list, placing the webcam window, laying out
' the game-information fields, closing, keyboard input and start-up. The Load handler prepares the
' state that the other handlers rely on. It fills the lookup tables, sizes the Partita arrays,
' records the designer positions in DR and control Tags, and applies the default and saved
' settings. Removing a move shifts the per-move game data down by one, recomputes the handicap and
' rebuilds the position. During grid calibration, Esc and the arrow keys reshape or move the grid
' through GobanEsteso and GobanEstInd and then redraw it.
Imports System.Drawing.Imaging
Imports System.IO
Imports DirectShowLib
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Util

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes the selected move row after confirmation, then shifts the following per-move data up
    ''' one slot so it stays aligned with the grid rows.
    ''' </summary>
    Private Sub cmdTogli_Click(sender As Object, e As EventArgs) Handles cmdTogli.Click

        Dim i, N As Int32

        N = lstMosse.CurrentCell.RowIndex

        ' The last grid row is never removed; N must lie between 0 and Rows.Count - 2.
        If N >= 0 And N <= lstMosse.Rows.Count - 2 Then
            ' A sender whose text starts with the literal tested here skips the confirmation box
            ' and, further down, the reselection of a row; any other sender must answer something
            ' other than No.
            If sender.ToString.StartsWith("VideoKifu") _
            OrElse MsgBox(D("Remove selected row", -1) + " (" + Trim(CStr(lstMosse(0, N).Value) + CStr(lstMosse(1, N).Value)) + ")?", vbYesNo + vbQuestion + vbDefaultButton2, "VideoKifu by Anna Verdi & Marco Neri - " + D("Warning!", -1)) <> MsgBoxResult.No Then

                lstMosse.Rows.RemoveAt(N)

                ' Example: with 7 rows, removing row 3 leaves 6, so i runs 3 to 4 and copies data
                ' 4→3 and 5→4.
                For i = N To lstMosse.Rows.Count - 2
                    CopiaPartitaSenzaPosizione(i + 1, i)
                Next

                ' The handicap is derived again from the shortened list before the position is
                ' rebuilt, since the removed row may have affected it.
                H = HandicapDaLista(True)
                HandicapSet(H)

                ' The current row is read again because RemoveAt moves the current cell.
                N = lstMosse.CurrentCell.RowIndex

                RicostruzionePosizioneELista(True)

                ' With no first white move left in the list, the phase drops back to waiting for
                ' it, but only if it had already reached stone search or later.
                If IndicePrimaBianca() < 0 And Fase >= F_RicercaPietre Then
                    Fase = F_AttesaPrimaBianca
                End If

                If Not sender.ToString.StartsWith("VideoKifu") Then
                    ' Reselecting the row and calling both grid handlers directly refreshes the
                    ' display as if the user had clicked the move.
                    lstMosse.CurrentCell = lstMosse.Rows(N).Cells(1)
                    lstMosse_SelectionChanged(Me, EventArgs.Empty)
                    lstMosse_CellClick(Me, New DataGridViewCellEventArgs(1, N))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the webcam window next to the button, clamped to the screen; without a source it only
    ''' beeps.
    ''' </summary>
    Private Sub cmdWebcam_Click(sender As Object, e As EventArgs) Handles cmdWebcam.Click

        If Analisi = A_NessunaSorgente Then
            Beep()
        Else
            ' The tab container is disabled and the crop is computed before the window is shown.
            tabContenitore.Enabled = False

            CalcolaRitaglio()

            ' The window's right edge is aligned with the button's right edge (+6 px) and its top
            ' is placed 58 px below the button's top.
            frmWebcam.Left = Me.Left + tabContenitore.Left + cmdWebcam.Left + cmdWebcam.Width - frmWebcam.Width + 6
            frmWebcam.Top = Me.Top + tabContenitore.Top + cmdWebcam.Top + 58

            ' Clamping keeps the whole window on the screen bounds: first the right or bottom
            ' overflow is pulled back, then a negative left or top is set to 0.
            If frmWebcam.Left + frmWebcam.Width > My.Computer.Screen.Bounds.Width Then
                frmWebcam.Left = My.Computer.Screen.Bounds.Width - frmWebcam.Width
            End If
            If frmWebcam.Left < 0 Then
                frmWebcam.Left = 0
            End If

            If frmWebcam.Top + frmWebcam.Height > My.Computer.Screen.Bounds.Height Then
                frmWebcam.Top = My.Computer.Screen.Bounds.Height - frmWebcam.Height
            End If
            If frmWebcam.Top < 0 Then
                frmWebcam.Top = 0
            End If

            frmWebcam.Show()
        End If

    End Sub

    Private Sub fraFlusso_Paint(sender As Object, e As PaintEventArgs) Handles fraFlusso.Paint

        ' Redraws the group box frame with a 1 px black border; the other two Paint handlers do
        ' the same for their boxes.
        DrawFlattedGroupBox(e.Graphics, fraFlusso, Color.Black, 1)

    End Sub

    Private Sub fraFrame_Paint(sender As Object, e As PaintEventArgs) Handles fraFrame.Paint

        DrawFlattedGroupBox(e.Graphics, fraFrame, Color.Black, 1)

    End Sub

    ''' <summary>
    ''' Spreads the width gained or lost since design time (S) over three rows of fields, moving
    ''' each field by the shares to its left and widening it by its own share.
    ''' </summary>
    Private Sub fraInformazioni_SizeChanged(sender As Object, e As EventArgs) Handles fraInformazioni.SizeChanged

        Dim Larghezze(4) As Int32
        Dim S As Int32

        ' DR(0) is the design width of the box, so S is zero at the original size and negative
        ' when the box is narrower.
        S = (fraInformazioni.Width - DR(0))

        ' First row, thirds/sixth/third with the remainder last. Example: S = 61 gives 20, 10, 20,
        ' 11. Integer division truncates toward zero, so S = -7 gives -2, -1, -2, -2; the
        ' remainder always makes the shares sum to S.
        Larghezze(0) = S \ 3
        Larghezze(1) = S \ 6
        Larghezze(2) = S \ 3
        Larghezze(3) = S - Larghezze(0) - Larghezze(1) - Larghezze(2)
        txtBianco.Left = DR(3)
        txtBianco.Width = DR(2) + Larghezze(0)
        ' Each label keeps its design offset DR(1) from its field.
        lblBianco.Left = txtBianco.Left + DR(1)
        cboRankBianco.Left = DR(4) + Larghezze(0)
        txtTeamBianco.Left = DR(6) + Larghezze(0)
        txtTeamBianco.Width = DR(5) + Larghezze(1)
        lblTeamBianco.Left = txtTeamBianco.Left + DR(1)

        txtNero.Left = DR(8) + Larghezze(0) + Larghezze(1)
        txtNero.Width = DR(7) + Larghezze(2)
        lblNero.Left = txtNero.Left + DR(1)
        cboRankNero.Left = DR(9) + Larghezze(0) + Larghezze(1) + Larghezze(2)
        txtTeamNero.Left = DR(11) + Larghezze(0) + Larghezze(1) + Larghezze(2)
        txtTeamNero.Width = DR(10) + Larghezze(3)
        lblTeamNero.Left = txtTeamNero.Left + DR(1)

        ' Second row, tenths and a fifth. Example: S = 100 gives 10, 10, 20, remainder 50 for the
        ' byoyomi field, and 10 for the result combo.
        Larghezze(0) = S \ 10
        Larghezze(1) = S \ 10
        Larghezze(2) = S \ 5
        Larghezze(4) = S \ 10
        Larghezze(3) = S - Larghezze(0) - Larghezze(1) - Larghezze(2) - Larghezze(4)
        cboKomi.Left = DR(12)
        cboKomi.Width = DR(13) + Larghezze(0)
        lblKomi.Left = cboKomi.Left + DR(1)

        ' The handicap combo only moves and is never widened.
        cboHandicap.Left = DR(14) + Larghezze(0)
        lblHandicap.Left = cboHandicap.Left + DR(1)

        cmdRegole.Left = DR(15) + Larghezze(0)
        cmdRegole.Width = DR(16) + Larghezze(1)
        lblRegole.Left = cmdRegole.Left + DR(1)

        txtTempo.Left = DR(17) + Larghezze(0) + Larghezze(1)
        txtTempo.Width = DR(18) + Larghezze(2)
        lblTempo.Left = txtTempo.Left + DR(1)

        txtByoyomi.Left = DR(19) + Larghezze(0) + Larghezze(1) + Larghezze(2)
        txtByoyomi.Width = DR(20) + Larghezze(3)
        lblByoyomi.Left = txtByoyomi.Left + DR(1)

        cboEsito.Left = DR(21) + Larghezze(0) + Larghezze(1) + Larghezze(2) + Larghezze(3)
        cboEsito.Width = DR(22) + Larghezze(4)
        lblEsito.Left = cboEsito.Left + DR(1)

        ' Third row, 10%/20%/20%/10%, with the remainder going to the title. Example: S = 100
        ' gives 10, 20, 20, 10, 40.
        Larghezze(0) = S \ 10
        Larghezze(1) = S \ 5
        Larghezze(2) = S \ 5
        Larghezze(3) = S \ 10
        Larghezze(4) = S - Larghezze(0) - Larghezze(1) - Larghezze(2) - Larghezze(3)
        txtLuogo.Left = DR(23)
        txtLuogo.Width = DR(24) + Larghezze(0)
        lblLuogo.Left = txtLuogo.Left + DR(1)

        txtData.Left = DR(25) + Larghezze(0)
        txtData.Width = DR(26) + Larghezze(1)
        lblData.Left = txtData.Left + DR(1)

        txtEvento.Left = DR(27) + Larghezze(0) + Larghezze(1)
        txtEvento.Width = DR(28) + Larghezze(2)
        lblEvento.Left = txtEvento.Left + DR(1)

        txtTurno.Left = DR(29) + Larghezze(0) + Larghezze(1) + Larghezze(2)
        txtTurno.Width = DR(30) + Larghezze(3)
        lblTurno.Left = txtTurno.Left + DR(1)

        txtTitolo.Left = DR(31) + Larghezze(0) + Larghezze(1) + Larghezze(2) + Larghezze(3)
        txtTitolo.Width = DR(32) + Larghezze(4)
        lblTitolo.Left = txtTitolo.Left + DR(1)

    End Sub

    Private Sub fraPartita_Paint(sender As Object, e As PaintEventArgs) Handles fraPartita.Paint

        DrawFlattedGroupBox(e.Graphics, fraPartita, Color.Black, 1)

    End Sub

    ''' <summary>
    ''' End terminates the whole process once the form has closed.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        End

    End Sub

    ''' <summary>
    ''' Only a close started by the user is confirmed and cleaned up here; answering No cancels the
    ''' close and skips all cleanup.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Dim Esistente As Boolean = False

        If e.CloseReason = CloseReason.UserClosing Then
            If MsgBox(OGSExitMessage() + D("Exit VideoKifu", -1) + "?", vbYesNo + vbQuestion + vbDefaultButton2, "VideoKifu by Anna Verdi & Marco Neri - " + D("Warning!", -1)) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
            ' ChiusuraEffettuata keeps the cleanup from running a second time.
            If Not ChiusuraEffettuata Then
                ' The broadcast timer is stopped before anything is saved.
                tmrVKTV.Enabled = False

                ' The analysis is saved only while Status is strictly between S_Start and S_End
                ' and it was not loaded from a .vk file.
                If Status > S_Start And Status < S_End And Not CaricatoVK Then
                    SaveVK(Esistente)
                End If

                PuliziaFile(False)
                SaveINI()
                If VKTV.FTPEnabled Then
                    ' Status is set to S_End before the final broadcast upload, so the upload
                    ' carries the ended state.
                    Status = S_End
                    SaveVKTV(True, False)
                End If
                PuliziaControlli()
                TerminaTutto()
            End If
        End If

    End Sub

    ''' <summary>
    ''' F1 opens the PDF read-me from HomePath (Ctrl+F1 opens the info dialog); F2 activates column
    ''' 1 of the current move row; Ctrl+plus enlarges the frame.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.F1 Then
            If e.Control Then '<Ctrl+F1>
                cmdInfo_Click(Me, EventArgs.Empty)
            Else
                Try
                    Process.Start(HomePath + D("ReadMe.EN", -1) + ".pdf")
                Catch ex As Exception
                    ' If the PDF can't be started, the exception is absorbed and the only feedback
                    ' is a beep.
                    Beep()
                End Try
            End If
        End If
        If e.KeyCode = Keys.F2 Then
            lstMosse.CurrentCell = lstMosse(1, lstMosse.CurrentCell.RowIndex)
            lstMosse_CellContentClick(Me, New DataGridViewCellEventArgs(1, lstMosse.CurrentCell.RowIndex))
        End If
        If e.KeyCode = Keys.Oemplus And e.Control Then '<Ctrl+"+">
            IngrandimentoFrame(False, True)
        End If

    End Sub

    Private Sub frmMain_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        ' While the grid confirmation button is visible, Esc restores the grid and changes one of
        ' its settings; otherwise Esc calls IngrandimentoFrame(True, False).
        If e.KeyChar = ChrW(Keys.Escape) Then '<Esc>
            If cmdConfermaGriglia.Visible Then
                RipristinaMiniGoban()

                If Fase = F_RiconoscimentoGriglia Then
                    ' During grid recognition, DG cycles 9 → 13 → 19 → 9, and any other value
                    ' restarts at 19; DG1 is always kept one less.
                    Select Case DG
                        Case 9
                            DG = 13
                        Case 13
                            DG = 19
                        Case 19
                            DG = 9
                        Case Else
                            DG = 19
                    End Select
                    DG1 = DG - 1
                    cmdConfermaGriglia.Text = D("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." + vbCrLf +
                                                "<Esc> to restore the grid and change its size (at the moment: ###x###).", -1).Replace("###", Format(DG))
                Else
                    ' The spacing type can only be toggled when all four SpaziHT values for the
                    ' current Numero are positive; otherwise it is forced off.
                    If Partita.SpaziHT(DG1, 0, Numero) > 0 And Partita.SpaziHT(DG1, 1, Numero) > 0 And Partita.SpaziHT(DG1, 2, Numero) > 0 And Partita.SpaziHT(DG1, 3, Numero) > 0 Then
                        SpaziaturaHT = Not SpaziaturaHT
                    Else
                        SpaziaturaHT = False
                    End If
                    If SpaziaturaHT Then
                        cmdConfermaGriglia.Text = D("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." + vbCrLf +
                                                    "<Esc> to restore the grid and change spacing type (at the moment: computed spacing).", -1)
                    Else
                        cmdConfermaGriglia.Text = D("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." + vbCrLf +
                                                    "<Esc> to restore the grid and change spacing type (at the moment: projective spacing).", -1)
                    End If
                End If

                InizializzaMiniMediGoban()
                ' Math.Max keeps the drawn index at 0 when the list has fewer than two rows.
                DisegnaMiniGoban(Math.Max(lstMosse.Rows.Count - 2, 0), -1, -1, False)
                ' Only the four corners of Goban are restored, at (0,0), (DG1,0), (0,DG1) and
                ' (DG1,DG1), from the stored Vertici; the grid is then recomputed from them.
                For x As Int32 = 0 To 1
                    For y As Int32 = 0 To 1
                        Goban(x * DG1, y * DG1) = Partita.Vertici(x, y, Numero)
                    Next
                Next
                CalcolaGrigliaDaVertici(Goban, False, True)
                DisegnaGrigliaCalibrazione(True, True)
            Else
                IngrandimentoFrame(True, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The arrow keys either shift the calibration grid one line across GobanEsteso or, when
    ''' fraPartita.Tag holds a vertex, nudge that vertex by one pixel. They also set PosN while its
    ''' button is shown.
    ''' </summary>
    Private Sub frmMain_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        Dim P As Point

        If IsNothing(fraPartita.Tag) Then
            If cmdConfermaGriglia.Visible Then

                Select Case e.KeyCode
                    Case Keys.Right
                        ' The window of DG lines may reach index 35. Example: DG = 19 (DG1 = 18)
                        ' lets X grow only while X < 17. The check looks at the line that would
                        ' become the new edge, index X + DG.
                        If GobanEstInd.X < 35 - DG1 Then
                            ' A line whose RH is (0,0) counts as missing, so the move is refused.
                            If GobanEsteso(GobanEstInd.X + DG, 0).RH <> New PointF(0, 0) Then
                                GobanEstInd.X += 1
                                ' If CalcolaGobanDaEsteso fails for the new window, the index is
                                ' put back and nothing is redrawn.
                                If Not CalcolaGobanDaEsteso(Goban, GobanEsteso, GobanEstInd, True, False, False) Then
                                    GobanEstInd.X -= 1
                                Else
                                    DisegnaGrigliaCalibrazione(True, True)
                                End If
                            End If
                        End If
                    Case Keys.Up
                        If GobanEstInd.Y > 0 Then
                            If GobanEsteso(GobanEstInd.Y - 1, 1).RH <> New PointF(0, 0) Then
                                GobanEstInd.Y -= 1
                                If Not CalcolaGobanDaEsteso(Goban, GobanEsteso, GobanEstInd, True, False, False) Then
                                    GobanEstInd.Y += 1
                                Else
                                    DisegnaGrigliaCalibrazione(True, True)
                                End If
                            End If
                        End If
                    Case Keys.Left
                        If GobanEstInd.X > 0 Then
                            If GobanEsteso(GobanEstInd.X - 1, 0).RH <> New PointF(0, 0) Then
                                GobanEstInd.X -= 1
                                If Not CalcolaGobanDaEsteso(Goban, GobanEsteso, GobanEstInd, True, False, False) Then
                                    GobanEstInd.X += 1
                                Else
                                    DisegnaGrigliaCalibrazione(True, True)
                                End If
                            End If
                        End If
                    Case Keys.Down
                        If GobanEstInd.Y < 35 - DG1 Then
                            If GobanEsteso(GobanEstInd.Y + DG, 1).RH <> New PointF(0, 0) Then
                                GobanEstInd.Y += 1
                                If Not CalcolaGobanDaEsteso(Goban, GobanEsteso, GobanEstInd, True, False, False) Then
                                    GobanEstInd.Y -= 1
                                Else
                                    DisegnaGrigliaCalibrazione(True, True)
                                End If
                            End If
                        End If
                End Select
                ' Focus goes back to the confirmation button unless cmdExit or cmdInfo holds it.
                If Not cmdExit.Focused And Not cmdInfo.Focused Then
                    cmdConfermaGriglia.Select()
                End If
            End If
        Else
            P = CType(fraPartita.Tag, Point)

            ' The Tag gives vertex indices; P is replaced by that vertex's pixel position in the
            ' frame.
            P = Goban(P.X, P.Y)
            Select Case e.KeyCode
                Case Keys.Right
                    ' The moved point is clamped to the current frame: 0 to Width - 1 and 0 to
                    ' Height - 1.
                    If P.X < FileAttuale.Width - 1 Then
                        P.X += 1
                    End If
                Case Keys.Up
                    If P.Y > 0 Then
                        P.Y -= 1
                    End If
                Case Keys.Left
                    If P.X > 0 Then
                        P.X -= 1
                    End If
                Case Keys.Down
                    If P.Y < FileAttuale.Height - 1 Then
                        P.Y += 1
                    End If
            End Select

            If Not cmdExit.Focused And Not cmdInfo.Focused Then
                cmdConfermaGriglia.Select()
            End If

            Ricalibra(P)
            ' Image pixels are scaled to picFrame coordinates. Example: a 1280-px-wide image in a
            ' 640-px box maps x = 300 to 150.
            DisegnaZoom(New PointF(P.X * picFrame.Width / picFrame.Image.Width, P.Y * picFrame.Height / picFrame.Image.Height), True, True)
        End If
        ' Independent of the branches above: while the black-position button is visible, an arrow
        ' key sets PosN to the compass letter of its direction.
        If cmdPosizioneNero.Visible Then
            Select Case e.KeyCode
                Case Keys.Right
                    PosN = "E"
                Case Keys.Down
                    PosN = "S"
                Case Keys.Left
                    PosN = "W"
                Case Keys.Up
                    PosN = "N"
            End Select
            DisegnaPosN(False)
        End If
        If e.KeyCode = Keys.Snapshot Then '<Print Screen>
            Try
                ' In the S_Kifu status there is no frame to save, so the key only beeps; the PNG
                ' is named after the current frame index.
                If Status <> S_Kifu Then
                    Cursor = Cursors.WaitCursor
                    ' Through a FileStream, whose path Mono maps as the other files' ("\" into "/").
                    Using F As FileStream = File.Create(NomeFileCompleto("." + D("Frame", -1) + Format(IndiceFotogramma()) + ".png", True))
                        picFrame.Image.Save(F, ImageFormat.Png)
                    End Using
                Else
                    Beep()
                End If
            Catch ex As Exception

            End Try
            ' The cursor is restored whether the save worked or its exception was absorbed.
            Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Start-up order matters: Dizionario runs before the first D call, tables and arrays are built
    ''' before anything draws, and the designer layout is recorded before LoadINI and the
    ''' command-line file.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim Alfa As Double = Math.Exp(2.5)
        Const Traduzione As String = ""

        OGSReset(True)

        Dizionario()

        HomePath = Application.StartupPath
        ' A trailing backslash is ensured because HomePath is later joined to file names by plain
        ' concatenation.
        If Strings.Right(HomePath, 1) <> "\" Then HomePath += "\"

        If Traduzione.Equals("Register") Then End

        ResetTimeMachine()

        ' The FPS list goes from the largest multiplier down to 1/1 and then up again; index 0 of
        ' Moltiplicatori is never listed. With 4 entries there are 7 items and 1/1 is at index 3.
        For K As Int32 = Moltiplicatori.Count - 1 To 1 Step -1
            cboFPS.Items.Add(D("###/1 (analyse each frame ### times)", -1).Replace("###", Format(Moltiplicatori(K))))
        Next
        cboFPS.Items.Add(D("1/1 (analyse each frame)", -1))
        For K As Int32 = 1 To Moltiplicatori.Count - 1
            cboFPS.Items.Add(D("1/### (analyse one frame every ###)", -1).Replace("###", Format(Moltiplicatori(K))))
        Next
        ' VFPindex is clamped into the list's range.
        cboFPS.SelectedIndex = Math.Max(0, Math.Min(VFPindex, cboFPS.Items.Count - 1))

        ' Degree-indexed tables for 0 to 360 inclusive.
        For Grado As Int32 = 0 To 360
            Cos(Grado) = Math.Cos(Grado / RadToDeg)
            Sin(Grado) = Math.Sin(Grado / RadToDeg)
        Next

        picStones.Image = New Bitmap(287, 287)

        picFrame.Image = picFrame.InitialImage
        picEquazione.Image = frmAbout.picEquazione.Image

        lblBroadcast.Image = imlIcone.Images("BroadcastOFF.png")
        lblGrigliaFPS.Image = imlIcone.Images("lblGrigliaBlack.png")
        lblGrigliaFPS.Enabled = False
        lblIngrandimento.Text = ""
        ' The magnifier icon depends on the numeric value already in fraFrame.Tag: below 2 it
        ' shows the "+" icon.
        If CInt(fraFrame.Tag) < 2 Then
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero+.png")
        Else
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero-.png")
        End If

        Griglia.Dimensione = -1
        Griglia.OK = 0
        ReDim Griglia.Vertice(3)
        GrigliaAsyncStabile = 0
        ' Each per-move array has 1001 slots (0 to 1000); Posizione holds a 19×19 board for each
        ' slot, SpaziHT 19×4 values and Vertici 2×2 corners.
        ReDim Partita.Avvisi(1000)
        ReDim Partita.Fotogramma(1000)
        ReDim Partita.Mossa(1000)
        ReDim Partita.Posizione(18, 18, 1000)
        ReDim Partita.SpaziHT(18, 3, 1000)
        ReDim Partita.Vertici(1, 1, 1000)
        Popup.AttesoSecondoClick = False
        Popup.CoordinatePietra = Passo
        Popup.IndicePrimaMossa = -1
        Popup.RipartireDaPausa = False
        GobanRGB = Color.FromArgb(240, 176, 96)
        ' DG is set only while the empty mini board is drawn and is then left at -1 until a grid
        ' is chosen.
        DG = 19 'Non dovrebbe importare
        DG1 = DG - 1
        InizializzaMiniMediGoban()
        DisegnaMiniGoban(0, -1, -1, True)
        DG = -1
        DG1 = -1
        InizializzaTachimetro()

        picIcona.Image = picIcona.InitialImage

        picFrame_SizeChanged(Me, EventArgs.Empty)

        ' Records "width-height" in the Tag of every top-level control and of each direct child of
        ' a top-level GroupBox; the GroupBoxes themselves and deeper children get no Tag here.
        For Each Controllo As Control In Me.Controls
            If TypeOf Controllo Is GroupBox Then
                For Each ctr As Control In Controllo.Controls
                    ctr.Tag = Format(ctr.Width) + "-" + Format(ctr.Height)
                Next
            Else
                Controllo.Tag = Format(Controllo.Width) + "-" + Format(Controllo.Height)
            End If
        Next

        Dim Valore As Double
        For i As Int32 = 0 To 255
            Valore = i / 255
            ' Builds a 256-entry S-shaped curve. i = 0 gives ln(Alfa) = 2.5, so 0.5 - 0.5 = 0 → 0.
            ' i = 255 gives ln(1/Alfa) = -2.5, so 1 → 255. Valore = 0.5 gives ln(1) = 0, so the
            ' middle maps to the middle.
            Sigmoid(i, 0) = CByte((0.5 - Math.Log((1.0 + Alfa) / (1.0 + (Alfa - 1.0) * Valore) - 1.0) / 5.0) * 255.0)
        Next

        DeltaSpazi = New Point(fraPartita.Left - fraFrame.Width, tabContenitore.Top - fraFrame.Height)
        MinSize = MinimumSize
        ' DR keeps the design width of the info box and the left/width of its fields, which the
        ' resize handler offsets from.
        DR(0) = fraInformazioni.Width

        DR(1) = lblBianco.Left - txtBianco.Left
        DR(2) = txtBianco.Width
        DR(3) = txtBianco.Left
        DR(4) = cboRankBianco.Left
        DR(5) = txtTeamBianco.Width
        DR(6) = txtTeamBianco.Left

        DR(7) = txtNero.Width
        DR(8) = txtNero.Left
        DR(9) = cboRankNero.Left
        DR(10) = txtTeamNero.Width
        DR(11) = txtTeamNero.Left

        DR(12) = cboKomi.Left
        DR(13) = cboKomi.Width

        DR(14) = cboHandicap.Left
        DR(15) = cmdRegole.Left
        DR(16) = cmdRegole.Width

        DR(17) = txtTempo.Left
        DR(18) = txtTempo.Width

        DR(19) = txtByoyomi.Left
        DR(20) = txtByoyomi.Width

        DR(21) = cboEsito.Left
        DR(22) = cboEsito.Width

        DR(23) = txtLuogo.Left
        DR(24) = txtLuogo.Width

        DR(25) = txtData.Left
        DR(26) = txtData.Width

        DR(27) = txtEvento.Left
        DR(28) = txtEvento.Width

        DR(29) = txtTurno.Left
        DR(30) = txtTurno.Width

        DR(31) = txtTitolo.Left
        DR(32) = txtTitolo.Width

        ' All three MG images match picStones, set to 287×287 above, and start black.
        MG(0) = New Emgu.CV.Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black))
        MG(1) = New Emgu.CV.Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black))
        MG(2) = New Emgu.CV.Image(Of Bgr, Byte)(picStones.Width, picStones.Height, New Bgr(Color.Black))

        txtFattore.Text = "200"
        txtRaggio.Text = "2.5"
        txtSoglia.Text = "5"
        ' The text handler is called directly so the three default values take effect without a
        ' user edit.
        txtUSM_TextChanged(Me, Nothing)

        ' The default rules come before LoadINI, which may then select the saved preset or custom set.
        Regole.Nome = D("Japanese", -1)
        Regole.ConteggioTerritorio = True
        Regole.SuicidioAmmesso = False
        Regole.Ko = K_Giapponese
        Regole.HandicapInHoshi = True
        Regole.IllecitoSconfitta = True
        RegolePersonalizzate = Regole
        RegolePersonalizzate.Nome = D("Customised", -1)

        LoadINI()

        If String.IsNullOrEmpty(Traduzione) And (String.IsNullOrEmpty(UserName) Or String.IsNullOrEmpty(UserAddress)) Then
            Versione += "demo"
        End If

        Dim S As String = CheckDistribuzione()
        ' CheckDistribuzione returns "OK" or the list of missing files, which is appended to the
        ' warning.
        If S <> "OK" Then
            MsgBox(D("VideoKifu is not able to find some files it needs. Please, restore them from a distribution of VideoKifu v???" + vbCrLf +
                     "These are the missing files:", -1).Replace("???", Versione) + vbCrLf + vbCrLf + S, MsgBoxStyle.Exclamation, "VideoKifu by Anna Verdi & Marco Neri - " + D("Warning!", -1))
        End If

        If Not String.IsNullOrEmpty(Traduzione) Then
            MsgBox(D("This is a special release of VideoKifu exclusively for:" + vbCrLf +
                     """???""." + vbCrLf + vbCrLf +
                     "Please, do NOT distribute it!", -1).Replace("???", Traduzione), MsgBoxStyle.Exclamation, "VideoKifu by Anna Verdi & Marco Neri - " + D("Warning!", -1))
        End If

        lblGrigliaFPS.Enabled = False
        ' The default destination folder is under HomePath and carries the current date as
        ' yyyy-MM-dd.
        txtDestinazione.Text = HomePath + D("Analysis ", -1) + Format(Now, "yyyy-MM-dd") + "\"
        PuliziaFile(True)

        H = HandicapNew()

        fraVisualizzazione.Text = D("&Display (these options may slow down VideoKifu)", -1)

        ' Windows draws the rows of a plain combo at its font's height whatever ItemHeight says;
        ' Mono keeps the designer's 13 for the window list, too short for a line, and shows no titles.
        cboFinestre.ItemHeight = cboWebcam.ItemHeight
        cmdAggiornaElencoWebcam_Click(Me, EventArgs.Empty)
        ' Only when the refreshed list has exactly 3 entries is the first one selected, the webcam
        ' option checked and the video timer started.
        If cboWebcam.Items.Count = 3 Then
            cboWebcam.SelectedIndex = 0
            optWebcam.Checked = True
            tmrVideo.Enabled = True
        End If

        VisualizzareSG = InStr(Environment.CommandLine, "/ShowSG") > 0

        ' Only the first command-line argument that names an existing file (other than the
        ' executable literal tested) is opened. A .vk extension, in any case, loads a saved
        ' analysis; anything else is opened as a video source.
        For Each arg As String In System.Environment.GetCommandLineArgs()
            If Not arg.Contains("VideoKifu.exe") And File.Exists(arg) Then
                txtFile.Text = arg
                NomeSorgenteVideo = arg
                If arg.ToLower.EndsWith(".vk") Then
                    LoadVK()
                Else
                    SorgenteVideo(True)
                    InizializzaSliderMosse()
                    txtFile.Select()
                End If
                Exit For
            End If
        Next

    End Sub

End Class
