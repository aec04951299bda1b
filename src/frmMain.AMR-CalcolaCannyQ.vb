' Tracks the four board corners from frame to frame, checks whether the tracked quadrilateral is
' plausible, and rebuilds the intersection grid from the accepted corners. AMR drives the
' tracking. AMRVertice template-matches each corner against the previous frame. AMRQuartoVertice
' can rebuild a single lost corner from a stored cross-ratio. AMRRaffinamento snaps the sides onto
' image edges. Per-corner fallback templates live in Frammento and FrammentoROI, with slot 0
' current and slot 1 restored on rejection. CalcolaCannyQ warps the frame onto a square board
' image and returns its Canny edges; the other routines measure intersection colour, the viewing
' angle, the speedometer needle angle and warning or status text.
Option Explicit On
Option Infer Off
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports System.Drawing.Drawing2D
Imports System.Numerics
Imports System.Threading
Imports System.Text.Json

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Sets up shared state before InitializeComponent, so that any handler raised while the
    ''' designer builds the form finds every array and object already allocated.
    ''' </summary>
    Public Sub New()
        ' Only (-1, -1) is a pass for XY2Go. SogliaHC holds the covered-board fractions at which
        ' the grid search moves from the lines (H2) to the stones (HC), and back.
        Passo = New Point(-1, -1)
        ' Multiples of a quarter pi from 0 to pi, five entries in all.
        PiQuarti = {0, Math.PI / 4, Math.PI / 2, 3 * Math.PI / 4, Math.PI}
        SogliaHC = New PointF(0.3, 0.5)
        HTTPclient = New System.Net.Http.HttpClient()
        Catturate = New ArrayList
        TrovateB = New Collection
        TrovateN = New Collection
        TrovateV = New Collection
        Rnd = New Random
        ' Square colour canvas of side LatoTachimetroBase for the speedometer drawing.
        Tachimetro = New Image(Of Bgr, Byte)(LatoTachimetroBase, LatoTachimetroBase)
        ' One row per possible 8-bit value, the shape of a byte lookup table.
        Sigmoid = New Matrix(Of Byte)(256, 1)
        Moltiplicatori = {1, 2, 4, 8}
        ' ReDim takes inclusive upper bounds, so Cos(360) and Sin(360) hold 361 entries indexed 0
        ' to 360; AnalizzaIncrocio reads them at every fifth index.
        ReDim Cos(360), Sin(360), DR(32), MG(2), MGPietre(1), Incrocio(4), Valori(19), Skip(4)
        ReDim FormStatus(4), NodoGeometrico(4), VKTVstrings(5), ELP(360), Frammento(3, 1), FrammentoROI(3, 1)
        ' The board arrays are 19 by 19 (indices 0 to 18), so every access such as Goban(DG1, DG1)
        ' needs DG1 to be at most 18.
        ReDim Goban(18, 18), SG(18, 18), GobanAsync(18, 18), GobanAsyncVecchio(18, 18), SGAsync(18, 18), Gruppo(18, 18), GobanEsteso(35, 1), GobanEstesoAsync(35, 1)
        ReDim Funzione(12, 380), NumeroAvvisi(1000), TimerAvvisi(1000), Preavvisi(1000)
        ' The arrays come first, because the designer's sizes already raise SizeChanged.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns AMR_OK plus one AMR_NoPer code per failed plausibility test; a negative total makes
    ''' the routine discard the tracked corners and keep the previous ones, rolling the fallback
    ''' templates back as well.
    ''' </summary>
    Private Function AMR() As Integer

        ' Analisi Marcata dei Rombi

        Dim i, j, k As Integer
        Dim RA(3), MRA(3) As Double
        Dim l As Integer
        Dim D As String
        Dim R() As Double = {1.0, 1.0, 1.0, 1.0}
        Dim Rminimo As Double = -1.0
        Dim TS As DateTime = Now
        Dim rndAMR As Boolean
        Dim TolleranzeRaffinamento As New PointF(0.25, 0.4)
        Dim NV(3) As Point
        Dim S As Integer = -1
        Dim NoRaffin As String = ""

        ' D is a local log line of semicolon-separated fields; placeholders such as S0 are
        ' replaced further down.
        D = Format(IndiceFotogramma(), "#,###,###,##0") + ";TempoTotale;"

        ' Right after a manual calibration the corners are taken as they are, and only this one
        ' call is skipped.
        If EffettuataCalibrazioneManuale Then
            EffettuataCalibrazioneManuale = False
            Return AMR_OK
        End If

        ' Per corner: the match score (0 best, 1 meaning no usable match) goes into R, and the
        ' indices of corners whose result came from the stored fallback template are collected in
        ' NoRaffin.
        For i = 0 To 3
            R(i) = 1.0
            rndAMR = False
            NV(i) = AMRVertice(i, R(i), TolleranzeRaffinamento, rndAMR, False)
            If rndAMR Then
                NoRaffin = NoRaffin & Format(i, "")
            End If
            D = D + ";" + Format(CInt(100 * R(i)), "")
        Next

        D = D + ";" + NoRaffin + ";"

        ' Rminimo starts at -1, so S always ends up as the corner with the highest (worst) score;
        ' on ties the first corner wins.
        For i = 0 To 3
            If R(i) > Rminimo Then
                Rminimo = R(i)
                S = i
            End If
        Next

        Array.Sort(R)

        ' A single corner is rebuilt only when three scores are good and one is bad. With scores
        ' 0.05, 0.1, 0.2 and 0.6, the sorted R(2)=0.2 is below 0.25 and R(3)=0.6 is above 0.4, so
        ' the 0.6 corner is recomputed from the other three. "And 3" is modulo 4 for these
        ' non-negative indices.
        If S >= 0 And R(2) < TolleranzeRaffinamento.X And R(3) > TolleranzeRaffinamento.Y Then
            NV(S) = AMRQuartoVertice(NV((S + 1) And 3), NV((S + 2) And 3), NV((S + 3) And 3), S)
        Else
            S = -1
        End If

        ' Refinement runs even when the corners are later rejected; a rejection overwrites NV
        ' anyway.
        AMRRaffinamento(NV, FrameBN)

        If S >= 0 Then
            D = D + Format(S, "")
        End If
        ' Drift of the quadrilateral's cross-ratio from the stored reference BirapportoVertici.
        Dim DBV As Double = (BirapportoVertici - AMRBirapporto(NV(0), NV(1), NV(2), NV(3))).Magnitude

        D = D + ";S0;S1;S2;S3;;"

        ' MRA(k) is how far corner k moved from its current Goban position, written into the log
        ' in place of its Sk placeholder.
        For i = 0 To 1
            For j = 0 To 1
                k = VerticeIntegerDaPoint(New Point(i, j))
                MRA(k) = Modulo(NV(k), Goban(i * DG1, j * DG1))
                D = D.Replace("S" & Format(k, ""), Format(MRA(k), "0.0"))
            Next
        Next

        Array.Sort(MRA)

        ' Tangent of the angle PdVAngolo gives between each new side NV(i)->NV(i+1) and the
        ' matching side given by VerticeGobanDaInteger; after sorting, RA(3)-RA(0) is the spread
        ' of these values.
        For i = 0 To 3
            RA(i) = Math.Tan(PdVAngolo(NV((i + 1) Mod 4), NV(i), VerticeGobanDaInteger((i + 1) Mod 4), VerticeGobanDaInteger(i)))
        Next

        Array.Sort(RA)

        AMR = AMR_OK
        ' The cross-ratio test applies only once a non-zero reference exists.
        If DBV > BVToll And BirapportoVertici <> Complex.Zero Then
            AMR += AMR_NoPerBirapporto
        End If
        ' One corner moving more than twice as far as the next largest mover suggests it jumped on
        ' its own.
        If MRA(3) > 2 * MRA(2) Then
            AMR += AMR_NoPerDeltaVSingolo
        End If
        ' The two largest moves exceeding three times the two smallest means the quadrilateral
        ' deformed instead of shifting as a whole.
        If (MRA(3) + MRA(2)) > 3 * (MRA(1) + MRA(0)) Then
            AMR += AMR_NoPerDeltaVCoppia
        End If
        If RA(3) - RA(0) > 0.021 Then
            AMR += AMR_NoPerDeltaP
        End If
        If Dubbi > (DG * 2) Then
            AMR += AMR_NoPerDubbi
        End If

        ' Rejection puts the previous corners back and restores each fallback template from slot
        ' 1.
        If AMR < 0 Then

            NV(0) = Goban(0, 0)
            NV(1) = Goban(DG1, 0)
            NV(2) = Goban(DG1, DG1)
            NV(3) = Goban(0, DG1)

            For l = 0 To 3
                Frammento(l, 0) = Frammento(l, 1)
                FrammentoROI(l, 0) = FrammentoROI(l, 1)
            Next

        End If

        ' Accepted or restored corners are written to the grid and to the game record for move
        ' Numero, then the whole grid is recomputed from them.
        For i = 0 To 1
            For j = 0 To 1
                k = VerticeIntegerDaPoint(New Point(i, j))
                Goban(i * DG1, j * DG1) = NV(k)
                Partita.Vertici(i, j, Numero) = NV(k)
            Next
        Next

        CalcolaGrigliaDaVertici(Goban, True, True)

    End Function

    ''' <summary>
    ''' Complex cross-ratio ((A-C)(B-D))/((B-C)(A-D)) of four image points treated as complex
    ''' numbers; AMR compares it against BirapportoVertici, and AMRQuartoVertice inverts it.
    ''' </summary>
    Private Function AMRBirapporto(ByVal A As Point, ByVal B As Point,
                                   ByVal C As Point, ByVal D As Point) As Numerics.Complex

        ' Birapporto DI VERTICI
        Dim a0, b0, c0, d0 As Complex

        a0 = New Complex(A.X, A.Y)
        b0 = New Complex(B.X, B.Y)
        c0 = New Complex(C.X, C.Y)
        d0 = New Complex(D.X, D.Y)

        Return ((a0 - c0) * (b0 - d0)) / ((b0 - c0) * (a0 - d0))

    End Function

    ''' <summary>
    ''' Maps a position along board side Lato, at depth Interno inward, to grid coordinates. With
    ''' DG1=18, Posizione 5 on side 1 at depth 2 gives (16,5). Sides outside 0..3 give (-1,-1).
    ''' </summary>
    Private Function AMRp(ByVal Posizione As Integer, ByVal Lato As Integer, Optional ByVal Interno As Integer = 0) As Point

        ' per:  NGx  - lato, spessore     2009.01.20 v.1.8wl   |
        ' Restituisce le coordinate del punto "a profondita'    |
        ' richiesta" sul "lato" di "Goban" alla "Postione"     |

        Select Case Lato

            Case 0
                AMRp.X = Posizione
                AMRp.Y = Interno
            Case 1
                AMRp.X = DG1 - Interno
                AMRp.Y = Posizione
            Case 2
                AMRp.X = Posizione
                AMRp.Y = DG1 - Interno
            Case 3
                AMRp.X = Interno
                AMRp.Y = Posizione
            Case Else
                AMRp.X = -1
                AMRp.Y = -1

        End Select

    End Function

    ''' <summary>
    ''' Solves for the corner A that makes AMRBirapporto(A,B,C,D) equal the reference, with B, C, D
    ''' the three following corners. The closed form comes from rearranging (A-C)(B-D) = r(B-C)(A-D)
    ''' for A.
    ''' </summary>
    Private Function AMRQuartoVertice(ByVal B As Point, ByVal C As Point,
                                      ByVal D As Point, ByVal k As Integer) As Point

        ' Calcola il quarto vertice in funzione di altri tre
        Dim B0, C0, D0, r0 As Complex

        B0 = New Complex(B.X, B.Y)
        C0 = New Complex(C.X, C.Y)
        D0 = New Complex(D.X, D.Y)

        Try
            r0 = BirapportoVertici

            ' Rotating the vertex order by one corner turns the cross-ratio r into r/(r-1), while
            ' a rotation by two leaves it unchanged. An odd starting corner therefore needs the
            ' converted value.
            If (k And 1) = 1 Then r0 /= (r0 - (New Complex(1, 0)))

            Dim rr As Complex = (C0 * (D0 - B0) + D0 * r0 * (B0 - C0)) / (D0 - B0 + r0 * (B0 - C0))
            Return New Point(rr.Real, rr.Imaginary)
        Catch ex As Exception
            ' Any exception in the computation or the integer conversion yields (-1,-1).
            Return New Point(-1, -1)
        End Try

    End Function

    ''' <summary>
    ''' V is updated in place; callers get the refined corners back in the same array.
    ''' </summary>
    Private Sub AMRRaffinamento(ByRef V() As Point, ByRef BN As Emgu.CV.Image(Of Gray, Byte))

        Dim i As Integer
        Dim R(0 To 3) As RettaPerDuePunti

        ' Side 0 keeps its two unrefined corners, while sides 1 to 3 are refitted by
        ' RaffinamentoRegressivo on the edge image BN.
        R(0).P1 = V(0)
        R(0).P2 = V(1)
        For i = 1 To 3
            R(i) = RaffinamentoRegressivo(BN, V(i), V((i + 1) Mod 4), i)
        Next

        ' Vertex i is where side i meets the previous side (i+3 mod 4); vertex 0 lies on side 0
        ' and side 3.
        For i = 0 To 3
            V(i) = Point.Round(DuRette(R(i).P1, R(i).P2, R((i + 3) Mod 4).P1, R((i + 3) Mod 4).P2))
        Next

    End Sub

    ''' <summary>
    ''' Finds where corner Vertice moved between FrameBNOld and FrameBN. Rmin receives the
    ''' normalized squared-difference score (lower is better) and Sovrascritto is set when the
    ''' stored fallback template supplied the answer. Corners 0 to 3 are (0,0), (DG1,0), (DG1,DG1)
    ''' and (0,DG1).
    ''' </summary>
    Private Function AMRVertice(ByVal Vertice As Integer, ByRef Rmin As Double,
                                ByVal Tolleranze As PointF, ByRef Sovrascritto As Boolean, Optional ShowDebug As Boolean = False) As Point
        Dim R As Double
        Dim mydump As Point
        Dim S As Size, lx, ly As Integer
        Dim PP As Point
        Dim Rmax As Double

        lx = IIf(Vertice = 0 Or Vertice = 3, 0, DG1)
        ly = IIf(Vertice < 2, 0, DG1)

        ' Without a stone-size estimate no window can be sized, so the old corner is kept with the
        ' worst score of 1.
        If DimensionePietra(lx, ly, D_LarghezzaEllittica) < 0 Or DimensionePietra(lx, ly, D_AltezzaEllittica) < 0 Then
            Rmin = 1
            Return (Goban(lx, ly))
        End If

        ' DimensionePietra restituisce una misura L "profonda" DDG * DQ * 2 \ 9
        ' Traslo a 3 / 4 di L per essere evidentemente dentro la pietra
        S = New Size(CInt(DimensionePietra(lx, ly, D_LarghezzaEllittica) * 3 / 4) - 1,
                     CInt(DimensionePietra(lx, ly, D_AltezzaEllittica) * 3 / 4) - 1)

        ' The template is a (2S+1)-pixel box of the previous frame centred on the old corner.
        FrameBNOld.ROI = New Rectangle(Goban(lx, ly) - S, New Size((1 + (2 * S.Width)), 1 + (2 * S.Height)))

        ' Below 3% non-zero pixels the template has too little structure to match, so the old
        ' corner is kept with score 1.
        If (FrameBNOld.CountNonzero()(0) / ((1 + (2 * S.Width)) * (1 + (2 * S.Height)))) < 0.03 Then
            Rmin = 1
            Return (Goban(lx, ly))
        End If

        ' The search window has three times the template's half-size, which allows movement of up
        ' to twice the half-size per frame.
        S = New Size(3 * S.Width, 3 * S.Height)

        FrameBN.ROI = New Rectangle(Goban(lx, ly) - S, New Size((1 + (2 * S.Width)), 1 + (2 * S.Height)))
        CvInvoke.MinMaxLoc(FrameBN.MatchTemplate(FrameBNOld, TemplateMatchingType.SqdiffNormed),
                           R, Rmax, PP, mydump)

        ' The offset is the best-match position plus the search origin minus the template origin.
        ' With corner (100,100), S=(5,5): the template sits at (95,95) and the search window at
        ' (85,85), so PP=(10,10) means no motion and PP=(12,10) gives (102,100).
        AMRVertice = New Point(Goban(lx, ly).X + PP.X + FrameBN.ROI.X - FrameBNOld.ROI.Location.X,
                               Goban(lx, ly).Y + PP.Y + FrameBN.ROI.Y - FrameBNOld.ROI.Location.Y)
        Rmin = R

        ' A good match stores this template as the fallback. A poor one retries with the last
        ' stored fallback, measuring the offset from where that fallback was cut, and keeps it
        ' only if it scores under the stricter X tolerance.
        If Rmin < Tolleranze.Y Then
            Frammento(Vertice, 0) = FrameBNOld.Copy
            FrammentoROI(Vertice, 0) = FrameBNOld.ROI.Location
        Else
            If Not IsNothing(Frammento(Vertice, 0)) Then
                CvInvoke.MinMaxLoc(FrameBN.MatchTemplate(Frammento(Vertice, 0), TemplateMatchingType.SqdiffNormed),
                                   R, Rmax, PP, mydump)
                If R < Tolleranze.X Then
                    Sovrascritto = True
                    Rmin = R
                    AMRVertice = New Point(Goban(lx, ly).X + PP.X + FrameBN.ROI.X - FrammentoROI(Vertice, 0).X,
                                           Goban(lx, ly).Y + PP.Y + FrameBN.ROI.Y - FrammentoROI(Vertice, 0).Y)
                End If
            End If
        End If

        ' Debug path: saves the search window and the template used, then draws a cross at the
        ' found corner coloured by score, with later tests overriding earlier colours.
        If ShowDebug Then
            FrameBN.Not.Save(HomePath & "temp\" & Format(IndiceFotogramma(), "000") & "-I" & Format(Vertice, "") & ".png")
            If Sovrascritto Then
                Frammento(Vertice, 0).Not.Save(HomePath & "temp\" & Format(IndiceFotogramma(), "000") & "-T" & Format(Vertice, "") & Format(100 * R / Rmax, "s_[00.0]") & ".png")
            Else
                FrameBNOld.Not.Save(HomePath & "temp\" & Format(IndiceFotogramma, "000") & "-T" & Format(Vertice, "") & Format(100 * R / Rmax, "_[00.0]") & ".png")
            End If
            Dim trov As Pen = New Pen(Brushes.Red, 3)
            Dim myGraphics As Graphics = Graphics.FromImage(picFrame.Image)
            If Rmin < Tolleranze.X Then
                trov = New Pen(Brushes.White, 3)
            End If
            If Rmin < Tolleranze.Y Then
                trov = New Pen(Brushes.Orange, 3)
            End If
            trov.Alignment = PenAlignment.Center

            Dim p As Point = AMRVertice
            If chkRettifica.Checked Then p = QDaFrame(p)
            myGraphics.DrawLine(trov, p.X - 15, p.Y, p.X + 15, p.Y)
            myGraphics.DrawLine(trov, p.X, p.Y - 15, p.X, p.Y + 15)
            picFrame.Refresh()
            myGraphics.Dispose()
        End If

        ' Both ROIs are cleared so that later users of the shared frames see whole images.
        FrameBNOld.ROI = Nothing
        FrameBN.ROI = Nothing

    End Function

    ''' <summary>
    ''' Returns six features for intersection (x,y): R(1) luma and R(2) chroma averaged over a ring,
    ''' R(3) colour variation along a spiral, R(4) mean hue, R(5) mean saturation. R(0) stays 0, and
    ''' all six are 0 when the sampled area leaves the frame.
    ''' </summary>
    Private Function AnalizzaIncrocio(ByVal Coord As Point, ByRef Attuale As Emgu.CV.Image(Of BGR, Byte),
                                      ByRef HLS As Emgu.CV.Image(Of HLS, Byte), ByVal Posizione As Integer,
                                      ByVal x As Integer, ByVal y As Integer) As Double()
        Dim i, j As Integer
        Dim mR, mG, mB, C, L, DM, MC, N, SH, SV, LB, SB, VB As Double
        Dim D2P8C As Integer
        Dim rT, rTV, Raggio As Double

        Dim R(0 To 5) As Double

        mR = 0
        mG = 0
        mB = 0
        C = 0
        L = 0
        N = 0
        SH = 0
        SV = 0

        ' (x1,y1) is the intersection and (x2,y2) the same point moved by its SG offset.
        Dim x1 As Integer = Coord.X
        Dim x2 As Integer = x1 + SG(x, y).Width
        Dim y1 As Integer = Coord.Y
        Dim y2 As Integer = y1 + SG(x, y).Height

        ' The sampling radius is a sixth of the stone's elliptic width.
        D2P8C = DimensionePietra(x, y, D_LarghezzaEllittica) / 6

        If Not PuntoInterno(New Point(x1 - D2P8C, y1 - D2P8C)) Or
           Not PuntoInterno(New Point(x1 + D2P8C, y1 + D2P8C)) Or
           Not PuntoInterno(New Point(x2 - D2P8C, y2 - D2P8C)) Or
           Not PuntoInterno(New Point(x2 + D2P8C, y2 + D2P8C)) Then

            Return (R)

        End If

        Dim Czero As Integer = 0
        Dim pma As Integer = D2P8C * D2P8C
        ' pmi equals (2·D2P8C/3)², so only pixels that are within D2P8C of the shifted point and
        ' at least two-thirds of that distance from the intersection itself are sampled.
        Dim pmi As Integer = D2P8C * D2P8C * 4 / 9

        For i = Math.Max(0, x2 - D2P8C) To Math.Min(x2 + D2P8C, Attuale.Width - 1)
            Dim dvx1 As Integer = i - x1
            Dim dvx2 As Integer = i - x2
            For j = Math.Max(0, y2 - D2P8C) To Math.Min(y2 + D2P8C, Attuale.Height - 1)
                Dim dvy1 As Integer = j - y1
                Dim dvy2 As Integer = j - y2
                If dvx2 * dvx2 + dvy2 * dvy2 <= pma Then
                    If (dvx1 * dvx1 + dvy1 * dvy1) >= pmi Then
                        mR = mR + CInt(Attuale.Data(j, i, 2))
                        mG = mG + CInt(Attuale.Data(j, i, 1))
                        mB = mB + CInt(Attuale.Data(j, i, 0))
                        SH = SH + HLS.Data(j, i, 0)
                        SV = SV + HLS.Data(j, i, 2)
                        Czero += 1
                    End If
                End If
            Next
        Next

        ' MC is the grey level of the averaged colour; mR, mG and mB are truncated to whole
        ' averages by integer division.
        MC = (mR + mG + mB) / (Czero * 3)

        mR = mR \ Czero
        mG = mG \ Czero
        mB = mB \ Czero

        SH = SH / Czero
        SV = SV / Czero

        ' DM is the distance of the mean colour from the grey axis, a chroma measure; LB is Rec.
        ' 601 luma.
        DM = Math.Sqrt(((MC - mR) ^ 2) + ((MC - mG) ^ 2) + ((MC - mB) ^ 2))

        LB = 0.299 * mR + 0.587 * mG + 0.114 * mB
        R(1) = LB
        R(2) = DM

        rTV = 0
        Raggio = DimensionePietra(x, y, D_LarghezzaEllittica) / 8

        Dim Lr, Lg As Double
        Lr = 0 : Lg = 0
        ' Spiral of 73 samples around the unshifted point, with radius growing from 0 to an eighth
        ' of the stone width. It sums the step between consecutive samples in the (chroma, luma)
        ' plane.
        For C = 0 To 360 Step 5
            Dim Q As Double = Raggio * C / 360
            i = Q * Cos(C)
            j = Q * Sin(C)
            Dim PX As Bgr = Attuale.Item(y1 + j, x1 + i)
            Dim Pr As Integer = CInt(PX.Red)
            Dim Pg As Integer = CInt(PX.Green)
            Dim Pb As Integer = CInt(PX.Blue)
            MC = (Pr + Pg + Pb) / 3
            DM = Math.Sqrt(((MC - Pr) ^ 2) + ((MC - Pg) ^ 2) + ((MC - Pb) ^ 2))
            LB = 0.299 * Pr + 0.587 * Pg + 0.114 * Pb
            rT = 0
            ' The Lg check skips the first sample, which has no predecessor, and also any sample
            ' following a pixel of zero luma.
            If Lg <> 0 Then rT = Math.Sqrt(((DM - Lr) ^ 2) + ((LB - Lg) ^ 2))
            rTV += rT
            Lr = DM
            Lg = LB
        Next
        R(3) = rTV

        R(4) = SH
        R(5) = SV

        ' With GobanGrigio set, the hue- and chroma-based features are zeroed and only luma and
        ' saturation remain.
        If GobanGrigio Then
            R(2) = 0 : R(3) = 0
            R(4) = 0
        End If

        Return (R)

    End Function

    ''' <summary>
    ''' Elevation in degrees of the viewpoint PdV7D as seen from an intersection: atan(height / plan
    ''' distance). A height of 300 at plan distance 400 gives about 36.87. Bad indices, an unknown
    ''' board size or a zero height give -1.
    ''' </summary>
    Private Function AngoloDiVista(Intersezione As Point) As Double

        If DG < 0 Or Intersezione.X < 0 Or Intersezione.X > DG1 Or Intersezione.Y < 0 Or Intersezione.Y > DG1 Or PdV7D.Z = 0.0 Then
            AngoloDiVista = -1.0
        Else
            Dim PdVP As PointF = PdVPiantaDaGoban(PdVGobanDaFrame(Goban(Intersezione.X, Intersezione.Y) + SG(Intersezione.X, Intersezione.Y), LatoOrtogonale), LatoOrtogonale)
            AngoloDiVista = Math.Atan(PdV7D.Z / Modulo(New PointF(PdV7D.X - PdVP.X, PdV7D.Y - PdVP.Y), New PointF(0, 0))) * 180 / Math.PI
        End If

    End Function

    ''' <summary>
    ''' Needle-tip offset on a logarithmic dial: v=0 gives a=-pi/6, and v=30 makes v·7/32+1 equal
    ''' 2.75², so a=7pi/6, a 240-degree sweep. Values above 30 are pinned to 31.5, slightly past the
    ''' end.
    ''' </summary>
    Private Function AngoloTachimetro(ByVal v As Double, ByVal r As Double) As Size
        Dim a As Double

        v = Math.Max(0, v)
        If v > 30 Then v = 31.5
        a = ((((8 * Math.Log((v / (32 / 7)) + 1)) / Math.Log(2.75 ^ 2)) - 1) * Math.PI) / 6

        ' Both components are negated, so v=0 points to the lower left in image coordinates, y
        ' growing downward.
        Return (New Size(CInt(-r * Math.Cos(a)), CInt(-r * Math.Sin(a))))

    End Function

    ''' <summary>
    ''' Concatenates, in fixed order, one phrase for each warning flag fully set in ElencoAvvisi,
    ''' each wrapped in Prefisso and Suffisso; no flags gives an empty string.
    ''' </summary>
    Private Function AvvisiTestuali(ElencoAvvisi As Integer, Prefisso As String, Suffisso As String) As String
        Dim s As String = ""

        If (ElencoAvvisi And I_HandicapNonInHoshi) = I_HandicapNonInHoshi Then s = s + Prefisso + D("handicap stones not in hoshi", -1) + Suffisso
        If (ElencoAvvisi And I_HandicapMalDichiarato) = I_HandicapMalDichiarato Then s = s + Prefisso + D("number of handicap stones wrongly declared", -1) + Suffisso
        ' This phrase is stored with an ampersand, so the ampersand is removed and the text
        ' lowercased to fit the list.
        If (ElencoAvvisi And I_MossaIllecita) = I_MossaIllecita Then s = s + Prefisso + D("&Illegal move", -1).Replace("&", "").ToLower() + Suffisso
        If (ElencoAvvisi And I_PassoDaVerificare) = I_PassoDaVerificare Then s = s + Prefisso + D("verify Pass", -1) + Suffisso
        If (ElencoAvvisi And I_SequenzaDaVerificare) = I_SequenzaDaVerificare Then s = s + Prefisso + D("verify moves' order", -1) + Suffisso
        If (ElencoAvvisi And I_SuicidioIllecito) = I_SuicidioIllecito Then s = s + Prefisso + D("suicide move", -1) + Suffisso
        ' Under the K_Ing ko rule the breach is reported only as possible.
        If (ElencoAvvisi And I_InfrazioneKo) = I_InfrazioneKo Then s = s + Prefisso + If(Regole.Ko = K_Ing, D("possible breach of the selected ko rule", -1), D("breach of the selected ko rule", -1)) + Suffisso
        If (ElencoAvvisi And I_PietraDaEliminare) = I_PietraDaEliminare Then s = s + Prefisso + D("stone possibly wrongly recognised", -1) + Suffisso
        If (ElencoAvvisi And I_PietraInserita) = I_PietraInserita Then s = s + Prefisso + D("stone possibly recognised late", -1) + Suffisso
        If (ElencoAvvisi And I_MossaAffidabile) = I_MossaAffidabile Then s = s + Prefisso + D("certain move", -1) + Suffisso
        If (ElencoAvvisi And I_ColoreIllecito) = I_ColoreIllecito Then s = s + Prefisso + D("illicit stone colour", -1) + Suffisso
        If (ElencoAvvisi And I_CoordinataXIllecita) = I_CoordinataXIllecita Then s = s + Prefisso + D("illicit horizontal coordinate", -1) + Suffisso
        If (ElencoAvvisi And I_CoordinataYIllecita) = I_CoordinataYIllecita Then s = s + Prefisso + D("illicit vertical coordinate", -1) + Suffisso
        If (ElencoAvvisi And I_IntersezioneOccupata) = I_IntersezioneOccupata Then s = s + Prefisso + D("not empty intersection", -1) + Suffisso

        Return (s)
    End Function

    ''' <summary>
    ''' Shows a status message stamped [HH:mm:ss]. The full text is kept in lblStatus.Tag and the
    ''' visible text is a one-line version fitted to the label; any error in this routine is
    ''' ignored.
    ''' </summary>
    Public Sub BarraDiStato(t As String, Optional Accoda As Boolean = False, Optional AvvisoCongelamento As Boolean = False)
        Dim TS As String = Format(Now, "[HH:mm:ss] ")
        On Error Resume Next

        If AvvisoCongelamento Then
            t = D("The video live feed seems to be frozen. Please, reactivate it as soon as possible!", -1)
        ElseIf lblStatus.Text.StartsWith(TS) Then
            t = t.Replace(TS, ", ")
            Accoda = True
        End If
        If Accoda Then
            t = CType(lblStatus.Tag, String) & t
        End If

        ' The freeze warning saves the previous text in UltimoStato only on entering the red
        ' state, so repeated warnings don't overwrite it.
        If AvvisoCongelamento Then
            If lblStatus.BackColor <> Color.Red Then
                UltimoStato = CType(lblStatus.Tag, String)
                lblStatus.BackColor = Color.Red
                lblStatus.ForeColor = Color.Yellow
                lblStatus.Font = New Drawing.Font(lblStatus.Font, FontStyle.Bold)
            End If
        Else
            If lblStatus.BackColor <> SystemColors.Control Then
                lblStatus.Font = New Drawing.Font(lblStatus.Font, FontStyle.Regular)
                lblStatus.ForeColor = SystemColors.ControlText
                lblStatus.BackColor = SystemColors.Control
            End If
        End If

        lblStatus.Tag = t
        lblStatus.Text = Ridimensiona(t.Replace(vbCrLf, " / "), lblStatus.Font, lblStatus.Width - 1, False)

        On Error GoTo 0

    End Sub

    Private Function Bool01(ByVal b As Boolean) As String
        If b Then Return ("1") Else Return ("0")
    End Function

    ''' <summary>
    ''' True for any point on the outer lines, index 0 or DG1 on either axis.
    ''' </summary>
    Private Function Bordo(ByVal punto As Point) As Boolean

        ' per:  NGx  - lato, spessore     2009.01.20 v.1.8wn    |
        ' Restituisce TRUE se punto e' su un bordo della Goban  |

        If (punto.X = 0) Or (punto.Y = 0) Or
           (punto.X = DG1) Or (punto.Y = DG1) Then Return (True) Else Return (False)

    End Function

    ''' <summary>
    ''' Warps the board from the frame onto a square image and returns its Canny edges. The forward
    ''' and inverse matrices come back through M and MI, and the Otsu threshold through s; they are
    ''' also stored in Matrice and MatriceInversa when AggiornaMatrici is True.
    ''' </summary>
    Private Function CalcolaCannyQ(ByRef GobanIO As Point(,), ByRef SGIO As Size(,), ByRef FileIO As Emgu.CV.Image(Of BGR, Byte),
                                   ByRef FileIOQ As Emgu.CV.Image(Of BGR, Byte), ByVal AggiornaMatrici As Boolean,
                                   Optional ByRef s As Integer = -1, Optional ByRef M As Mat = Nothing, Optional ByRef MI As Mat = Nothing) As Emgu.CV.Image(Of Gray, Byte)

        Dim PV(0 To 3) As PointF
        Dim PVQ(0 To 3) As PointF

        ' Corners in the order top-left, top-right, bottom-right, bottom-left, each moved by its
        ' SG offset; PVQ must keep the same order.
        PV(0) = GobanIO(0, 0) + SGIO(0, 0)
        PV(1) = GobanIO(DG1, 0) + SGIO(DG1, 0)
        PV(2) = GobanIO(DG1, DG1) + SGIO(DG1, DG1)
        PV(3) = GobanIO(0, DG1) + SGIO(0, DG1)

        ' The board corners map to a square with a fixed 25-pixel margin top-left and a DQ margin
        ' bottom-right. For DG 19 the corners fall at 25 and 475 in a 500-pixel image.
        PVQ(0) = New PointF(25, 25)
        PVQ(1) = New PointF(DG * DQ, 25)
        PVQ(2) = New PointF(DG * DQ, DG * DQ)
        PVQ(3) = New PointF(25, DG * DQ)

        M = CvInvoke.GetPerspectiveTransform(PV, PVQ)
        MI = CvInvoke.GetPerspectiveTransform(PVQ, PV)

        If AggiornaMatrici Then
            Matrice = M : MatriceInversa = MI
        End If

        ' Spins, letting pending UI events run, until the output image exists; WarpPerspective
        ' needs it.
        While FileIOQ Is Nothing
            Application.DoEvents()
            Thread.Sleep(Pausa)
        End While

        ' The output is DQ·(DG+1) pixels square with area interpolation, and pixels outside the
        ' board are filled with the zero scalar.
        CvInvoke.WarpPerspective(FileIO, FileIOQ, M, New Size(DQ * (DG + 1), DQ * (DG + 1)),
                             Inter.Area, Warp.Default, BorderType.Constant, New MCvScalar())

        s = SogliaOtsu(FileIOQ)

        ' The Otsu threshold is the upper Canny threshold and its integer half the lower one:
        ' s=120 gives 120 and 60.
        Return (FileIOQ.Canny(s, s \ 2))

    End Function


End Class
