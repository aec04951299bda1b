' Estimates the camera viewpoint of a board seen in a video frame, lets the user edit the recorded
' game from a right-click menu, and refines detected board edge lines by least squares. PdVMain
' seeds a Point7D from the averaged Fuga points and the measured grid corners, then repeatedly
' re-places the eye with PdVIpotetico, projects the four plan corners and steers a tilt angle and
' a distance until the projected corner angles match the measured ones. The menu handlers share
' the Popup record: PopupPausa halts a running game before any dialog, PopupDaMossa arms a
' two-click action that PopupAMossa completes, and PopupAnnulla clears that state and resumes play
' when RipartireDaPausa was set. Other helpers filter top-level windows, clear temporary folders,
' sort a table column-wise, map frame points through a perspective matrix and fit a regression
' line to set pixels near empty edge intersections.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Places the eye at distance r from PV.C, in the vertical plane along P1→P2, raised by angle
    ''' a. V is the horizontal direction, B = |V|·tan(a) its vertical rise, and m the length of (Vx,
    ''' Vy, B), so the offset is r times a unit vector. Example: V = (3, 4), a = π/4, r = 2 gives
    ''' |V| = 5, B = 5, m ≈ 7.07, offsets ≈ (0.849, 1.131, 1.414). P1 must differ from P2, or m is
    ''' zero.
    ''' </summary>
    Private Function PdVIpotetico(ByRef PV As Point7D, ByVal a As Double, ByVal r As Double, ByVal P1 As PointF, ByVal P2 As PointF) As Point7D

        Dim V As SizeF
        Dim Vpiano As Double

        V = New SizeF(P2.X - P1.X, P2.Y - P1.Y)
        Vpiano = Math.Sqrt(V.Width * V.Width + V.Height * V.Height)
        Dim B As Double = Vpiano * Math.Tan(a)
        Dim m As Double = Math.Sqrt(V.Width * V.Width + V.Height * V.Height + B * B)

        ' Centre, scale and skew carry over unchanged; only the eye position is recomputed, and Z
        ' has no centre offset because C lies on the board plane z = 0.
        PdVIpotetico.C = PV.C
        PdVIpotetico.r = PV.r
        PdVIpotetico.Skew = PV.Skew
        PdVIpotetico.X = PV.C.X + r * V.Width / m
        PdVIpotetico.Y = PV.C.Y + r * V.Height / m
        PdVIpotetico.Z = r * B / m

    End Function

    ''' <summary>
    ''' LO is the half-extent of the plan along its second axis: plan corners sit at (±1, ±LO, 0),
    ''' matching PdVPiantaDaGoban. The result's r is set only at the end, from the diagonal ratio.
    ''' </summary>
    Private Function PdVMain(ByVal LO As Double) As Point7D

        Dim i As Integer
        ' Exponent for the Esp step size Con/2^ExtraA, which starts at Con/2.
        Dim ExtraA As Integer = 1
        Dim GradiPianta As Double = PiQuarti(1)
        Dim Delta(1) As Double
        Dim DeltaTETApremedio(2) As Double
        Dim CentroFotografia As New PointF(FrameBN.Width / 2, FrameBN.Height / 2)
        Dim Fotografia(3) As PointF
        Dim PianoInizio(1) As PointF
        Dim PianoFine(1) As PointF
        Dim PianoInizioPiantina As PointF
        Dim PianoFinePiantina As PointF
        Dim Con As Double
        Dim Esp As Double
        Dim InizioEsp As Integer
        Dim FugaA As PointF = DuRette(Goban(0, 0), Goban(DG1, 0), Goban(0, DG1), Goban(DG1, DG1))
        Dim FugaB As PointF = DuRette(Goban(0, 0), Goban(0, DG1), Goban(DG1, 0), Goban(DG1, DG1))
        Dim FugaC As PointF = DuRette(NodoGeometrico(4), NodoGeometrico(3), NodoGeometrico(1), NodoGeometrico(2))
        Dim FugaD As PointF = DuRette(NodoGeometrico(4), NodoGeometrico(1), NodoGeometrico(3), NodoGeometrico(2))
        ' The centroid of the four Fuga points, used below to measure their spread.
        Dim MediaX As Double = (FugaA.X + FugaB.X + FugaC.X + FugaD.X) / 4
        Dim MediaY As Double = (FugaA.Y + FugaB.Y + FugaC.Y + FugaD.Y) / 4

        ' Skew is the angle of the best-fit line through the four points about their centroid:
        ' atan2(Σdx·dy, Σdx²). Four points lying on y = x give a ratio of 1 and Skew = π/4.
        PdVMain.Skew = Math.Atan2((FugaA.X - MediaX) * (FugaA.Y - MediaY) + (FugaB.X - MediaX) * (FugaB.Y - MediaY) + (FugaC.X - MediaX) * (FugaC.Y - MediaY) + (FugaD.X - MediaX) * (FugaD.Y - MediaY), _
                                  (FugaA.X - MediaX) * (FugaA.X - MediaX) + (FugaB.X - MediaX) * (FugaB.X - MediaX) + (FugaC.X - MediaX) * (FugaC.X - MediaX) + (FugaD.X - MediaX) * (FugaD.X - MediaX))
        ' Measured targets. Index 0 steers GradiPianta and index 1 steers Esp; the argument order
        ' matches Delta(0) and Delta(1) below once Fotografia(0..3) are read as Goban(0,0),
        ' (DG1,0), (DG1,DG1), (0,DG1).
        DeltaTETApremedio(0) = PdVAngolo(Goban(DG1, DG1), Goban(0, 0), Goban(DG1, 0), Goban(0, DG1))
        DeltaTETApremedio(1) = PdVAngolo(Goban(0, DG1), Goban(0, 0), Goban(DG1, DG1), Goban(DG1, 0))
        DeltaTETApremedio(2) = PdVAngolo(Goban(DG1, 0), Goban(0, 0), Goban(DG1, DG1), Goban(0, DG1))
        InizioEsp = 3
        ' When both side angles are below the threshold, a different start is used: a smaller
        ' distance budget (Con = 2), start distance 5, a different start angle, and a first angle
        ' step of π/16 instead of π/8.
        If Math.Abs(DeltaTETApremedio(1)) < 0.03490658503988659 And Math.Abs(DeltaTETApremedio(2)) < 0.03490658503988659 Then
            Con = 2
            Esp = 5
            GradiPianta = PiQuarti(3) / 2
            InizioEsp = 4
        Else
            Con = 5
            Esp = 5.5
        End If
        ' Working scale r = 1 for the search, so the projected corners are compared only by their
        ' angles.
        PdVMain.C = PdVPiantaDaGoban(PdVGobanDaFrame(CentroFotografia, LO), LO)
        PdVMain.r = 1
        ' These two plan points fix the horizontal direction P1→P2 that PdVIpotetico uses to place
        ' the eye. They come from the line through the photo centre along (sin Skew, −cos Skew),
        ' taken against the top and bottom grid edges.
        PianoInizioPiantina = PdVPiantaDaGoban(PdVGobanDaFrame(DuRette(CentroFotografia, CentroFotografia + New SizeF(Math.Sin(PdVMain.Skew), -Math.Cos(PdVMain.Skew)), Goban(0, 0), Goban(DG1, 0)), LO), LO)
        PianoFinePiantina = PdVPiantaDaGoban(PdVGobanDaFrame(DuRette(CentroFotografia, CentroFotografia + New SizeF(Math.Sin(PdVMain.Skew), -Math.Cos(PdVMain.Skew)), Goban(0, DG1), Goban(DG1, DG1)), LO), LO)

        ' Sixteen passes driven by the schedule string: 'r' skips the angle update, 'A' skips the
        ' distance update, and '+' does both. Each of the two parameters therefore moves 10 times.
        For i = 1 To Len("+AAArrrAArrAr+++")
            PdVMain = PdVIpotetico(PdVMain, GradiPianta, Esp, PianoInizioPiantina, PianoFinePiantina)
            ' Projects the four plan corners with the current eye, in the same corner order that
            ' PdVNorma pairs with the Goban corners.
            Fotografia(0) = PdVFrameDaPianta(-1, -LO, 0, PdVMain)
            Fotografia(1) = PdVFrameDaPianta(-1, LO, 0, PdVMain)
            Fotografia(2) = PdVFrameDaPianta(1, LO, 0, PdVMain)
            Fotografia(3) = PdVFrameDaPianta(1, -LO, 0, PdVMain)
            Delta(0) = PdVAngolo(Fotografia(2), Fotografia(0), Fotografia(1), Fotografia(3))
            Delta(1) = PdVAngolo(Fotografia(3), Fotografia(0), Fotografia(2), Fotografia(1))
            If Mid("+AAArrrAArrAr+++", i, 1) <> "r" Then
                ' Sign-driven halving: each step is half the previous one (π/8, π/16, …), so the
                ' total angle change stays below twice the first step. An exact match gives a sign
                ' of 0 and no move, but the exponent still advances.
                GradiPianta = GradiPianta + Math.Sign(DeltaTETApremedio(0) - Delta(0)) * Math.PI / Math.Pow(2, InizioEsp)
                InizioEsp = InizioEsp + 1
            End If
            If Mid("+AAArrrAArrAr+++", i, 1) <> "A" Then
                ' A projected angle larger than the target moves the eye further away. With Con =
                ' 5 the steps are 2.5, 1.25, …, so the total shift stays under 5.
                Esp = Esp + Math.Sign(Delta(1) - DeltaTETApremedio(1)) * Con / Math.Pow(2, ExtraA)
                ExtraA = ExtraA + 1
            End If
        Next

        ' Final placement with the converged angle and distance, before the scale is set.
        PdVMain = PdVIpotetico(PdVMain, GradiPianta, Esp, PianoInizioPiantina, PianoFinePiantina)
        PianoInizio(0) = PdVFrameDaPianta(-1, -LO, 0, PdVMain)
        PianoFine(0) = PdVFrameDaPianta(1, LO, 0, PdVMain)
        ' Scale = measured grid diagonal ÷ projected plan diagonal at r = 1. A frame diagonal of
        ' 400 against a projected 2 gives r = 200.
        PdVMain.r = Modulo(Goban(0, 0), Goban(DG1, DG1)) / Modulo(PianoInizio(0), PianoFine(0))

    End Function

    ''' <summary>
    ''' Worst corner error of a viewpoint: the largest frame distance between each measured Goban
    ''' corner and its projected plan corner. Zero means all four coincide.
    ''' </summary>
    Private Function PdVNorma(ByRef P As Point7D, ByVal LO As Double) As Double

        Dim GP As PointF
        Dim Norma As Double

        GP = PdVFrameDaPianta(-1, -LO, 0, P)
        Norma = Modulo(Goban(0, 0), GP)
        GP = PdVFrameDaPianta(-1, LO, 0, P)
        Norma = Math.Max(Norma, Modulo(Goban(DG1, 0), GP))
        GP = PdVFrameDaPianta(1, LO, 0, P)
        Norma = Math.Max(Norma, Modulo(Goban(DG1, DG1), GP))
        GP = PdVFrameDaPianta(1, -LO, 0, P)
        PdVNorma = Math.Max(Norma, Modulo(Goban(0, DG1), GP))

    End Function

    Private Function PdVPiantaDaGoban(ByVal P As PointF, ByVal LO As Double) As PointF
        ' Goban (column x, row y on 0..DG1) to plan: plan X comes from the row, scaled to [−1, 1],
        ' and plan Y from the column, scaled to [−LO, LO]. Example, DG1 = 18: P = (9, 18) gives
        ' (1, 0).
        PdVPiantaDaGoban = New PointF(2 * P.Y / DG1 - 1, LO * 2 * P.X / DG1 - LO)
    End Function

    Private Function PdVProiezione(ByVal Gx As Double, ByVal Gy As Double, ByVal Gz As Double, ByRef PV As Point7D) As PointF

        'PdVProiezione.X, PdVProiezione.Y = proiezione sul quadro del punto (Gx,Gy,Gz) del goban
        'Gx, Gy, Gz         = coordinate del punto del goban
        'PV.C.X, PV.C.Y, PV.X, PV.Y, PV.Z = coordinate del punto di vista: PV.C è sul centro del Goban
        'PV.Skew            = angolo di obliquità del quadro rispetto all'asse del punto di vista
        'PV.r               = scala centrale di rappresentazione, 
        '                     ad esempio 1 punto Gx,Gy,Gz è rappresentato in 0,0 con scala 1
        '                                2 punto Gx,Gy,Gz è rappresentato in 0,0 con scala 2 (doppio di grandezza)

        Dim PPX As Double
        Dim PPY As Double

        Try
            ' Closed-form picture-plane coordinates of the ray from the eye to the point. The
            ' first factor of the divisor is the horizontal eye-to-centre distance, so the eye
            ' must not sit vertically above C.
            PPX = (((PV.C.Y * (Gx - PV.X) + Gy * PV.X - Gx * PV.Y + PV.C.X * (-Gy + PV.Y)) * _
                    ((PV.C.X - PV.X) * PV.X + (PV.C.Y - PV.Y) * PV.Y - (PV.Z ^ 2))) / _
                    (Math.Sqrt((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) * _
                    ((PV.C.X - PV.X) * (-Gx + PV.X) + (PV.C.Y - PV.Y) * (-Gy + PV.Y) + (Gz - PV.Z) * PV.Z)))

            PPY = ((Gz * ((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) - _
                    ((PV.C.X ^ 2 + PV.C.Y ^ 2 + Gx * PV.X - PV.C.X * (Gx + PV.X) + Gy * PV.Y - PV.C.Y * (Gy + PV.Y)) * PV.Z)) * _
                    ((PV.C.X - PV.X) * PV.X + (PV.C.Y - PV.Y) * PV.Y - PV.Z ^ 2) / _
                    (((PV.C.X - PV.X) * (-Gx + PV.X) + (PV.C.Y - PV.Y) * (-Gy + PV.Y) + (Gz - PV.Z) * PV.Z) * _
                    Math.Sqrt(((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2) * ((PV.C.X - PV.X) ^ 2 + (PV.C.Y - PV.Y) ^ 2 + PV.Z ^ 2))))

            ' Rotates (PPX, PPY) by −Skew and then multiplies by the scale r. With Skew = 0 the
            ' result is simply r·(PPX, PPY).
            PdVProiezione.X = PV.r * (Math.Cos(PV.Skew) * PPX + Math.Sin(PV.Skew) * PPY)
            PdVProiezione.Y = PV.r * (-Math.Sin(PV.Skew) * PPX + Math.Cos(PV.Skew) * PPY)

        Catch Ex As Exception

            ' Any thrown exception yields the frame origin.
            PdVProiezione = New PointF(0, 0)

        End Try

    End Function

    ''' <summary>
    ''' Inserts a stone at the clicked intersection; the menu item's Tag carries the intersection as
    ''' a Point.
    ''' </summary>
    Private Sub PopupAggiungi(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim IntersezioneConEvento As Integer
        Dim IndiceNumeroMossa As Integer
        Dim CoordinateEvento As Point
        Dim CoordinateInserimento As String
        Dim NumeroMossa As String
        Dim y As Integer
        Dim DialogResult As DialogResult

        ' Suggested move number: the first cell of the second-last row, read with Val, plus one.
        ' With fewer than two rows, row 0 is read instead.
        IndiceNumeroMossa = CInt(Val(CStr(lstMosse(0, Math.Max(lstMosse.Rows.Count - 2, 0)).Value))) + 1
        IntersezioneConEvento = -1
        CoordinateEvento = CType(CType(sender, ToolStripMenuItem).Tag, Point)
        ' ??? in the prompt is replaced by the label XY2Go gives for the clicked intersection.
        CoordinateInserimento = D("Insert move number for the stone to be placed in ??? (0 for a handicap stone):", -1).Replace("???", XY2Go(CoordinateEvento.X, CoordinateEvento.Y, -1))
        ' The running game must be paused before the modal InputBox appears.
        PopupPausa()
        NumeroMossa = InputBox(CoordinateInserimento, _
                            "VideoKifu by Luca Bianchi & Paolo Neri", _
                            Format(IndiceNumeroMossa))
        ' Cancel returns an empty string, so nothing is inserted, but PopupAnnulla at the end
        ' still runs.
        If String.IsNullOrEmpty(NumeroMossa) = False Then
            ' The typed number picks the row: 0 or less (non-numeric text reads as 0) gives row 0
            ' for handicap; anything at or past the suggested number gives the last row; otherwise
            ' the row whose first cell starts with two spaces and the 3-digit number, e.g. 7 → "
            ' 007". If no row matches, the index stays −1 and nothing happens.
            If CInt(Val(NumeroMossa)) <= 0 Then
                IntersezioneConEvento = 0 'Indice di mossa H (AST, per Handicap)
            ElseIf CInt(Val(NumeroMossa)) >= IndiceNumeroMossa Then
                IntersezioneConEvento = lstMosse.Rows.Count - 1
            Else
                NumeroMossa = Format(CInt(Val(NumeroMossa)), "000")
                For y = 0 To lstMosse.Rows.Count - 2
                    If lstMosse(0, y).Value.ToString.StartsWith("  " & NumeroMossa) Then
                        IntersezioneConEvento = y
                        Exit For
                    End If
                Next
            End If

            If IntersezioneConEvento >= 0 Then
                lstMosse.CurrentCell = lstMosse(1, IntersezioneConEvento)
                frmSwap.optNessunoScambio.Visible = True
                ' The Boolean in Tag tells the swap dialog whether the row lies past the handicap
                ' section. And binds tighter than Or, so without HandicapInHoshi the row must be
                ' above 0 and at least the handicap count.
                frmSwap.optNessunoScambio.Tag = (Regole.HandicapInHoshi And IntersezioneConEvento > 0 Or _
                                                 Not Regole.HandicapInHoshi And IntersezioneConEvento > 0 And IntersezioneConEvento >= Val(cboHandicap.Text))
                ' Only rows strictly inside the list get the swap dialog; row 0 and the last row
                ' go straight to OK.
                If IntersezioneConEvento > 0 And IntersezioneConEvento < lstMosse.Rows.Count - 1 Then
                    DialogResult = cmdScambiaPietre_Click(Me, System.EventArgs.Empty)
                Else 'Metto sempre avanti di una mossa (sto aggiungendo una pietra anche per l'handicap)
                    DialogResult = System.Windows.Forms.DialogResult.OK
                End If
                frmSwap.optNessunoScambio.Visible = False
                If DialogResult = System.Windows.Forms.DialogResult.OK Then
                    cmdElabora.Enabled = False
                    lstMosse.CurrentCell = lstMosse(1, IntersezioneConEvento)
                    Popup.CoordinatePietra = CType(CType(sender, ToolStripMenuItem).Tag, Point)
                    If CInt(Val(NumeroMossa)) <= 0 Then
                        NumeroMossa = "H"
                    Else
                        NumeroMossa = "+"
                    End If
                    ' The sender passed is a string: "Popup", then H (handicap) or +, then the row
                    ' index, e.g. "Popup+12".
                    cmdAggiungi_Click("Popup" & NumeroMossa & Format(IntersezioneConEvento), System.EventArgs.Empty)
                End If
            End If
        End If
        ' Always runs, so the Popup state is cleared and a paused game resumes even after a
        ' cancel.
        PopupAnnulla(Me, System.EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Completes the two-click action armed by PopupDaMossa and clears the first move's warnings.
    ''' </summary>
    Private Sub PopupAMossa(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SCPietre As Point

        Partita.Avvisi(Popup.IndicePrimaMossa) = 0
        If Popup.TipoSecondoClick = P_Spostare Then
            'Muovi prima mossa
            Partita.Mossa(Popup.IndicePrimaMossa) = CType(CType(sender, ToolStripMenuItem).Tag, Point)
        Else
            'scambia prima mossa con seconda mossa (righe della griglia e passi di video)
            SCPietre = Partita.Mossa(Popup.IndicePrimaMossa)
            ' For a swap the Tag is a move index rather than a Point; both moves trade places and
            ' both lose their warnings.
            Partita.Mossa(Popup.IndicePrimaMossa) = Partita.Mossa(CType(CType(sender, ToolStripMenuItem).Tag, Integer))
            Partita.Mossa(CType(CType(sender, ToolStripMenuItem).Tag, Integer)) = SCPietre
            Partita.Avvisi(CType(CType(sender, ToolStripMenuItem).Tag, Integer)) = 0
        End If
        ' The position and list are rebuilt from the edited moves before the popup state is reset.
        RicostruzionePosizioneELista(True)
        PopupAnnulla(Me, System.EventArgs.Empty)

    End Sub

    Private Sub PopupAnnulla(ByVal sender As System.Object, ByVal e As System.EventArgs)

        cmdElabora.Enabled = True
        Popup.AttesoSecondoClick = False
        ' Passo is the resting value of the stone coordinates, and −1 means no first move is
        ' selected.
        Popup.CoordinatePietra = Passo
        Popup.IndicePrimaMossa = -1
        If Popup.RipartireDaPausa Then
            ' The flag is cleared before cmdElabora_Click so the resumed game cannot trigger a
            ' second restart.
            Popup.RipartireDaPausa = False
            cmdElabora_Click(Me, EventArgs.Empty)
        End If

    End Sub

    Private Sub PopupDaMossa(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim CoordinateMossa As Point

        ' The Tag packs two integers: X is the move index and Y the kind of second click, read
        ' later as TipoSecondoClick.
        CoordinateMossa = CType(CType(sender, ToolStripMenuItem).Tag, Point)
        PopupPausa()
        Popup.IndicePrimaMossa = CoordinateMossa.X
        ' There is no PopupAnnulla here: the pause and the waiting state last until the second
        ' click's handler finishes.
        Popup.AttesoSecondoClick = True
        Popup.TipoSecondoClick = CoordinateMossa.Y

    End Sub

    Private Sub PopupMossaAffidabile(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim IndiceMossaModificata As Integer

        IndiceMossaModificata = Val(CType(sender, ToolStripMenuItem).Tag)
        ' Xor toggles the reliable flag bit and leaves the other warning bits intact, so a second
        ' call restores the original value.
        Partita.Avvisi(IndiceMossaModificata) = Partita.Avvisi(IndiceMossaModificata) Xor I_MossaAffidabile
        RicoloraLista(False)

    End Sub

    Private Sub PopupPausa()

        ' Only a running game (S_Run) is paused. The loop blocks, pumping messages and keeping
        ' the video timer on, until Status reaches S_Pause; RipartireDaPausa lets PopupAnnulla restart
        ' it.
        If Status = S_Run Then
            Me.Cursor = Cursors.WaitCursor
            'Metto in pausa la partita e dopo aver fatto il popup la rimetto in esecuzione
            cmdElabora_Click(Me, System.EventArgs.Empty)
            Popup.RipartireDaPausa = True
            Do While Status <> S_Pause
                Application.DoEvents()
                Threading.Thread.Sleep(Pausa)
                ' The video timer is re-enabled on every pass so frames keep being processed until
                ' the pause takes effect.
                tmrVideo.Enabled = True
            Loop
            Me.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub PopupTogli(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim IntersezioneConEvento As Integer
        Dim DialogResult As DialogResult

        ' The Tag is the move-list row of the stone to remove.
        IntersezioneConEvento = CType(CType(sender, ToolStripMenuItem).Tag, Integer)
        PopupPausa()
        lstMosse.CurrentCell = lstMosse(1, IntersezioneConEvento)
        frmSwap.optNessunoScambio.Visible = True
        ' Same handicap test as PopupAggiungi, but with HandicapInHoshi it checks that the row's
        ' move-number cell is not blank.
        frmSwap.optNessunoScambio.Tag = (Regole.HandicapInHoshi And Not String.IsNullOrEmpty(Trim(lstMosse(0, IntersezioneConEvento).Value)) Or _
                                         Not Regole.HandicapInHoshi And IntersezioneConEvento >= Val(cboHandicap.Text))
        DialogResult = cmdScambiaPietre_Click(Me, System.EventArgs.Empty)
        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The chosen swap option moves the target row: the previous pair means one row up, the
            ' next pair or from-selected-cell means one row down, and no swap keeps the row.
            If frmSwap.optScambiaCoppiaPrecedente.Checked Then
                IntersezioneConEvento = IntersezioneConEvento - 1
            ElseIf frmSwap.optScambiaCoppiaSuccessiva.Checked Or frmSwap.optScambiaDaCellaSelezionata.Checked Then
                IntersezioneConEvento = IntersezioneConEvento + 1
            End If
            cmdElabora.Enabled = False
            lstMosse.CurrentCell = lstMosse(1, IntersezioneConEvento)
            cmdTogli_Click(Me, System.EventArgs.Empty)
        End If
        ' The extra option is hidden again whatever the dialog returned.
        frmSwap.optNessunoScambio.Visible = False
        PopupAnnulla(Me, System.EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Compares the whole board at two move indices and returns False at the first differing
    ''' intersection; True only if all (DG1+1)² cells match.
    ''' </summary>
    Private Function PosizioniIdentiche(ByVal Indice1 As Integer, ByVal Indice2 As Integer) As Boolean

        Dim x As Integer
        Dim y As Integer

        PosizioniIdentiche = True
        For x = 0 To DG1
            For y = 0 To DG1
                If Partita.Posizione(x, y, Indice1) <> Partita.Posizione(x, y, Indice2) Then
                    PosizioniIdentiche = False
                    Exit Function
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Decides whether a top-level window counts as an application window. Every test must pass:
    ''' visible, titled, no parent, and two extended-style checks combined with ownership.
    ''' </summary>
    Public Shared Function ProcessIsActiveWindow(ByVal hWnd As Integer) As Boolean

        Dim sb As New System.Text.StringBuilder(255)
        Dim HasOwner As Boolean
        Dim Styles As Integer
        Dim IsVisible As Boolean

        ' The title is read only to test whether it is empty; at most 255 characters are copied.
        GetWindowText(hWnd, sb, 255)
        ' Command 4 is GW_OWNER, so HasOwner is True when the window has an owner; index -20 reads
        ' the extended style.
        HasOwner = GetWindow(hWnd, 4) <> 0
        Styles = GetWindowLong(hWnd, -20)
        IsVisible = IsWindowVisible(hWnd)

        If IsVisible = False Then
            ProcessIsActiveWindow = False
        ElseIf String.IsNullOrEmpty(sb.ToString) Then
            'Scarto finestre senza titolo
            ProcessIsActiveWindow = False
        ElseIf GetParent(hWnd) <> 0 Then
            'Finestra figlia di un'altra finestra (ad es. finestra di messaggio)
            ProcessIsActiveWindow = False
        ElseIf (Styles And &H80) <> 0 And HasOwner = False Then
            'Finestre senza bottoni e che non appaiono dalla barra di Windows, ma che non sono figlie (ad es. non sono dialog di attesa)
            ProcessIsActiveWindow = False
        ElseIf (Styles And &H40000) = 0 And HasOwner Then
            'Finestra non visibile dalla barra, ma senza intestazione (ad es è una console Java in esecuzione)
            ProcessIsActiveWindow = False
        Else
            'Le rimanenti finestre senza bottoni sarebbero, ad esempio, Display Properties
            ProcessIsActiveWindow = True
        End If

    End Function

    ''' <summary>
    ''' Once this runs these controls are disposed and must not be used again.
    ''' </summary>
    Private Sub PuliziaControlli()

        ' Controlli che potrebbero creare puntamenti illegali
        ' ad oggetto non allocato durante il WMGetMinMax
        ' (dovrebbero essere disallocati, ma...)
        cmdAggiungi.Dispose()
        cmdConfermaGriglia.Dispose()
        cmdPosizioneNero.Dispose()
        cmdTogli.Dispose()

        fraComandi.Dispose()
        fraFlusso.Dispose()
        fraFrame.Dispose()
        fraInformazioni.Dispose()
        fraPartita.Dispose()
        lblToolTip.Dispose()
        lstMosse.Dispose()
        picIcona.Dispose()
        stsStatus.Dispose()
        tabContenitore.Dispose()

    End Sub

    Private Sub PuliziaFile(ByVal CreaDestinazione As Boolean)

        Dim File() As String
        Dim k As Integer
        Dim NessunaMossa As Boolean

        NessunaMossa = CreaDestinazione
        NessunaMossa = False
        ' The argument is True when the move list has fewer than two rows.
        TerminaSalvataggioVideo(lstMosse.Rows.Count < 2)

        On Error Resume Next
        If IO.Directory.Exists(HomePath & "temp") Then
            If New IO.DirectoryInfo(HomePath & "temp").GetFileSystemInfos.Length > 0 Then
                File = IO.Directory.GetFiles(HomePath & "temp", "*")
                For k = 0 To UBound(File)
                    ' Each temporary file goes to the recycle bin one by one before the folder
                    ' itself is removed.
                    My.Computer.FileSystem.DeleteFile(File(k), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Next
            End If
            If NessunaMossa = False Then My.Computer.FileSystem.DeleteDirectory(HomePath & "temp", FileIO.DeleteDirectoryOption.DeleteAllContents)
        Else
            If NessunaMossa Then MkDir(HomePath & "temp")
        End If
        ' The destination folder is created on demand; otherwise it is removed only when it is
        ' empty.
        If CreaDestinazione Then
            If IO.Directory.Exists(txtDestinazione.Text) = False Then MkDir(txtDestinazione.Text)
        Else
            If IO.Directory.Exists(txtDestinazione.Text) Then
                If New IO.DirectoryInfo(txtDestinazione.Text).GetFileSystemInfos.Length = 0 Then My.Computer.FileSystem.DeleteDirectory(txtDestinazione.Text, FileIO.DeleteDirectoryOption.ThrowIfDirectoryNonEmpty)
            End If
        End If
        On Error GoTo 0

    End Sub

    Private Function PuntoInterno(ByVal P As Point) As Boolean

        ' Bounds are half-open: with a width of 640, X = 639 is inside and X = 640 is not.
        If P.X >= 0 AndAlso P.Y >= 0 AndAlso P.X < DimensioneFrameElaborato.Width AndAlso P.Y < DimensioneFrameElaborato.Height Then
            PuntoInterno = True
        Else
            PuntoInterno = False
        End If

    End Function

    Private Function QDaFrame(ByVal P As Point) As Point

        Dim PS(0) As PointF
        Dim PD(0) As PointF

        ' With no perspective matrix the point passes through unchanged.
        If IsNothing(Matrice) Then Return P

        PD(0) = CType(P, PointF)
        ' One-element PerspectiveTransform; the result is rounded to the nearest whole pixel.
        Return Point.Round(Emgu.CV.CvInvoke.PerspectiveTransform(PD, Matrice)(0))

    End Function

    ''' <summary>
    ''' Gap-halving exchange sort of columns Start..DG*DG by row Element, ascending; rows
    ''' 0..12 move together so each column stays one record. Each gap repeats
    ''' until a pass makes no swap, so the final gap of 1 leaves the range sorted.
    ''' </summary>
    Private Sub QuickSortF(ByRef Func(,) As Double, ByVal Element As Integer, ByVal Start As Integer)

        Dim K1 As Integer
        Dim k2 As Integer
        Dim Colonna As Integer
        Dim Delta2 As Integer
        Dim Temp As Double

        ' The first gap is half the range. Example: DG = 19, Start = 0 gives 180, then 90, 45, 22,
        ' 11, 5, 2, 1.
        Delta2 = (DG * DG - Start) \ 2
        Do While Delta2 >= 1
            Do
                k2 = 1
                ' The upper bound keeps K1 + Delta2 ≤ DG·DG, so the table needs a column at index
                ' DG·DG.
                For K1 = Start To DG * DG - Delta2
                    ' Strict > leaves equal keys in place, so a pass with only ties ends that gap.
                    If Func(Element, K1) > Func(Element, K1 + Delta2) Then
                        For Colonna = 0 To 12
                            Temp = Func(Colonna, K1)
                            Func(Colonna, K1) = Func(Colonna, K1 + Delta2)
                            Func(Colonna, K1 + Delta2) = Temp
                        Next
                        k2 = 0
                    End If
                Next
            Loop Until k2 = 1
            Delta2 \= 2
        Loop

    End Sub

    ''' <summary>
    ''' Refines the line P1–P2 of edge Lato (0..3) by a least-squares fit of set pixels in BN near
    ''' empty intersections along that edge. The result is P1 and P2 unchanged when Lato is out of
    ''' range, the line is degenerate, or too few pixels are found.
    ''' </summary>
    Private Function RaffinamentoRegressivo(ByRef BN As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte), ByVal P1 As System.Drawing.Point, ByVal P2 As System.Drawing.Point, ByVal Lato As Integer) As RettaPerDuePunti

        Dim Intercetta As Double
        Dim Pendenza As Double
        Dim Mx As Integer
        Dim Mt As Integer
        Dim Ord As Integer
        Dim MaxY As Integer = BN.Height - 3
        Dim VuotiFine As Integer = 0
        Dim VuotiInizio As Integer = 0
        Dim i As Integer
        ' True when the line runs more across x than across y; this picks which coordinate is
        ' scanned.
        Dim Asse As Boolean = Math.Abs(P2.X - P1.X) > Math.Abs(P2.Y - P1.Y)
        Dim P As Point = AMRp(DG1 \ 2, Lato, 0)
        Dim PInterno As Point
        Dim M1 As Integer
        Dim M2 As Integer
        Dim Vuoto As Boolean = False
        Dim xtot As Double = 0
        Dim x2tot As Double = 0
        Dim xytot As Double = 0
        Dim ytot As Double = 0
        Dim np As Integer = 0
        Dim Estremo As Integer = BN.Width - 3

        RaffinamentoRegressivo.P1 = CType(P1, PointF)
        RaffinamentoRegressivo.P2 = CType(P2, PointF)
        If Lato >= 0 And Lato <= 3 Then
            'cerco se ci sono spazi tra le pietre e se ci sono allora è facile
            'calcolare la retta (non devo calcolare pendenze), per ogni linea
            'devo avere un minimo di punti (2) (sono al minimo del segnale
            M2 = Math.Max(Numero - 1, 0)
            ' Counts, over the first DG\3 + 1 intersections from each end of the edge, those empty
            ' both at depth 0 and at depth 1 in AMRp.
            For i = 0 To DG \ 3
                P = AMRp(i, Lato, 0)
                PInterno = AMRp(i, Lato, 1)
                If Partita.Posizione(P.X, P.Y, M2) = 0 And Partita.Posizione(PInterno.X, PInterno.Y, M2) = 0 Then
                    VuotiInizio += 1
                End If
                P = AMRp(DG1 - i, Lato, 0)
                PInterno = AMRp(DG1 - i, Lato, 1)
                If Partita.Posizione(P.X, P.Y, M2) = 0 And Partita.Posizione(PInterno.X, PInterno.Y, M2) = 0 Then
                    VuotiFine += 1
                End If
            Next
            ' If either end has at most DG1\12 such pairs (1 when DG1 = 18), the depth-1 check is
            ' dropped below, so more intersections qualify.
            If Math.Min(VuotiInizio, VuotiFine) <= DG1 \ 12 Then Vuoto = True
            If Asse Then
                'retta verticale
                Mx = P1.X - P2.X
                If Mx <> 0 Then
                    For i = 0 To DG1
                        P = AMRp(i, Lato, 0)
                        PInterno = AMRp(i, Lato, 1)
                        ' M2 is reset because the pixel loop below reuses it as a coordinate.
                        M2 = Math.Max(Numero - 1, 0)
                        ' Ord is the half-height of the search band (a quarter of the stone size,
                        ' at least 2). Mt is the half-width (half the stone size, at least 4, plus
                        ' 1).
                        Ord = Math.Max(DimensionePietra(P.X, P.Y, D_AltezzaSuAsseY - (Lato And 1)) / 4, 2)
                        Mt = CInt(Math.Max(DimensionePietra(P.X, P.Y, D_LarghezzaSuAsseX + (Lato And 1)) / 2, 4)) + 1
                        If Partita.Posizione(P.X, P.Y, M2) = 0 And (Vuoto Or Partita.Posizione(PInterno.X, PInterno.Y, M2) = 0) Then
                            P = Goban(P.X, P.Y)
                            ' Columns from P.X ± Mt, walked against the sign of Mx and clamped to
                            ' [2, Estremo]. With Mx > 0, P.X = 100 and Mt = 6 the walk runs 106
                            ' down to 94.
                            For M1 = Math.Min(Math.Max(P.X + Math.Sign(Mx) * Mt, 2), Estremo) To Math.Max(Math.Min(P.X - Math.Sign(Mx) * Mt, Estremo), 2) Step -Math.Sign(Mx)
                                ' The row of line P1–P2 at column M1, by the two-point form.
                                ' Example: P1 = (0, 10), P2 = (100, 20), M1 = 50 gives −1500 /
                                ' −100 = 15, and the band is 15 ± Ord.
                                M2 = Math.Max(CType((M1 * P1.Y - P2.X * P1.Y - M1 * P2.Y + P1.X * P2.Y) / Mx, Integer) - Ord, 2)
                                Do While M2 <= Math.Min(CType((M1 * P1.Y - P2.X * P1.Y - M1 * P2.Y + P1.X * P2.Y) / Mx, Integer) + Ord, MaxY)
                                    ' Any nonzero byte at (row M2, column M1) counts, with x =
                                    ' column and y = row in the sums.
                                    If BN.Data(M2, M1, 0) Then
                                        xtot += M1
                                        x2tot += CType(M1 * M1, Double)
                                        xytot += M2 * M1
                                        ytot += M2
                                        np += 1
                                    End If
                                    M2 += 1
                                Loop
                            Next
                        End If
                    Next
                End If
            Else
                'retta orizzontale
                Mx = P1.Y - P2.Y
                If Mx <> 0 Then
                    For i = 0 To DG1
                        P = AMRp(i, Lato, 0)
                        PInterno = AMRp(i, Lato, 1)
                        M2 = Math.Max(Numero - 1, 0)
                        Ord = Math.Max(DimensionePietra(P.X, P.Y, D_AltezzaSuAsseY - (Lato And 1)) / 4, 2)
                        Mt = CInt(Math.Max(DimensionePietra(P.X, P.Y, D_LarghezzaSuAsseX + (Lato And 1)) / 2, 4)) + 1
                        If Partita.Posizione(P.X, P.Y, M2) = 0 And (Vuoto Or Partita.Posizione(PInterno.X, PInterno.Y, M2) = 0) Then
                            P = Goban(P.X, P.Y)
                            ' Mirror case: M1 walks rows clamped to [2, MaxY] and M2 walks columns
                            ' up to Estremo.
                            For M1 = Math.Min(Math.Max(P.Y + Math.Sign(Mx) * Mt, 2), MaxY) To Math.Max(Math.Min(P.Y - Math.Sign(Mx) * Mt, MaxY), 2) Step -Math.Sign(Mx)
                                M2 = Math.Max(CType((P1.Y * P2.X - P1.X * P2.Y + P1.X * M1 - P2.X * M1) / Mx, Integer) - Ord, 2)
                                Do While M2 <= Math.Min(CType((P1.Y * P2.X - P1.X * P2.Y + P1.X * M1 - P2.X * M1) / Mx, Integer) + Ord, Estremo)
                                    ' Here x = row and y = column, so the fit gives column as a
                                    ' function of row.
                                    If BN.Data(M1, M2, 0) Then
                                        xtot += M1
                                        x2tot += CType(M1 * M1, Double)
                                        xytot += M2 * M1
                                        ytot += M2
                                        np += 1
                                    End If
                                    M2 += 1
                                Loop
                            Next
                        End If
                    Next
                End If
            End If
            ' Needs more pixels than a quarter of one window's area. Example: Mt = 7, Ord = 3
            ' gives 15·7 \ 4 = 26, so at least 27 pixels.
            If Mx <> 0 AndAlso np > (2 * Mt + 1) * (2 * Ord + 1) \ 4 Then
                ' Ordinary least squares for y = Intercetta + Pendenza·x from the running sums.
                Intercetta = (ytot * x2tot - xtot * xytot) / (np * x2tot - xtot * xtot)
                Pendenza = (np * xytot - xtot * ytot) / (np * x2tot - xtot * xtot)
                ' The fitted line is extended to the frame borders: x = 0 and Width − 1, or y = 0
                ' and Height − 1 in the row-based case.
                If Asse Then
                    RaffinamentoRegressivo.P1.X = 0
                    RaffinamentoRegressivo.P1.Y = Intercetta + Pendenza * RaffinamentoRegressivo.P1.X
                    RaffinamentoRegressivo.P2.X = FileAttuale.Width - 1
                    RaffinamentoRegressivo.P2.Y = Intercetta + Pendenza * RaffinamentoRegressivo.P2.X
                Else
                    RaffinamentoRegressivo.P1.Y = 0
                    RaffinamentoRegressivo.P1.X = Intercetta + Pendenza * RaffinamentoRegressivo.P1.Y
                    RaffinamentoRegressivo.P2.Y = FileAttuale.Height - 1
                    RaffinamentoRegressivo.P2.X = Intercetta + Pendenza * RaffinamentoRegressivo.P2.Y
                End If
            End If
        End If

    End Function

End Class
