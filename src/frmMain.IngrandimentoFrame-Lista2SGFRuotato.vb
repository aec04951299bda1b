Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.Numerics

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Const I_SuicidioIllecito As Integer = 32

    ''' <summary>
    ''' Tag holds the current size step. Without Ctrl it cycles 0, 1, 2 and back to 0; from step 3,
    ''' Math.Min first lowers it to 2, so it returns to 0. With Ctrl it cycles 0 to 3. When Status
    ''' is not S_Run, Reset is forced on, so the frame always goes back to step 0.
    ''' </summary>
    Private Sub IngrandimentoFrame(Optional ByVal Reset As Boolean = False, Optional ByVal CtrlPlus As Boolean = False)
        If Status <> S_Run Then Reset = True
        If Reset Then
            fraFrame.Tag = 0
        Else
            If CtrlPlus Then
                fraFrame.Tag = (CInt(fraFrame.Tag) + 1) Mod 4
            Else
                fraFrame.Tag = (Math.Min(CInt(fraFrame.Tag), 2) + 1) Mod 3
            End If
        End If
        ' Steps 0 and 1 fit the frame inside other panels and show a "+" icon. Steps 2 and 3
        ' stretch it to the full client width and show a "-" icon. The icon is black when Ctrl is
        ' held and blue otherwise.
        Select Case CInt(fraFrame.Tag)
            Case 0
                MinimumSize = MinSize
                fraFrame.Width = fraPartita.Left - DeltaSpazi.X
                fraFrame.Height = tabContenitore.Top - DeltaSpazi.Y
                If CtrlPlus Then lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero+.png") Else lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu+.png")
            Case 1
                MinimumSize = New Size(630, 420)
                fraFrame.Width = fraFlusso.Left + fraFlusso.Width + 1
                fraFrame.Height = fraFlusso.Top + fraFlusso.Height + 7
                If CtrlPlus Then lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero+.png") Else lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu+.png")
            Case 2
                MinimumSize = New Size(320, 200)
                fraFrame.Width = ClientSize.Width + 2
                fraFrame.Height = stsStatus.Top + 8
                If CtrlPlus Then lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero-.png") Else lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu-.png")
            Case 3
                MinimumSize = New Size(320, 200)
                fraFrame.Width = ClientSize.Width + 2
                fraFrame.Height = ClientSize.Height + 8
                If CtrlPlus Then lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero-.png") Else lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu-.png")
        End Select
    End Sub

    ''' <summary>
    ''' BVToll is a quarter of the smallest change in the corner birapporto that moving one corner
    ''' by one grid node can cause. Goban must already hold a computed grid.
    ''' </summary>
    Private Sub InizializzaBirapporti()
        Dim i, j As Integer
        Dim Vertici(3) As Point

        BirapportoVertici = AMRBirapporto(Goban(0, 0), Goban(DG1, 0), Goban(DG1, DG1), Goban(0, DG1))
        BVToll = Double.PositiveInfinity
        ' For each corner i, j = 0, 1, 2 swaps that corner for one of its neighbours. For corner
        ' (0,0) these are (1,0), (1,1) and (0,1); the other corners use the mirrored offsets. That
        ' gives twelve comparisons in all.
        For i = 0 To 3
            For j = 0 To 2
                Vertici(0) = If(i = 0, Goban((3 - j) \ 2, (1 + j) \ 2), Goban(0, 0))
                Vertici(1) = If(i = 1, Goban(DG1 - (3 - j) \ 2, (1 + j) \ 2), Goban(DG1, 0))
                Vertici(2) = If(i = 2, Goban(DG1 - (3 - j) \ 2, DG1 - (1 + j) \ 2), Goban(DG1, DG1))
                Vertici(3) = If(i = 3, Goban((3 - j) \ 2, DG1 - (1 + j) \ 2), Goban(0, DG1))
                ' The result is a value with Magnitude, so the smallest distance from the real
                ' birapporto is kept.
                BVToll = Math.Min(BVToll, (BirapportoVertici - AMRBirapporto(Vertici(0), Vertici(1), Vertici(2), Vertici(3))).Magnitude)
            Next j
        Next i
        BVToll /= 4.0
    End Sub

    ''' <summary>
    ''' The starting corners form a trapezoid centred on the frame. For example, a 640x480 frame
    ''' gives a centre of (320,240) and corners (160,80), (480,80), (560,420) and (80,420). When no
    ''' board size has been set yet, 19 is used.
    ''' </summary>
    Private Sub InizializzaGoban()
        Dim Centro As New Point(FrameBN.Width \ 2, FrameBN.Height \ 2)

        If DG1 < 0 Then
            DG1 = 18
            DG = 19
        End If
        Goban(0, 0) = New Point(Centro.X \ 2, Centro.Y \ 3)
        Goban(DG1, 0) = New Point(3 * Centro.X \ 2, Centro.Y \ 3)
        Goban(DG1, DG1) = New Point(7 * Centro.X \ 4, 7 * Centro.Y \ 4)
        Goban(0, DG1) = New Point(Centro.X \ 4, 7 * Centro.Y \ 4)
        CalcolaGrigliaDaVertici(Goban, True, True)
    End Sub

    Private Sub InizializzaMiniMediGoban()
        Dim bmpBarra As Bitmap
        Dim HalfSize As Integer
        Dim Pen As Pen
        Dim GobanA, GobanB As Integer
        Dim Scostamento As Integer
        Dim gr As Graphics
        Dim SBr As New SolidBrush(GobanRGB)
        Dim k As Integer = 1
        Dim i, j, n As Integer
        Dim ft As New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
        Dim X0, Y0 As Integer
        Dim R$
        Dim MinW As Integer = 1
        Dim BordoG As Integer = 1
        Dim MRotW As Integer
        Dim Tmp As Image(Of Bgr, Byte) = New Image(Of Bgr, Byte)(picStones.ErrorImage.Width, picStones.ErrorImage.Height)

        bmpBarra = New Bitmap(picStones.Width, picStones.Height)
        ' The cell sizes are 27 for DG 9, 19 for DG 13 and 13 for DG 19, matching the tile sizes
        ' cut from ErrorImage below. GobanA centres the leftover width. For DG 9, 9*27 = 243, so 2
        ' is added and GobanA is 20+13+2 = 35.
        HalfSize = 247 \ DG

        GobanA = 20 + HalfSize \ 2 + (247 - DG * HalfSize) \ 2
        GobanB = 20 + HalfSize \ 2
        Pen = New Pen(Color.Black, BordoG) With {
            .Alignment = Drawing2D.PenAlignment.Center
        }
        gr = Graphics.FromImage(bmpBarra)
        Tmp.Bitmap = picStones.ErrorImage
        ' Every pixel whose channels are exactly 0, 0 and 128 is repainted with the board colour,
        ' so the stone tiles blend into the board.
        For i = 0 To Tmp.Width - 1
            For j = 0 To Tmp.Height - 1
                If Tmp.Data(j, i, 0) = 0 AndAlso Tmp.Data(j, i, 1) = 0 AndAlso Tmp.Data(j, i, 2) = 128 Then
                    Tmp.Data(j, i, 0) = GobanRGB.B
                    Tmp.Data(j, i, 1) = GobanRGB.G
                    Tmp.Data(j, i, 2) = GobanRGB.R
                End If
            Next j
        Next i

        ' Each board size takes a column of tiles. Row 0 goes to MGPietre(0) and row 1 to
        ' MGPietre(1). For any other DG, MGPietre is left unchanged and Scostamento stays 0.
        Select Case DG
            Case 9
                Tmp.ROI = New Rectangle(32, 0 * 27, 27, 27)
                MGPietre(0) = Tmp.Copy()
                Tmp.ROI = New Rectangle(32, 1 * 27, 27, 27)
                MGPietre(1) = Tmp.Copy()
                Scostamento = 2
            Case 13
                Tmp.ROI = New Rectangle(13, 0 * 19, 19, 19)
                MGPietre(0) = Tmp.Copy()
                Tmp.ROI = New Rectangle(13, 1 * 19, 19, 19)
                MGPietre(1) = Tmp.Copy()
                Scostamento = 3
            Case 19
                Tmp.ROI = New Rectangle(0, 0 * 13, 13, 13)
                MGPietre(0) = Tmp.Copy()
                Tmp.ROI = New Rectangle(0, 1 * 13, 13, 13)
                MGPietre(1) = Tmp.Copy()
                Scostamento = 3
        End Select

        gr.Clear(SystemColors.Control)
        gr.FillRectangle(SBr, GobanA - HalfSize \ 2 - k, GobanB - HalfSize \ 2 - k, DG * HalfSize + 2 * k, DG * HalfSize + 2 * k)
        For i = 0 To DG1
            ' Column letters come from the matching characters of Coordinate and are drawn above
            ' and below the board. Row numbers run from DG at the top down to 1. MRotW centres
            ' single-digit numbers within the width of "10".
            R = Mid$(Coordinate, i + 1, 1)
            gr.DrawString(R, ft, Brushes.Black, GobanA + 2 + i * HalfSize - TextRenderer.MeasureText(R, ft).Width \ 2, GobanB + DG1 * HalfSize + HalfSize \ 2 + 5)
            gr.DrawString(R, ft, Brushes.Black, GobanA + 2 + i * HalfSize - TextRenderer.MeasureText(R, ft).Width \ 2, GobanB - TextRenderer.MeasureText(Coordinate, ft).Height - HalfSize \ 2 - 4)

            R = Format$(DG - i)
            MRotW = If(DG - i > 9, 0, (TextRenderer.MeasureText("10", ft).Width - TextRenderer.MeasureText(R, ft).Width) \ 2 - 1)
            gr.DrawString(R, ft, Brushes.Black, GobanA - MRotW + Scostamento - HalfSize \ 2 + DG * HalfSize + TextRenderer.MeasureText("10", ft).Width - TextRenderer.MeasureText(R, ft).Width, GobanB + i * HalfSize - TextRenderer.MeasureText(Coordinate, ft).Height \ 2)
            gr.DrawString(R, ft, Brushes.Black, GobanA - MRotW - 1 - TextRenderer.MeasureText(R, ft).Width - HalfSize \ 2, GobanB + i * HalfSize - TextRenderer.MeasureText(Coordinate, ft).Height \ 2)
        Next i

        For i = 0 To DG1
            gr.DrawLine(Pen, GobanA, GobanB + i * HalfSize, GobanA + DG1 * HalfSize, GobanB + i * HalfSize)
            gr.DrawLine(Pen, GobanA + i * HalfSize, GobanB, GobanA + i * HalfSize, GobanB + DG1 * HalfSize)
        Next i
        Scostamento = 1

        ' n is the star point distance from the centre. It is 2 for DG 9 (80\40), 3 for DG 13
        ' (120\40) and 6 for DG 19 (240\40).
        n = (DG * DG - 12 * DG + 107) \ 40
        For X0 = -n To n Step n
            For Y0 = -n To n Step n
                ' The test (X0=0)=(Y0=0) keeps the centre and the four diagonal points, which
                ' makes five. DG 19 draws all nine.
                If (X0 = 0) = (Y0 = 0) Or DG = 19 Then gr.FillRectangle(Brushes.Black, GobanA + (X0 + DG1 \ 2) * HalfSize - MinW, GobanB + (Y0 + DG1 \ 2) * HalfSize - MinW, 2 * MinW + 1, 2 * MinW + 1)
            Next Y0
        Next X0
        gr.Dispose() : Pen.Dispose() : ft.Dispose() : SBr.Dispose()

        MG(1) = New Image(Of Bgr, Byte)(bmpBarra)
    End Sub

    Private Sub InizializzaRegoleV(ByVal Lingua As Integer)

        cboRegoleV.Items.Clear()
        ' The entries are translated through D into the language given by Lingua.
        cboRegoleV.Items.Add(D("AGA", Lingua))
        cboRegoleV.Items.Add(D("Chinese", Lingua))
        cboRegoleV.Items.Add(D("Japanese", Lingua))
        cboRegoleV.Items.Add(D("GOE", Lingua))
        cboRegoleV.Items.Add(D("NZ", Lingua))
        cboRegoleV.Items.Add(D("Customised", Lingua))
    End Sub

    Private Sub InizializzaRitagli()
        Dim i, j As Integer
        Dim DP As Size

        ' Cutout i follows the corner order (0,0), (DG1,0), (DG1,DG1), (0,DG1), the same order
        ' used for the Goban corners.
        For i = 0 To 3
            j = If(i = 0 Or i = 3, 0, DG1)
            Dim n As Integer = If(i < 2, 0, DG1)
            ' Or does not short-circuit, but none of these tests reads FrameBN.
            If IsNothing(FrameBN) Or Goban(0, 0).X = 0 Or DimensionePietra(j, n, 4) < 0 Or DimensionePietra(j, n, 5) < 0 Then
                Frammento(i, 0) = Nothing
                Frammento(i, 1) = Nothing
                FrammentoROI(i, 0) = Nothing
                FrammentoROI(i, 1) = Nothing
            Else
                ' The half-size is 75% of the stone size minus 1. For example, a stone size of 20
                ' gives DP = 14 and a window of 29 by 29 centred on the corner. Both slots start
                ' with the same copy and location.
                DP = New Size(CInt(DimensionePietra(j, n, 4) * 0.75) - 1, CInt(DimensionePietra(j, n, 5) * 0.75) - 1)
                FrameBN.ROI = New Rectangle(Goban(j, n) - DP, New Size(1 + 2 * DP.Width, 1 + 2 * DP.Height))
                Frammento(i, 0) = FrameBN.Copy()
                Frammento(i, 1) = FrameBN.Copy()
                FrammentoROI(i, 0) = FrameBN.ROI.Location
                FrammentoROI(i, 1) = FrameBN.ROI.Location
            End If
        Next i
        ' The ROI is cleared so that later uses of FrameBN see the whole image again.
        If Not IsNothing(FrameBN) Then FrameBN.ROI = Nothing
    End Sub

    Private Sub InizializzaSliderMosse()

        If Analisi = A_File Then
            trbMosse.Maximum = CInt(CaptureZ.GetCaptureProperty(CapProp.FrameCount))
            ' Once the run has ended, the maximum is lowered by one but never below 0.
            If Status = S_End Then trbMosse.Maximum = Math.Max(trbMosse.Maximum - 1, 0)
            trbMosse.Minimum = 0
            trbMosse.TickFrequency = trbMosse.Maximum \ 20
            trbMosse.LargeChange = trbMosse.TickFrequency
            ' IndiceFotogramma can return -1, so the value is clamped into the slider range.
            trbMosse.Value = Math.Min(Math.Max(IndiceFotogramma(), trbMosse.Minimum), trbMosse.Maximum)
        Else
            trbMosse.Maximum = 1
            trbMosse.Minimum = 0
            trbMosse.TickFrequency = 1
            trbMosse.LargeChange = 1
            trbMosse.Value = 0
        End If
    End Sub

    Private Sub InizializzaStatoMosse(ByVal Indice As Integer)
        Dim k As Integer
        Dim DeltaNo As Integer = ElencoPietreContemporanee(Indice, False)
        Dim Delta As Integer
        Dim BiancaPresente As Boolean = False
        Dim NeraPresente As Boolean = False

        ' StatoMosse holds a count digit, then eight two-digit fields starting at positions 3, 6,
        ' 9, and so on up to 24. White fills fields 1 and 2 first (Delta 0), then 5 and 6 (Delta
        ' 12). Black fills fields 3 and 4 first (Delta 6), then 7 and 8 (Delta 18). A third move
        ' of the same colour overwrites that colour's second pair. With more than three extra
        ' moves, the string stays all zeros.
        StatoMosse = "0-00-00-00-00-00-00-00-00"
        If DeltaNo > 3 Then Exit Sub

        Mid$(StatoMosse, 1, 1) = Format$(DeltaNo + 1, "0")
        ' The moves are walked from the oldest to Indice. For example, DeltaNo 1 with black at
        ' (3,15) and then white at (4,4) gives "2-04-04-03-15-00-00-00-00".
        For k = DeltaNo To 0 Step -1
            If ColoreMossa(NumeroMossa(Indice - k)) = D("B", -1) Then
                If NeraPresente Then Delta = 6 * 3 Else Delta = 6
                NeraPresente = True
            Else
                If BiancaPresente Then Delta = 2 * 6 Else Delta = 0
                BiancaPresente = True
            End If
            Mid$(StatoMosse, 3 + Delta, 2) = Format$(Partita.Mossa(Indice - k).X, "00")
            Mid$(StatoMosse, 6 + Delta, 2) = Format$(Partita.Mossa(Indice - k).Y, "00")
        Next k
    End Sub

    Private Sub InizializzaTachimetro()
        Dim Centro As Point = New Point(200, 200)
        Dim rr As Double
        Dim spessore As Integer
        Dim i As Integer

        ' The dial is centred at (200,200). A thick ring is drawn at radius 191 and a thin one at
        ' 197, and then the area is filled from the centre outwards.
        CvInvoke.Circle(Tachimetro, Centro, 191, New MCvScalar(128, 128, 128), 10)
        CvInvoke.Circle(Tachimetro, Centro, 197, New MCvScalar(64, 64, 64), 1)
        CvInvoke.FloodFill(Tachimetro, Nothing, Centro, New MCvScalar, Nothing, New MCvScalar, New MCvScalar(255, 255, 255))

        ' There are 31 ticks, for i from 0 to 30. Every fifth tick runs from radius 180 in to 156
        ' with thickness 3. The others run in only to 172, which is (156+188)\2, with thickness 2.
        For i = 0 To 30
            If i Mod 5 = 0 Then
                rr = 156
                spessore = 3
            Else
                rr = (156 + 188) \ 2
                spessore = 2
            End If
            CvInvoke.Line(Tachimetro, Centro + AngoloTachimetro(i, 180), Centro + AngoloTachimetro(i, rr), New MCvScalar(255, 255, 255), spessore)
        Next i
        CvInvoke.Line(Tachimetro, Centro + AngoloTachimetro(Double.PositiveInfinity, 180), Centro + AngoloTachimetro(Double.PositiveInfinity, 156), New MCvScalar(255, 0, 0), 3)
        CvInvoke.PutText(Tachimetro, "FPS", Centro + New Size(-46, 39 + 88), FontFace.HersheyPlain, 3.2, New MCvScalar(255, 255, 255), 4)
        ' The label offsets shift each text left by about its own width: -10 for one digit and -20
        ' or -21 for two.
        CvInvoke.PutText(Tachimetro, "0", Centro + AngoloTachimetro(0, 140.6) + New Size(-10, 11), FontFace.HersheyPlain, 2, New MCvScalar(255, 255, 255), 2)
        CvInvoke.PutText(Tachimetro, "5", Centro + AngoloTachimetro(5, 138.2) + New Size(-10, 11), FontFace.HersheyPlain, 2, New MCvScalar(255, 255, 255), 2)
        CvInvoke.PutText(Tachimetro, "10", Centro + AngoloTachimetro(10, 136.6) + New Size(-21, 11), FontFace.HersheyPlain, 2, New MCvScalar(255, 255, 255), 2)
        CvInvoke.PutText(Tachimetro, "20", Centro + AngoloTachimetro(20, 131) + New Size(-20, 11), FontFace.HersheyPlain, 2, New MCvScalar(255, 255, 255), 2)
        CvInvoke.PutText(Tachimetro, "30", Centro + AngoloTachimetro(30, 131.8) + New Size(-20, 11), FontFace.HersheyPlain, 2, New MCvScalar(255, 255, 255), 2)
    End Sub

    Private Sub InizializzaTDES(ByVal Password As String, ByRef key As Byte(), ByRef iv As Byte())
        Dim i As Integer

        key = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
        iv = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
        ' A password of any length is at least 32 characters after five doublings, so Mid always
        ' finds characters up to position 31. Longer passwords are cut to 31 characters.
        If Not String.IsNullOrEmpty(Password) Then
            If Len(Password) < 31 Then
                For i = 1 To 5
                    Password = Password & Password
                Next i
            End If
            If Len(Password) > 31 Then Password = Microsoft.VisualBasic.Left(Password, 31)
            ' key(0) adds up all 31 character codes, keeping the low byte. Characters 1 to 23 are
            ' XORed into key(1) to key(23), and characters 24 to 31 into iv(0) to iv(7).
            For i = 1 To 31
                key(0) = CByte((key(0) + AscW(Mid(Password, i, 1))) And 255)
            Next i
            For i = 1 To 23
                key(i) = key(i) Xor CByte(AscW(Mid(Password, i, 1)) And 255)
            Next i
            For i = 24 To 31
                iv(i - 24) = iv(i - 24) Xor CByte(AscW(Mid(Password, i, 1)) And 255)
            Next i
        End If
    End Sub

    ' Funzione ricorsiva che verifica di quante libertà dispone un gruppo
    Private Function LibGruppo(ByVal X As Integer, ByVal Y As Integer, ByVal n As Integer, Optional ByVal LGInit As Boolean = True) As Integer
        ' LGColore, LGTotL and Gruppo are shared by all recursive calls. Only the outer call, with
        ' LGInit True, resets them, so it must be made first. An empty start point returns -1.
        Dim i, j As Integer

        ' Inizializzazione variabili
        If LGInit Then
            LGColore = Partita.Posizione(X, Y, n)
            LGTotL = 0
            For i = 0 To Me.DG1
                For j = 0 To Me.DG1
                    Gruppo(i, j) = 0 ' appartenenza a un gruppo da calcolare
                Next j
            Next i
            If LGColore = 0 Then
                LibGruppo = -1
                Exit Function
            End If
        End If

        ' individuazione schieramento e N libertà
        Select Case Partita.Posizione(X, Y, n)
            ' A stone is marked 1 before its neighbours are visited, so each stone is expanded
            ' only once. Stones of the other colour end the walk.
            Case LGColore
                If Gruppo(X, Y) = 0 Then
                    Gruppo(X, Y) = 1
                    If Y > 0 Then LibGruppo(X, Y - 1, n, False)
                    If Y < Me.DG1 Then LibGruppo(X, Y + 1, n, False)
                    If X > 0 Then LibGruppo(X - 1, Y, n, False)
                    If X < Me.DG1 Then LibGruppo(X + 1, Y, n, False)
                End If
            Case 0
                ' An empty point is marked 2 the first time it is reached, so a liberty next to
                ' several stones of the group is counted only once.
                If Gruppo(X, Y) = 0 Then
                    LGTotL += 1
                    Gruppo(X, Y) = 2
                End If
        End Select
        LibGruppo = LGTotL
    End Function

    Private Function Lista2SGFRuotato() As String()
        Dim Mos, Col, Mo As String
        Dim i As Integer
        Dim StartPos As String = ""
        Dim RelevantMoves As String = ""

        ' The last row is skipped. The colour is W when the text starts with the translated white
        ' prefix and a colon, and B otherwise.
        For i = 0 To lstMosse.Rows.Count - 2
            Mos = UCase(Trim(CStr(lstMosse.Item(1, i).Value)))
            Col = If(Strings.Left(Mos, 2) = D("W", -1) & ":", "W", "B")

            Mos = Trim(Strings.Right(Mos, Len(Mos) - 2))
            ' The column letter is 96 plus the letter's position in Coordinate, so position 1
            ' gives 'a'. The row is 97+DG minus the number. For example, on DG 19, position 4 and
            ' row 4 give "dp". A pass or empty text gives empty brackets.
            Mo = If(Mos = D("Pass", -1) Or String.IsNullOrEmpty(Mos), "", ChrW(96 + InStr(Coordinate, Strings.Left(Mos, 1))) & ChrW(97 + Me.DG - CInt(Val(Strings.Right(Mos, Len(Mos) - 1)))))

            ' Only rows whose first column is not empty are written.
            If Not String.IsNullOrEmpty(CStr(lstMosse.Item(0, i).Value)) Then RelevantMoves &= ";" & Col & "[" & RotazioneSGF(Mo, PosN) & "]"
        Next i
        ' Trailing passes are removed one at a time, so any number of them at the end is stripped.
        Do While RelevantMoves.EndsWith(";B[]") Or RelevantMoves.EndsWith(";W[]")
            RelevantMoves = Strings.Left(RelevantMoves, Len(RelevantMoves) - 4)
        Loop
        If Regole.HandicapInHoshi And H.InHoshi And Not String.IsNullOrEmpty(H.SGF) Then
            ' H.SGF is read in blocks of four characters, and the two characters after each
            ' block's first are taken as a point and rotated by PosN.
            For i = 1 To Len(H.SGF) \ 4
                StartPos &= "[" & RotazioneSGF(Mid(H.SGF, (i - 1) * 4 + 2, 2), PosN) & "]"
            Next i
        End If
        ' Element 0 holds the handicap stones and element 1 holds the moves.
        Return {StartPos, RelevantMoves}
    End Function

End Class
