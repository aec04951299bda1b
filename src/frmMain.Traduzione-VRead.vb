Imports System.Net.Http
Imports DirectShowLib

Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rewrites captions, tooltips and list items for language Lingua. Combo boxes are cleared and
    ''' refilled, so each one saves its selected index first and restores it afterwards. Texts that
    ''' are not built from a fixed key are matched against their wording under LinguaPrecedente and
    ''' then rebuilt: the display frame caption, the status bar, free-typed results and the move
    ''' list.
    ''' </summary>
    Private Sub Traduzione(ByVal Lingua As Integer, ByVal LinguaPrecedente As Integer)

        dlgBrowser.Title = "VideoKifu - " & D("Open file", Lingua)
        dlgFolder.Description = "VideoKifu - " & D("Select destination directory", Lingua)

        cmdPosizioneNero.Text = D("Select with the mouse or arrow keys the point of view from which SGF file and/or kifu of the game will be created.", Lingua)
        ' The "???" token is replaced by LiveForm only after the text goes through D, so any
        ' translation has to keep that token. "###" in the cmd0 tooltip below works the same way
        ' with OldFrame.
        cmdAvviso.Text = D("Warning: throughout the analysis do not minimise or change the size of the captured window (""???"").", Lingua).Replace("???", LiveForm)
        tipInfo.SetToolTip(cmdScoreOK, D("Press the button to update the evaluation", Lingua))
        tipInfo.SetToolTip(cmdSX, D("Previous move", Lingua))
        tipInfo.SetToolTip(cmd0, D("Latest analysed frame (###)", Lingua).Replace("###", Format(OldFrame, "")))
        tipInfo.SetToolTip(cmdDX, D("Next move", Lingua))

        tabVideo.Text = D("Video source", Lingua)

        ' The ":" of the translated text is replaced with the control's Tag, and any "###" with
        ' D("FPS", -1). Because of this, the Tag values set elsewhere decide how these option
        ' captions end.
        optFile.Text = D("&Video file:", Lingua).Replace(":", optFile.Tag).Replace("###", D("FPS", -1))
        cmdFile.Text = D("Select video or VK file...", Lingua)

        optWebcam.Text = D("&Live feed:", Lingua).Replace(":", optWebcam.Tag)
        ' The last two entries of cboWebcam are overwritten in place. The Count > 1 guard stops a
        ' list with zero or one items from being indexed at -1 or -2.
        If cboWebcam.Items.Count > 1 Then
            cboWebcam.Items(cboWebcam.Items.Count - 2) = D("IP camera", Lingua)
            cboWebcam.Items(cboWebcam.Items.Count - 1) = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", Lingua)
        End If
        ' The comparison uses language -1 rather than Lingua, so the same reference string is used
        ' whichever language is being applied.
        If SelectedWebcam = D("IP camera", -1) Then
            lblWebcam.Text = D("Address (press <Enter> to confirm):", Lingua)
        Else
            lblWebcam.Text = D("Exact name of the window to be captured:", Lingua)
        End If
        cmdWebcam.Text = D("S&ettings...", Lingua).Replace("&", "")
        cmdAggiornaElencoWebcam.Text = D("Update lists", Lingua)

        lblDestinazione.Text = D("&Destination directory:", Lingua)
        cmdDestinazione.Text = D("Browse...", Lingua)

        tabInformazioni.Text = D("Game details", Lingua)

        lblBianco.Text = D("White", Lingua) & ":"
        lblTeamBianco.Text = D("Team:", Lingua)
        lblNero.Text = D("Black", Lingua) & ":"
        lblTeamNero.Text = D("Team:", Lingua)
        lblKomi.Text = D("Komi:", Lingua)
        lblHandicap.Text = D("&Handicap", Lingua).Replace("&", "") & ":"
        lblTempo.Text = D("Main time (seconds):", Lingua)
        lblByoyomi.Text = D("Byo-yomi:", Lingua)
        lblEsito.Text = D("Result:", Lingua)
        lblLuogo.Text = D("Place:", Lingua)
        lblData.Text = D("Date (yyyy-mm-dd):", Lingua)
        ' Trim removes the trailing space kept in the "Event: " key.
        lblEvento.Text = Trim(D("Event: ", Lingua))
        lblTurno.Text = D("Round:", Lingua)
        lblTitolo.Text = D("Game name:", Lingua)

        tabOpzioni.Text = D("Options", Lingua)
        fraLingua.Text = D("&Language", Lingua)
        cmdBroadcast.Text = D("Manage &broadcast...", Lingua)
        ' The caption is not rebuilt from a fixed key. Its current text is passed through DKey
        ' with LinguaPrecedente, and the result goes to D with Lingua. The caption therefore
        ' follows whatever text the frame is showing now.
        fraVisualizzazione.Text = D(DKey(fraVisualizzazione.Text, LinguaPrecedente), Lingua)
        chkTooltips.Text = D("Show tooltips on standard controls", Lingua)
        chkMostraFotogramma.Text = D("Show frames during processing", Lingua)
        chkDecorazioni.Text = D("Always show coordinates and recognized stones", Lingua)
        chkRettifica.Text = D("Show rectified frames", Lingua)
        ' Items.Clear resets SelectedIndex to -1, so the index is saved here. Math.Max maps a
        ' missing selection to 0, "No rotation". The four Add calls must stay in this order,
        ' because the restored index assumes it.
        Dim Rotazione As Integer = cboRotazione.SelectedIndex
        cboRotazione.Items.Clear()
        cboRotazione.Items.Add(D("No rotation", Lingua))
        cboRotazione.Items.Add(D("Rotate 90° counterclockwise", Lingua))
        cboRotazione.Items.Add(D("Rotate 180°", Lingua))
        cboRotazione.Items.Add(D("Rotate 90° clockwise", Lingua))
        cboRotazione.SelectedIndex = Math.Max(0, Rotazione)
        fraVariEventuali.Text = D("&Sundries", Lingua)
        chkBeep.Text = D("Play a beep after each move", Lingua)
        chkKifu.Text = D("Create kifu. Width:", Lingua)
        ' Rotazione is reused as a scratch variable. Unlike the rotation list, this index is
        ' restored without clamping, so a combo with nothing selected stays at -1.
        Rotazione = cboLarghezza.SelectedIndex
        cboLarghezza.Items.Clear()
        cboLarghezza.Items.Add(D("cm", Lingua))
        cboLarghezza.Items.Add(D("in", Lingua))
        cboLarghezza.Items.Add(D("pixel", Lingua))
        cboLarghezza.SelectedIndex = Rotazione
        lblDPI.Text = D("DPI:", Lingua)
        chkMassimizza.Text = D("Automatically maximise/demaximise the main window", Lingua)

        tabAvanzate.Text = D("Advanced options", Lingua)
        cmdPunteggio.Text = D("&Evaluate score", Lingua)
        cmdSaveVK.Text = D("&Save game analysis now", Lingua)
        ' The width is measured before and after the label text changes. If the label grows by 20
        ' pixels, cboFPS moves 20 pixels right and loses 20 pixels of width, so its right edge
        ' does not move.
        Rotazione = lblFPS.Width
        lblFPS.Text = D("&Video file:", Lingua)
        Rotazione = lblFPS.Width - Rotazione
        cboFPS.Left += Rotazione
        cboFPS.Width -= Rotazione
        cboFPS.Items.Clear()
        ' The FPS list is built symmetrically around "1/1". For example, if Moltiplicatori holds
        ' (m0, 2, 4), the items are 4/1, 2/1, 1/1, 1/2, 1/4. Element 0 is never read, and there
        ' are 2*(Count-1)+1 items in all.
        For i As Integer = Moltiplicatori.Count - 1 To 1 Step -1
            cboFPS.Items.Add(D("###/1 (analyse each frame ### times)", Lingua).Replace("###", Format(Moltiplicatori(i), "")))
        Next
        cboFPS.Items.Add(D("1/1 (analyse each frame)", Lingua))
        For i As Integer = 1 To Moltiplicatori.Count - 1
            cboFPS.Items.Add(D("1/### (analyse one frame every ###)", Lingua).Replace("###", Format(Moltiplicatori(i), "")))
        Next
        ' The drop-down width is the wider of the two item texts formatted with the last element
        ' of Moltiplicatori. This keeps that pair of entries from being cut off.
        cboFPS.DropDownWidth = Math.Max(TextRenderer.MeasureText(D("###/1 (analyse each frame ### times)", Lingua).Replace("###", Format(Moltiplicatori(Moltiplicatori.Count - 1), "")), cboFPS.Font).Width,
            TextRenderer.MeasureText(D("1/### (analyse one frame every ###)", Lingua).Replace("###", Format(Moltiplicatori(Moltiplicatori.Count - 1), "")), cboFPS.Font).Width)
        ' VFPindex is clamped to 0..Items.Count-1, so a stored index outside that range still
        ' selects an existing entry.
        cboFPS.SelectedIndex = Math.Max(0, Math.Min(VFPindex, cboFPS.Items.Count - 1))
        chkDisableTracking.Text = D("&Disable automatic grid tracking", Lingua)
        chkUSM.Text = D("&Unsharp mask", Lingua)
        lblFattore.Text = D("Amount (%):", Lingua)
        lblRaggio.Text = D("Radius (pixels):", Lingua)
        lblSoglia.Text = D("Threshold (levels):", Lingua)

        tipInfo.SetToolTip(cmdElabora, D("Start/pause processing", Lingua))
        tipInfo.SetToolTip(cmdGriglia, D("Manually realign the grid", Lingua))
        tipInfo.SetToolTip(cmdArresta, D("Terminate processing", Lingua))

        lstMosse.Columns(0).HeaderText = D("  N.", Lingua)
        lstMosse.Columns(1).HeaderText = D("Move", Lingua)
        tipInfo.SetToolTip(cmdAggiungi, D("Insert new row in the selected position", Lingua))
        tipInfo.SetToolTip(cmdTogli, D("Remove selected row", Lingua))
        tipInfo.SetToolTip(cmdScambiaPietre, D("Swap stones' colour", Lingua) & "...")

        tipInfo.SetToolTip(cmdInfo, D("About VideoKifu", Lingua))
        ' The tooltip is chosen from the state of chkKifu at the moment of the call.
        If chkKifu.Checked Then
            tipInfo.SetToolTip(cmdCreate, D("Create SGF file and kifu", Lingua))
        Else
            tipInfo.SetToolTip(cmdCreate, D("Create SGF file", Lingua))
        End If
        tipInfo.SetToolTip(cmdExit, D("Exit VideoKifu", Lingua))

        ' The status text is recovered from lblStatus.Tag through DKey with the previous language,
        ' then redisplayed in the new one.
        BarraDiStato(D(DKey(lblStatus.Tag, LinguaPrecedente), Lingua), False, False)
        lblGrigliaFPS.Text = D("Grid:", Lingua)

        lblBroadcast.Text = D("Broadcast:", Lingua)
        lblBroadcast.ToolTipText = D("Click to manage broadcast", Lingua)

        ' lblRegole drops the "&" mnemonic, while lblRegoleV keeps it.
        lblRegole.Text = D("&Rules:", Lingua).Replace("&", "")
        lblRegoleV.Text = D("&Rules:", Lingua)
        ' The index is saved before InizializzaRegoleV runs with the new language and is reapplied
        ' afterwards without clamping.
        Rotazione = cboRegoleV.SelectedIndex
        InizializzaRegoleV(Lingua)
        cboRegoleV.SelectedIndex = Rotazione
        cmdRegoleV.Text = D("Details...", Lingua)

        ' IndiceElemento is called while cboEsito still holds the old-language items. The 18 Add
        ' calls must keep the same order in every language, because the found index is simply
        ' reapplied.
        Rotazione = IndiceElemento(cboEsito, cboEsito.Text)
        cboEsito.Items.Clear()
        cboEsito.Items.Add(D("W+", Lingua))
        cboEsito.Items.Add(D("W+F", Lingua))
        cboEsito.Items.Add(D("W+Forfeit", Lingua))
        cboEsito.Items.Add(D("W+R", Lingua))
        cboEsito.Items.Add(D("W+Resign", Lingua))
        cboEsito.Items.Add(D("W+T", Lingua))
        cboEsito.Items.Add(D("W+Time", Lingua))
        cboEsito.Items.Add(D("B+", Lingua))
        cboEsito.Items.Add(D("B+F", Lingua))
        cboEsito.Items.Add(D("B+Forfeit", Lingua))
        cboEsito.Items.Add(D("B+R", Lingua))
        cboEsito.Items.Add(D("B+Resign", Lingua))
        cboEsito.Items.Add(D("B+T", Lingua))
        cboEsito.Items.Add(D("B+Time", Lingua))
        cboEsito.Items.Add(D("0", Lingua))
        cboEsito.Items.Add(D("Draw", Lingua))
        cboEsito.Items.Add(D("Void", Lingua))
        cboEsito.Items.Add(D("?", Lingua))
        If Rotazione >= 0 Then
            cboEsito.SelectedIndex = Rotazione
        Else
            ' When the text is not in the list (for example a typed result such as "B+2.5"), only
            ' a leading old-language W or B is swapped for the new one, and the rest ("+2.5") is
            ' kept.
            Select Case Strings.Left(cboEsito.Text, 1)
                Case D("W", LinguaPrecedente)
                    cboEsito.Text = D("W", Lingua) & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1)
                Case D("B", LinguaPrecedente)
                    cboEsito.Text = D("B", Lingua) & Strings.Right(cboEsito.Text, Len(cboEsito.Text) - 1)
            End Select
        End If

        For i As Integer = 0 To lstMosse.Rows.Count - 1
            ' Character 2 of a move cell is taken as the colour letter, after a leading space. The
            ' cell is rebuilt as a space, the new letter and everything from character 3 on.
            Select Case Mid(CStr(lstMosse.Item(1, i).Value), 2, 1)
                Case D("W", LinguaPrecedente)
                    lstMosse.Item(1, i).Value = " " & D("W", Lingua) & Strings.Right(CStr(lstMosse.Item(1, i).Value), Len(lstMosse.Item(1, i).Value) - 2)
                Case D("B", LinguaPrecedente)
                    lstMosse.Item(1, i).Value = " " & D("B", Lingua) & Strings.Right(CStr(lstMosse.Item(1, i).Value), Len(lstMosse.Item(1, i).Value) - 2)
            End Select
            ' A trailing old-language "Pass" is cut off and replaced with the new word. This runs
            ' after the colour swap, on the already updated cell.
            If Strings.Right(CStr(lstMosse.Item(1, i).Value), Len(D("Pass", LinguaPrecedente))) = D("Pass", LinguaPrecedente) Then lstMosse.Item(1, i).Value = Strings.Left(CStr(lstMosse.Item(1, i).Value), Len(CStr(lstMosse.Item(1, i).Value)) - Len(D("Pass", LinguaPrecedente))) & D("Pass", Lingua)
        Next

    End Sub

    ''' <summary>
    ''' Tests a 7x7 window of candidate centres around a point derived from (x, y) and Shift. Each
    ''' edge pixel (255) in ImageBN that falls in the ring around a candidate gives it one vote.
    ''' Pixels in the ring of the winner are then checked pairwise by angle. Returns (mBest - m)/12
    ''' and the winner's offset from the window centre, each coordinate in -3..3, or (0, (99,99))
    ''' when there were no votes.
    ''' </summary>
    Private Function ValoreHoughQ(ByRef ImageBN As Image(Of Gray, Byte), x As Integer, y As Integer, Optional Shift As Integer = 0) As Tuple(Of Double, Point)

        Dim k As Integer
        Dim l As Integer
        Dim r2 As Integer
        Dim r2MAX As Integer
        Dim r2MIN As Integer
        Dim P0 As Point
        Dim A As Double
        Dim q As Point
        Dim lMAX As Integer
        Dim kMAX As Integer
        Dim XCENTRO As Integer
        Dim YCENTRO As Integer
        Dim YTriangolo(,) As Integer
        Dim ZTriangolo(,) As Integer
        Dim m As Integer
        Dim DQ2 As Point
        Dim PuntoBest As Point
        Dim mBest As Integer
        Dim Hough(,) As Integer
        Dim dx As Integer
        Dim dy As Integer

        ' Shifts 1 to 8 go clockwise starting from up (dy = -1). 0, or any other value, leaves the
        ' centre unshifted.
        Select Case Shift
            Case 0
                dx = 0
                dy = 0
            Case 1
                dx = +0
                dy = -1
            Case 2
                dx = +1
                dy = -1
            Case 3
                dx = +1
                dy = 0
            Case 4
                dx = +1
                dy = +1
            Case 5
                dx = 0
                dy = +1
            Case 6
                dx = -1
                dy = +1
            Case 7
                dx = -1
                dy = 0
            Case 8
                dx = -1
                dy = -1
        End Select

        ' P0 is the half-width of the candidate window (7x7 = 49 centres). q is the middle cell of
        ' the 27x27 arrays used below.
        P0 = New Point(3, 3)
        r2MIN = -81
        r2MAX = 144
        q = New Point(13, 13)

        ' Shift 1..8 moves the centre by DQ/8 toward one of the eight neighbours, e.g. x 2 and
        ' Shift 3 give XCENTRO 3*25 + 3 = 78. Any other Shift leaves dx and dy at 0.
        XCENTRO = (x + 1) * DQ + (dx * DQ) \ 8
        YCENTRO = (y + 1) * DQ + (dy * DQ) \ 8
        ' On the top row, shift 1 moves by DQ/6 instead: (-25)\6 = -4.
        If y = 0 And Shift = 1 Then
            XCENTRO = (x + 1) * DQ + (dx * DQ) \ 6
            YCENTRO = (y + 1) * DQ + (dy * DQ) \ 6
        End If
        ' DQ2 turns image coordinates into Hough indices: k + DQ2.X = k - XCENTRO + 3. The
        ' window's candidates therefore map to 0..6 on both axes.
        DQ2.X = P0.X - XCENTRO
        DQ2.Y = P0.Y - YCENTRO

        m = 0
        ReDim ZTriangolo(26, 26)
        ReDim YTriangolo(26, 26)
        mBest = 0
        ReDim Hough(2 * P0.X, 2 * P0.Y)

        ' ImageBN is ByRef, so when the caller passes Nothing, the newly computed CannyQ is also
        ' returned through the caller's variable.
        If IsNothing(ImageBN) Then
            CannyQ = CalcolaCannyQ(Goban, SG, FileAttuale, FileAttualeQ, True, -1, Nothing, Nothing)
            ImageBN = CannyQ
        End If

        For l = YCENTRO - P0.Y To YCENTRO + P0.Y
            For k = XCENTRO - P0.X To XCENTRO + P0.X
                ' Pixel reads are clipped to 0..DQ*(DG+1)-1 on both axes. Data is indexed (row,
                ' column, channel), which is why lMAX comes first.
                For lMAX = Math.Max(0, l - 12 - 1) To Math.Min(l + 12 + 1, DQ * (DG + 1) - 1)
                    For kMAX = Math.Max(0, k - 12 - 1) To Math.Min(k + 12 + 1, DQ * (DG + 1) - 1)
                        ' The r2MIN offset and r2MAX keep only edge pixels whose squared distance
                        ' is between 81 and 225, a ring 9 to 15 pixels from the candidate centre.
                        ' The search is also clipped to 13 on each side.
                        r2 = (kMAX - k) * (kMAX - k) + (lMAX - l) * (lMAX - l) + r2MIN
                        If r2 >= 0 AndAlso r2 <= r2MAX AndAlso ImageBN.Data(lMAX, kMAX, 0) = 255 Then
                            Hough(k + DQ2.X, l + DQ2.Y) += 1
                        End If
                    Next
                Next
            Next
        Next

        For l = 0 To 2 * P0.Y
            For k = 0 To 2 * P0.X
                ' Only a strictly greater count replaces the best. On a tie, the candidate found
                ' first wins: smallest l, then smallest k.
                If Hough(k, l) > mBest Then
                    mBest = Hough(k, l)
                    PuntoBest = New Point(k, l)
                End If
            Next
        Next
        ' If no candidate received any vote, the result is score 0 with (99,99). That point lies
        ' outside the -3..3 range of real offsets, so callers can recognise it.
        If mBest = 0 Then
            Return New Tuple(Of Double, Point)(0, New Point(99, 99))
        End If

        ' This loop runs in Hough-index coordinates around PuntoBest and converts back to image
        ' pixels with "- DQ2". In the mask, ring pixels that are edges get 1, cells outside the
        ' ring get -1, and ring non-edges and cells clipped at the image border stay 0.
        For lMAX = Math.Max(DQ2.Y, PuntoBest.Y - 12 - 1) To Math.Min(DQ * (DG + 1) - 1 + DQ2.Y, PuntoBest.Y + 12 + 1)
            For kMAX = Math.Max(DQ2.X, PuntoBest.X - 12 - 1) To Math.Min(DQ * (DG + 1) - 1 + DQ2.X, PuntoBest.X + 12 + 1)
                r2 = (kMAX - PuntoBest.X) * (kMAX - PuntoBest.X) + (lMAX - PuntoBest.Y) * (lMAX - PuntoBest.Y) + r2MIN
                If r2 >= 0 And r2 <= r2MAX Then 'angolo interno
                    If ImageBN.Data(lMAX - DQ2.Y, kMAX - DQ2.X, 0) = 255 Then
                        ' Indices run from 0 to 26, as the arrays do.
                        YTriangolo(kMAX + 12 + 1 - PuntoBest.X, lMAX + 12 + 1 - PuntoBest.Y) = 1
                    End If
                Else
                    YTriangolo(kMAX + 12 + 1 - PuntoBest.X, lMAX + 12 + 1 - PuntoBest.Y) = -1
                End If
            Next
        Next

        ' Each ring edge pixel gets one vote from every other ring edge pixel in its 5x5
        ' neighbourhood. The vote is +1 when the H2TriAngolo value for the pair and centre q lies
        ' strictly between π/3 and 2π/3, and -1 otherwise.
        For l = 0 To 26
            For k = 0 To 26
                If YTriangolo(k, l) = 1 Then
                    For lMAX = Math.Max(0, l - 2) To Math.Min(l + 2, 26)
                        For kMAX = Math.Max(0, k - 2) To Math.Min(k + 2, 26)
                            If YTriangolo(kMAX, lMAX) = 1 AndAlso ((Not k = kMAX) Or (Not l = lMAX)) Then
                                A = H2TriAngolo(New Point(kMAX, lMAX), New Point(k, l), q)
                                If A > Math.PI / 3 And A < Math.PI / 3 * 2 Then ZTriangolo(k, l) += 1 Else ZTriangolo(k, l) -= 1
                            End If
                        Next
                    Next
                End If
            Next
        Next

        ' m counts the mask cells whose net vote is negative. These are subtracted from the peak
        ' count.
        For l = 0 To 26
            For k = 0 To 26
                If ZTriangolo(k, l) < 0 Then m += 1
            Next
        Next
        ' For example, mBest 60 and m 12 give (60-12)/12 = 4.0; "/" yields a Double. The offset is
        ' PuntoBest minus P0, relative to the shifted centre.
        Return New Tuple(Of Double, Point)((mBest - m) / 12, New Point(PuntoBest.X - P0.X, PuntoBest.Y - P0.Y))

    End Function

    Private Sub ValoreHoughQGlobale()

    End Sub

    ''' <summary>
    ''' Converts a version string to major*1000000 + minor*1000 + patch. A string with no dot gives
    ''' -1. Val turns non-numeric parts into 0.
    ''' </summary>
    Private Function VersioneStringToInteger(ByVal v As String) As Integer

        Dim p1 As Integer
        Dim p2 As Integer

        p1 = InStr(v, Chr(13))
        p2 = InStr(v, Chr(10))
        ' After cutting at the CR, the LF cut applies only if the LF comes earlier or there was no
        ' CR. An LF past the CR would otherwise index beyond the shortened string.
        If p1 > 0 Then v = Strings.Left(v, p1 - 1)
        If p2 > 0 And (p2 < p1 Or p1 = 0) Then v = Strings.Left(v, p2 - 1)

        Select Case Len(v) - Len(v.Replace(".", ""))
            Case 0
                Return -1
            Case 1
                p1 = InStr(v, ".")
                ' With one dot, only the first two digits after it are read, one each. "2.15"
                ' gives 2*1000000 + 1*1000 + 5 = 2001005, while "2.15.0" below gives 2015000.
                Return CInt(Val(Strings.Left(v, p1 - 1))) * 1000000 + CInt(Val(Mid(v, p1 + 1, 1))) * 1000 + CInt(Val(Mid(v, p1 + 2, 1)))
            Case Else
                p1 = InStr(v, ".")
                p2 = InStr(p1 + 1, v, ".")
                Return CInt(Val(Strings.Left(v, p1 - 1))) * 1000000 + CInt(Val(Mid(v, p1 + 1, p2 - p1 - 1))) * 1000 + CInt(Val(Mid(v, p2 + 1)))
        End Select

    End Function

    Private Function VerticeGobanDaInteger(k As Integer) As Point
        ' k runs around the corners: 0 gives (0,0), 1 gives (DG1,0), 2 gives (DG1,DG1), 3 gives
        ' (0,DG1). This is the same order VerticeVicino uses.
        Return Goban(DG1 * (((k + 1) \ 2) And 1), DG1 * (k \ 2))
    End Function
    Private Function VerticeIntegerDaPoint(ByVal P As Point) As Integer
        ' This is the inverse of that numbering for 0/1 coordinates: (0,0) gives 0, (1,0) gives 1,
        ' (1,1) gives 1+3-2 = 2, (0,1) gives 3.
        Return P.X + 3 * P.Y - 2 * P.X * P.Y
    End Function
    Private Function VerticePointDaInteger(k As Integer) As Point
        Return New Point(DG1 * (((k + 1) \ 2) And 1), DG1 * (k \ 2))
    End Function
    Private Function VerticeVicino(ByVal P As PointF) As Integer

        Dim d(3) As Double
        Dim k As Integer
        Dim c As Integer

        c = 0
        d(0) = Modulo(P, Goban(0, 0))
        d(1) = Modulo(P, Goban(DG1, 0))
        d(2) = Modulo(P, Goban(DG1, DG1))
        d(3) = Modulo(P, Goban(0, DG1))
        ' Returns the corner index with the smallest Modulo value. A strict "<" means ties keep
        ' the lower index.
        For k = 1 To 3
            If d(k) < d(c) Then c = k
        Next
        Return c

    End Function

    Private Sub VisualizzaTachimetro(Optional ByVal Valore As Double = -1)

        Dim Tach As Image(Of Bgr, Byte)
        Dim CentroTach As Point = New Point(200, 200)

        ' The needle is drawn on a clone, so Tachimetro stays unchanged between calls. A negative
        ' argument falls back to FEv.
        Tach = Tachimetro.Clone()
        If Valore < 0 Then Valore = FEv
        CvInvoke.Line(Tach, CentroTach - AngoloTachimetro(Valore, 32), CentroTach + AngoloTachimetro(Valore, 171), New MCvScalar(0, 0, 255), 8, LineType.EightConnected)
        ' A zero-size rectangle drawn with thickness 32 leaves a square blob over the needle's
        ' pivot.
        CvInvoke.Rectangle(Tach, New Rectangle(CentroTach, New Size(0, 0)), New MCvScalar(64, 64, 64), 32)
        picIcona.Image = Tach.ToBitmap()
        Tach.Dispose()

    End Sub

    Private Function VKTVstarter() As String

        Dim FileSGFs As String
        Dim VKFName As String
        Dim FTPResult As String = ""

        ' Element 1 of CalcolaFileSGF(True, 0) is stripped of "<br>", and "&nbsp;" becomes a space
        ' before the text is written as a .sgf file.
        FileSGFs = CalcolaFileSGF(True, 0)(1).Replace("<br>", "").Replace("&nbsp;", " ")
        ' Any exception while writing or uploading is swallowed. The caller then gets "", the same
        ' as when VKTV.FTPEnabled is False.
        Try
            VKFName = NomeFileCompleto(".sgf", False)
            Dim writer = System.IO.File.CreateText(VKFName)
            writer.Write(FileSGFs)
            writer.Flush()
            writer.Close()
            If VKTV.FTPEnabled Then
                FTPResult = FTPput(VKFName, System.IO.Path.GetFileName(VKFName), False, VKTV)
            End If
        Catch ex As Exception
        End Try

        Return FTPResult

    End Function

    ''' <summary>
    ''' Reads one "head+value" settings line, parsed according to the type of def. IniOK is only
    ''' ever set to False, never to True, so a caller sets it beforehand and checks it after a
    ''' series of reads. Integer.MinValue as min or max means no bound.
    ''' </summary>
    Private Function VRead(ByVal line As String, ByVal head As String, ByVal def As Object, ByRef IniOK As Boolean, Optional ByVal min As Integer = Integer.MinValue, Optional ByVal max As Integer = Integer.MinValue) As Object

        If TypeOf def Is Integer Then
            ' A value must be non-empty and shorter than 10 characters.
            ' Non-numeric text after the head throws from CInt.
            If Strings.Left(line, Len(head)) = head And Len(line) > Len(head) And Len(line) < Len(head) + 10 Then
                VRead = CInt(Strings.Right(line, Len(line) - Len(head)))
                ' For example, with head "W=" and max 500, the line "W=640" gives def and clears
                ' IniOK. A value equal to the bound is accepted.
                If min > Integer.MinValue And CInt(VRead) < min Then VRead = def : IniOK = False
                If max > Integer.MinValue And CInt(VRead) > max Then VRead = def : IniOK = False
            Else
                VRead = def
                IniOK = False
            End If
        ElseIf TypeOf def Is Boolean Then
            ' Only the exact texts head & "True" and head & "False" are recognised. Anything else
            ' returns def.
            Select Case line
                Case head & "True" : VRead = True
                Case head & "False" : VRead = False
                Case Else : VRead = def : IniOK = False
            End Select
        ElseIf Strings.Left(line, Len(head)) = head And TypeOf def Is String Then
            VRead = Strings.Right(line, Len(line) - Len(head))
        Else
            ' Lines without the expected head, and defaults of any other type, return def and
            ' clear IniOK.
            VRead = def : IniOK = False
        End If

    End Function

End Class
