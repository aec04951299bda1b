' Finds the board grid in the current frame from the stones it detects, and also holds a few small
' index lookups. HCCercaPietre runs the main pipeline: it detects circles, keeps those seen in the
' previous call, straightens and aligns them to the DQ lattice, and matches them to the stones of
' move n. It then builds four board corners from quadrilaterals of those stones and averages them.
' The HC helpers pick hull vertices, measure polygon areas and map corners back into the frame.
' QOld carries the circle mask from one call to the next. IndiceElemento, IndiceFotogramma,
' IndicePrimaBianca and IndiceUltimaGiocata look up positions in a combo box, the capture and the
' move list.
Imports System.Math
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Partial Public Class frmMain

    Inherits Form

#Region "Segnalazioni"
    ''' <summary>
    ''' Return codes of HCCercaPietre: too few Hough circles (14), or too few circles that were also
    ''' present in the previous call (15).
    ''' </summary>
    Private Const H_PochiCerchiTrovati As Integer = 14
    Private Const H_PochiCentriTrovati As Integer = 15

#End Region

    ''' <summary>
    ''' Writes the four board corners into GobanIO, rebuilds the grid from them and returns H_OK, or
    ''' returns a failure code and leaves GobanIO untouched.
    ''' </summary>
    Private Function HCCercaPietre(ByRef GobanIO As Point(,), ByRef SGIO As Size(,), ByRef GobanUff As Point(,), ByRef SGUff As Size(,), ByRef BN As Image(Of Gray, Byte), n As Integer, Pietre As Integer) As Integer

        Dim Slope As New List(Of Double)
        Dim kslope As Double
        Dim SlopeMediana As Double = 0
        Dim SG_Old As New SizeF(0, 0)
        Dim CentriConfermati As New ArrayList

        Dim Punti()() As CircleF
        Dim Involucro() As PointF
        Dim Punti1(3) As PointF
        Dim Punti4(3) As PointF
        Dim cc As Integer
        Dim PesoTotale As Double = 1
        Dim Max As Integer
        Dim PuntoCentrale As Size
        Dim KK As Integer
        Dim MaxN As Point
        Dim FileClone As Image(Of Bgr, Byte) = FileAttualeAsync.Clone
        Dim Q3a As New Image(Of Bgr, Byte)(DQ * (DG + 1), DQ * (DG + 1))
        ' Mask of this call's circle centres. It becomes QOld, which decides which centres the
        ' next call confirms.
        Dim QCannyNew As New Image(Of Gray, Byte)(DQ * (DG + 1), DQ * (DG + 1))
        Dim v10(3) As PointF
        Dim v2(3) As PointF
        Dim v20(3) As Point
        Dim MI As New Mat

        Try

            ' Max is read after CalcolaCannyQ returns and serves as the upper Canny threshold.
            ' Circles need a minimum spacing of 18 px and a radius of 11 to 13 px. Only Punti(0)
            ' is used.
            Punti = CalcolaCannyQ(GobanUff, SGUff, FileAttualeAsync, FileClone, False, Max, Nothing, MI).HoughCircles(New Gray(Max), New Gray(8), 1, 18, 11, 13)

            ' Example: with Pietre = 30, fewer than 10 circles fails. Any exception from detection
            ' returns the same code.
            If IsNothing(Punti) OrElse Punti(0).Count < Pietre \ 3 Then
                Return H_PochiCerchiTrovati
            End If

        Catch ex As Exception
            Return H_PochiCerchiTrovati
        End Try

        For cc = 0 To Punti(0).Length - 1

            If Not IsNothing(QOld) Then

                ' The centre is clamped into the square mask. It counts as confirmed when the
                ' previous mask is nonzero there, whether that mark was 255 or 128.
                If QOld.Data(Math.Max(0, Math.Min(DQ * (DG + 1) - 1, CInt(Punti(0)(cc).Center.Y))), Math.Max(0, Math.Min(DQ * (DG + 1) - 1, CInt(Punti(0)(cc).Center.X))), 0) Then

                    ' A zero-size rectangle drawn with thickness 5 marks a small square around the
                    ' centre, so the next frame tolerates a few pixels of drift.
                    CvInvoke.Rectangle(QCannyNew, New Rectangle(Point.Round(Punti(0)(cc).Center), New Size(0, 0)), New MCvScalar(255), 5)
                    CentriConfermati.Add(Punti(0)(cc).Center)

                    Continue For
                End If
            End If

            CvInvoke.Rectangle(QCannyNew, New Rectangle(Point.Round(Punti(0)(cc).Center), New Size(0, 0)), New MCvScalar(128), 5)

        Next

        ' On the first call QOld is Nothing, so no centre is confirmed and the function returns
        ' H_PochiCentriTrovati unless Pietre \ 6 is 0.
        QOld = QCannyNew.Copy


        If CentriConfermati.Count < Pietre \ 6 Then
            Return H_PochiCentriTrovati
        End If

        For p = 0 To CentriConfermati.Count - 2
            For Q = p + 1 To CentriConfermati.Count - 1
                ' Only pairs closer than 1.25 cells, roughly adjacent stones, give a slope sample.
                If Modulo(CType(CentriConfermati(p), PointF), CType(CentriConfermati(Q), PointF)) < DQ * 1.25 Then

                    Dim p1, p2 As Double

                    p1 = CType(CentriConfermati(p), PointF).X - CType(CentriConfermati(Q), PointF).X
                    p2 = CType(CentriConfermati(p), PointF).Y - CType(CentriConfermati(Q), PointF).Y

                    ' Vertical pairs are folded onto the horizontal angle. With dx = -2, dy = 20
                    ' this gives atan(2/20) ≈ 0.0997, the same as a horizontal pair with dx = 20,
                    ' dy = 2.
                    If Abs(p2) > Abs(p1) Then
                        kslope = Atan(-p1 / p2)
                    Else
                        kslope = Atan(p2 / p1)
                    End If

                    ' Samples beyond ±22.5° are dropped. Coincident centres give NaN and fail this
                    ' test too.
                    If Abs(kslope) < PI / 8 Then Slope.Add(kslope)

                End If
            Next
        Next

        ' A median needs more than DG samples. With fewer, SlopeMediana stays 0 and no rotation is
        ' applied.
        If Slope.Count > DG Then
            Slope.Sort()
            ' For an even count, the two middle values are averaged.
            If Slope.Count \ 2 = Slope.Count / 2.0 Then
                SlopeMediana = (Slope(Slope.Count \ 2) + Slope(Slope.Count \ 2 - 1)) / 2.0
            Else
                SlopeMediana = Slope(Slope.Count \ 2)
            End If
        End If

        kslope = SlopeMediana * 180 / PI

        If SlopeMediana <> 0 Then

            SlopeMediana = -SlopeMediana

            For cc = 0 To CentriConfermati.Count - 1
                ' Rotates about the image origin by minus the median slope, so the lattice becomes
                ' axis-aligned.
                CentriConfermati(cc) = New PointF(CType(CentriConfermati(cc), PointF).X * Math.Cos(SlopeMediana) - CType(CentriConfermati(cc), PointF).Y * Math.Sin(SlopeMediana), CType(CentriConfermati(cc), PointF).X * Math.Sin(SlopeMediana) + CType(CentriConfermati(cc), PointF).Y * Math.Cos(SlopeMediana))
            Next

        End If

        If CentriConfermati.Count > 0 Then
            For cc = 0 To CentriConfermati.Count - 1
                ' Residual from the nearest multiple of DQ. With DQ = 20, X = 43 gives 3 and X =
                ' 58 gives -2. CInt rounds half to even.
                SG_Old.Width += CType(CentriConfermati(cc), PointF).X - DQ * CInt(CType(CentriConfermati(cc), PointF).X / DQ)
                SG_Old.Height += CType(CentriConfermati(cc), PointF).Y - DQ * CInt(CType(CentriConfermati(cc), PointF).Y / DQ)
            Next

            SG_Old.Width = SG_Old.Width / CentriConfermati.Count
            SG_Old.Height = SG_Old.Height / CentriConfermati.Count

            For cc = 0 To CentriConfermati.Count - 1
                ' Subtracting the mean residual moves the average centre onto multiples of DQ.
                CentriConfermati(cc) = CType(CentriConfermati(cc), PointF) - SG_Old
            Next

        End If

        Dim HH1, HH2 As Integer
        ' Tries every whole-cell shift within a third of the board and keeps the one that puts the
        ' most centres on occupied points of move n.
        For i = -DG1 \ 3 To DG1 \ 3
            For j = -DG1 \ 3 To DG1 \ 3
                Max = 0
                KK = 0
                For cc = 0 To CentriConfermati.Count - 1
                    ' Node k*DQ maps to board index k-1, consistent with the corners at DQ and
                    ' DG*DQ in HCRetroproiezione.
                    HH1 = CInt(CType(CentriConfermati(cc), PointF).X / DQ) - 1 + j
                    HH2 = CInt(CType(CentriConfermati(cc), PointF).Y / DQ) - 1 + i
                    If HH1 >= 0 AndAlso HH1 <= DG1 AndAlso HH2 >= 0 AndAlso HH2 <= DG1 Then
                        KK += 1
                        If Partita.Posizione(HH1, HH2, n) <> 0 Then Max += 1
                    End If
                Next
                ' The comparison is strict, so the first best shift wins. If nothing matches,
                ' PuntoCentrale stays zero.
                If Max > MaxN.X Then
                    MaxN = New Point(Max, KK)
                    PuntoCentrale = New Size(DQ * j, DQ * i)
                End If
            Next
        Next
        For cc = 0 To CentriConfermati.Count - 1
            CentriConfermati(cc) = CType(CentriConfermati(cc), PointF) + PuntoCentrale
        Next
        ' Runs backwards so that RemoveAt does not skip elements.
        For cc = CentriConfermati.Count - 1 To 0 Step -1
            Dim aa As Integer = CInt(CType(CentriConfermati(cc), PointF).X / DQ) - 1
            Dim bb As Integer = CInt(CType(CentriConfermati(cc), PointF).Y / DQ) - 1
            If aa < 0 Or aa > DG1 Or bb < 0 Or bb > DG1 Then
                CentriConfermati.RemoveAt(cc)
            ElseIf Partita.Posizione(aa, bb, n) = 0 Then
                CentriConfermati.RemoveAt(cc)
            End If
        Next

        For cc = CentriConfermati.Count - 1 To 0 Step -1
            Dim c1 = CInt(CType(CentriConfermati(cc), PointF).X / DQ) * DQ
            Dim c2 = CInt(CType(CentriConfermati(cc), PointF).Y / DQ) * DQ
            ' Keeps only centres within DQ/5 of their node, for example 4 px when DQ = 20.
            If Modulo(New PointF(c1, c2), CType(CentriConfermati(cc), PointF)) > DQ / 5 Then
                CentriConfermati.RemoveAt(cc)
            End If
        Next

        If CentriConfermati.Count < 8 Then
            Return H_PochePietreNonDecentrate
        End If

        Dim Peso As Double = 1
        Dim AreaMax As Double

        Dim VerticiGriglia() As PointF
        ' Involucro receives the full convex hull, and AreaMax the area of the four-vertex polygon
        ' left after pruning.
        VerticiGriglia = HCSeleziona4Vertici(CentriConfermati, Involucro, AreaMax)

        If Not IsNothing(VerticiGriglia) AndAlso VerticiGriglia.Count = 4 Then

            For cc = 0 To 3
                v2(cc) = New PointF(CInt(VerticiGriglia(cc).X / DQ) * DQ, CInt(VerticiGriglia(cc).Y / DQ) * DQ)
            Next

            ' The quadrilateral of largest area gives the first estimate, with weight 1 (PesoTotale starts
            ' at 1).
            Punti1 = HCRetroproiezione(VerticiGriglia, SGIO, MI, -SlopeMediana, SG_Old - PuntoCentrale)

            ' Runs Max(8, hull size) - 1 more random estimates.
            For i = 2 To Math.Max(8, Involucro.Count)

                Punti4 = HCQuadrilateroCasuale(Involucro, Peso, AreaMax)
                ' HCSceltaIndici returns Nothing for hulls of fewer than 6 vertices, so 4- or
                ' 5-vertex hulls end here.
                If IsNothing(Punti4) Then Return H_QuadrilateroCasualeNonTrovato

                Punti4 = HCRetroproiezione(Punti4, SGIO, MI, -SlopeMediana, SG_Old - PuntoCentrale)
                ' An estimate contributes only if all four back-projected corners fall inside the
                ' frame.
                If PuntoInterno(Point.Round(Punti4(0))) And PuntoInterno(Point.Round(Punti4(1))) And PuntoInterno(Point.Round(Punti4(2))) And PuntoInterno(Point.Round(Punti4(3))) Then
                    PesoTotale = PesoTotale + Peso
                    For cc = 0 To 3
                        Punti1(cc).X = CType(Punti1(cc).X + Punti4(cc).X * Peso, Single)
                        Punti1(cc).Y = CType(Punti1(cc).Y + Punti4(cc).Y * Peso, Single)
                    Next
                End If
            Next

            ' Weighted mean. Example: a first estimate of x = 100 plus one of x = 110 with weight
            ' 0.8 gives (100 + 88) / 1.8 ≈ 104.4. Without VerticiGriglia, Punti1 keeps its zero
            ' initial points.
            For cc = 0 To 3
                Punti1(cc).X = CType(Punti1(cc).X / PesoTotale, Single)
                Punti1(cc).Y = CType(Punti1(cc).Y / PesoTotale, Single)
            Next

        End If

        For cc = 0 To 3

            v20(cc) = Point.Round(Punti1(cc))
            If PuntoInterno(v20(cc)) = False Then Return H_VerticiFuoriDalFrame

        Next

        AMRRaffinamento(v20, BN)
        ' A refined detection moves GrigliaAsyncStabile from 3 down to 2.
        If GrigliaAsyncStabile = 3 Then GrigliaAsyncStabile -= 1

        ' Corner order matches Vy in HCRetroproiezione: (DQ,DQ), (DG*DQ,DQ), (DG*DQ,DG*DQ),
        ' (DQ,DG*DQ).
        GobanIO(0, 0) = v20(0)
        GobanIO(DG1, 0) = v20(1)
        GobanIO(DG1, DG1) = v20(2)
        GobanIO(0, DG1) = v20(3)

        CalcolaGrigliaDaVertici(GobanIO, True, False)

        Return H_OK

    End Function

    ''' <summary>
    ''' Returns a new array without element Indice. Otherwise it returns V itself, which
    ''' HCSeleziona4Vertici detects because the count does not shrink.
    ''' </summary>
    Private Function HCEliminaIndice(Indice As Integer, V As PointF()) As PointF()

        Dim W As PointF()
        Dim cc As Integer
        Dim DD As Integer

        If Indice < 0 Or Indice >= V.Count Or V.Count < 2 Then Return V

        ReDim W(V.Count - 2)

        For cc = 0 To Indice - 1
            W(cc) = V(cc)
        Next
        For DD = Indice + 1 To UBound(V)
            W(DD - 1) = V(DD)
        Next

        Return W

    End Function

    ''' <summary>
    ''' True when every corner square of move n holds enough stones. Board sizes other than 9, 13
    ''' and 19 give False.
    ''' </summary>
    Private Function HCPietreNegliAngoli(n As Integer) As Boolean

        Dim LatoAngolo As Integer
        Dim Tot As Integer
        Dim Prem(1) As Point
        Dim MinPietre As Integer

        Select Case DG
            Case 9
                LatoAngolo = 4
                MinPietre = 2
            Case 13
                LatoAngolo = 5
                MinPietre = 2
            Case 19
                LatoAngolo = 5
                MinPietre = 2
            Case Else
                Return False
        End Select

        ' Each corner is checked as a square running from 0 to LatoAngolo-1 or from DG-LatoAngolo to DG1 in both
        ' directions. All four corners need at least MinPietre stones.
        Prem(0) = New Point(0, LatoAngolo - 1)
        ' For DG = 19 the two ranges are 0..4 and 14..DG1.
        Prem(1) = New Point(DG - LatoAngolo, DG1)

        For p1 = 0 To 1
            For p2 = 0 To 1
                Tot = 0
                For RR = Prem(p1).X To Prem(p1).Y
                    For cc = Prem(p2).X To Prem(p2).Y
                        If Partita.Posizione(cc, RR, n) <> 0 Then Tot += 1
                    Next
                Next
                If Tot < MinPietre Then Return False
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Picks four hull vertices in hull order. Peso returns their area as a fraction of AreaQMax,
    ''' and the first pick above 0.75 is accepted.
    ''' </summary>
    Private Function HCQuadrilateroCasuale(ByRef Involucro As PointF(), ByRef Peso As Double, AreaQMax As Double) As PointF()

        Dim v() As Integer = New Integer(3) {}
        Dim Tentativi As Integer = 0
        Dim Trovato As Boolean = False
        Dim w(3) As PointF

        ' At most 128 tries. If no quadrilateral passes, the
        ' last one tried is returned, together with its weight.
        While Trovato = False And Tentativi < 128
            Tentativi += 1
            v = HCSceltaIndici(Involucro)
            If IsNothing(v) Then Return Nothing

            If v(0) < v(1) And v(1) < v(2) And v(2) < v(3) Then
                For bb = 0 To 3
                    w(bb) = Involucro(v(bb))
                Next

                ' Peso is ByRef, so the caller uses this ratio as the estimate's weight.
                Peso = HCValutaAreaParziale(w) / AreaQMax

                If Peso > 0.75 Then    '       è una area notevole  --->  Esamina 

                    Trovato = True
                    Exit While

                End If
            End If
        End While

        Return w

    End Function

    ''' <summary>
    ''' Snaps each of the four centres to its lattice node and fits the perspective M1 from nodes to
    ''' centres. M1 then extrapolates the ideal board corners. Spostamento and Rotazione undo the
    ''' shift and rotation applied in HCCercaPietre, and MI carries the result into the frame.
    ''' </summary>
    Private Function HCRetroproiezione(ByRef CentriTrovati As PointF(), ByRef SGIO As Size(,), ByRef MI As Mat, Rotazione As Double, Spostamento As SizeF) As PointF()

        Dim c1 As Point
        Dim v1(3), vy(3) As PointF

        Dim VerticiGriglia As PointF() = New PointF(3) {}

        Vy(0) = New PointF(DQ, DQ)
        Vy(1) = New PointF(DG * DQ, DQ)
        Vy(2) = New PointF(DG * DQ, DG * DQ)
        Vy(3) = New PointF(DQ, DG * DQ)

        For i = 0 To 3
            ' Nearest lattice node of each centre, the source points for GetPerspectiveTransform.
            v1(i) = New PointF(CInt(CentriTrovati(i).X / DQ) * DQ, CInt(CentriTrovati(i).Y / DQ) * DQ)
        Next

        Dim M1 As Mat = CvInvoke.GetPerspectiveTransform(v1, CentriTrovati)

        Vy = CvInvoke.PerspectiveTransform(Vy, M1)
        For i = 0 To 3
            ' Adding SG_Old - PuntoCentrale and then rotating by +median reverses HCCercaPietre's
            ' rotate, subtract, add sequence in the opposite order.
            Vy(i) = Vy(i) + Spostamento

            Vy(i) = New PointF(CType(Vy(i).X * Math.Cos(Rotazione) - Vy(i).Y * Math.Sin(Rotazione), Single), CType(Vy(i).X * Math.Sin(Rotazione) + Vy(i).Y * Math.Cos(Rotazione), Single))
        Next

        Vy = CvInvoke.PerspectiveTransform(Vy, MI)
        For i = 0 To 3
            c1 = VerticePointDaInteger(i)
            ' Removes the stored per-corner offset SGIO at the grid index returned by
            ' VerticePointDaInteger.
            VerticiGriglia(i) = Vy(i) - SGIO(c1.X, c1.Y)

        Next

        Return VerticiGriglia

    End Function

    ''' <summary>
    ''' Draws four distinct indices by rejection: a used slot is set to -1 and redrawn. Sorting
    ''' keeps the quadrilateral in hull order.
    ''' </summary>
    Private Function HCSceltaIndici(ByRef V As PointF()) As Integer()

        Dim n As Integer = V.Count
        Dim jj As Integer
        Dim w(3) As Integer
        Dim Scelta As Integer
        Dim IndiciLiberi(n - 1) As Integer

        If n < 6 Then Return Nothing

        For Scelta = 0 To n - 1
            IndiciLiberi(Scelta) = Scelta
        Next
        Scelta = Rnd.Next(0, n)
        For jj = 0 To 3
            While IndiciLiberi(Scelta) < 0
                Scelta = Rnd.Next(0, n)
            End While
            w(jj) = IndiciLiberi(Scelta)
            IndiciLiberi(Scelta) = -1
        Next
        Array.Sort(w)

        Return w

    End Function

    Private Function HCSeleziona4Vertici(ByRef V As ArrayList, ByRef Involucro As PointF(), ByRef AreaMax As Double) As PointF()

        Dim W() As PointF
        Dim cc As Integer
        Dim indice As Integer
        Dim AreaP3 As Double

        ' The array is sized before the count test. With fewer than 4 points the function returns
        ' Nothing.
        ReDim W(V.Count - 1)

        If V.Count < 4 Then Return Nothing

        For cc = 0 To V.Count - 1
            W(cc) = CType(V(cc), PointF)
        Next

        W = CvInvoke.ConvexHull(W, False)
        Involucro = W

        ' Greedily drops the vertex whose removal keeps the largest area, until four remain. A
        ' hull that already has 4 vertices skips the loop and leaves AreaMax unchanged.
        Do While W.Count > 4
            indice = -1
            AreaMax = -1
            For cc = 0 To UBound(W)
                AreaP3 = HCValutaAreaParziale(W, cc)
                If AreaP3 > AreaMax Then
                    AreaMax = AreaP3
                    indice = cc
                End If
            Next

            If indice < 0 Then Return Nothing
            cc = W.Count
            W = HCEliminaIndice(indice, W)
            If W.Count >= cc Then Return Nothing
        Loop

        Return W

    End Function

    Private Function HCValutaAreaParziale(ByRef Vertici As PointF(), Optional Eliminare As Integer = -1) As Double

        Dim m1 As Integer = Vertici.Count
        Dim qq As Integer

        If Eliminare >= 0 And Eliminare < Vertici.Count Then m1 -= 1 '       Se l'indice è fuori dall'array c'è qualche errore

        ' Builds an m1 × 2 float matrix, one point per row, with vertex Eliminare left out.
        ' ContourArea with oriented False returns the unsigned area.
        Dim MV = New Image(Of Gray, Single)(2, m1)  ' questa Matrice serve a trovare l'area massima di tutto l'involucro meno un vertice alla volta

        m1 = 0
        For cc = 0 To Vertici.Count - 1
            If cc <> Eliminare Then
                MV.Data(m1, 0, 0) = Vertici(cc).X
                MV.Data(m1, 1, 0) = Vertici(cc).Y
                m1 += 1
            End If
        Next

        Return CvInvoke.ContourArea(MV, False)

    End Function

    ''' <summary>
    ''' Returns the index of the first item equal to riga after trimming and lowercasing, or -1.
    ''' </summary>
    Private Function IndiceElemento(ByRef cbo As ComboBox, riga As String) As Integer

        riga = LCase(Trim(riga))

        For gg As Integer = 0 To cbo.Items.Count - 1
            If LCase(Trim(CStr(cbo.Items(gg)))) = riga Then Return gg
        Next

        Return -1

    End Function

    ''' <summary>
    ''' The current frame position when reading a file, the count of examined frames when streaming,
    ''' and -1 otherwise or on error.
    ''' </summary>
    Private Function IndiceFotogramma() As Integer

        Try
            Select Case Analisi
                Case A_File
                    Return CInt(CaptureZ.GetCaptureProperty(CapProp.PosFrames))
                Case A_Stream
                    Return FrameEsaminati
                Case Else
                    Return -1
            End Select
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' First row whose column-1 text starts with " " &amp; D("W", -1) &amp; ":". The last row is
    ''' not checked, and -1 means none.
    ''' </summary>
    Private Function IndicePrimaBianca() As Integer

        Dim PrefissoBianco As String
        Dim TestoMossa As String

        PrefissoBianco = " " & D("W", -1) & ":"

        For x As Integer = 0 To lstMosse.Rows.Count - 2

            TestoMossa = lstMosse.Item(1, x).Value

            If String.IsNullOrEmpty(TestoMossa) = False AndAlso TestoMossa.StartsWith(PrefissoBianco) Then Return x

        Next

        Return -1

    End Function

    ''' <summary>
    ''' Scans from the newest row back for column-1 text ending in the stone's coordinate string, so
    ''' the most recent matching move wins.
    ''' </summary>
    Private Function IndiceUltimaGiocata(Pietra As Point) As Integer

        Dim x As Integer
        Dim stringaPietre As String

        stringaPietre = XY2Go(Pietra.X, Pietra.Y, -1)

        For x = lstMosse.Rows.Count - 2 To 0 Step -1

            If Strings.Right(CStr(lstMosse.Item(1, x).Value), Len(stringaPietre)) = stringaPietre Then Return x

        Next

        Return -1

    End Function
End Class
