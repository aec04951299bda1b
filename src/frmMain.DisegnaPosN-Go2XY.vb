' Draws overlays on the captured board frame and in the magnifier, and supplies geometry,
' move-list, control-state, formatting and coordinate helpers for the form. Most drawing reads the
' intersections' pixel points from Goban and per-intersection measures from DimensionePietra. It
' takes FileAttuale or the scratch frame FrameTemporaneo, draws on an image and shows it in
' picFrame or picStones with a Refresh. ElencoPietreContemporanee fills ELP and returns its last
' index, and DisegnaQuadrilateroRosso reads ELP only after calling it. DisegnaZoom keeps
' UltimoZoom and GrigliaNera between calls to skip repeated work and to undo the darkened square
' it drew on an earlier click.
Imports System.Text.Json
Imports System.Drawing.Imaging
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports System.Numerics

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Const Coordinate As String = "ABCDEFGHJKLMNOPQRST"
    Private Const I_PietraDaEliminare As Integer = 128

    ''' <summary>
    ''' Outlines one side of the board, chosen by PosN, as a closed curve from beyond that edge to
    ''' the centre. With ReloadImage the frame is first restored from FrameTemporaneo. The indices
    ''' reach DG1 \ 2 - 2 and DG1 \ 2 + 2, so DG1 \ 2 must be at least 2. Any other PosN leaves R at
    ''' 0 and all six points at the origin.
    ''' </summary>
    Private Sub DisegnaPosN(ByVal ReloadImage As Boolean)
        Dim R As Single
        If ReloadImage Then FileAttuale = FrameTemporaneo.Clone
        ' The curve is drawn through Graphics.FromImage on picFrame.Image, not on FileAttuale.
        picFrame.Image = FileAttuale.ToBitmap
        If picEquazione.Visible Then picEquazione.Visible = False
        picFrame.Refresh()
        Dim Kifu As Graphics = Graphics.FromImage(picFrame.Image)
        Dim P(5) As PointF
        Select Case PosN
            Case "N"
                R = DimensionePietra(DG1 \ 2, 0, D_LarghezzaEllittica)
                ' P(0) mirrors the next line's point through the edge point, one spacing outside
                ' the board: edge (100,50) and next row (100,80) give (100,20).
                P(0) = New PointF(2 * Goban(DG1 \ 2, 0).X - Goban(DG1 \ 2, 1).X, 2 * Goban(DG1 \ 2, 0).Y - Goban(DG1 \ 2, 1).Y)
                ' P(1), P(2), P(4) and P(5) are midpoints between neighbouring intersections on
                ' the line next to the edge, and P(3) is the centre in every case. The order runs
                ' tip, one side outward to inward, centre, other side inward to outward, so the
                ' closed curve goes round once.
                P(1) = New PointF((Goban(DG1 \ 2 + 2, 1).X + Goban(DG1 \ 2 + 1, 1).X) / 2, (Goban(DG1 \ 2 + 2, 1).Y + Goban(DG1 \ 2 + 1, 1).Y) / 2)
                P(2) = New PointF((Goban(DG1 \ 2, 1).X + Goban(DG1 \ 2 + 1, 1).X) / 2, (Goban(DG1 \ 2, 1).Y + Goban(DG1 \ 2 + 1, 1).Y) / 2)
                P(3) = New PointF(Goban(DG1 \ 2, DG1 \ 2).X, Goban(DG1 \ 2, DG1 \ 2).Y)
                P(4) = New PointF((Goban(DG1 \ 2, 1).X + Goban(DG1 \ 2 - 1, 1).X) / 2, (Goban(DG1 \ 2, 1).Y + Goban(DG1 \ 2 - 1, 1).Y) / 2)
                P(5) = New PointF((Goban(DG1 \ 2 - 2, 1).X + Goban(DG1 \ 2 - 1, 1).X) / 2, (Goban(DG1 \ 2 - 2, 1).Y + Goban(DG1 \ 2 - 1, 1).Y) / 2)
            Case "S"
                R = DimensionePietra(DG1 \ 2, DG1, D_LarghezzaEllittica)
                P(0) = New PointF(2 * Goban(DG1 \ 2, DG1).X - Goban(DG1 \ 2, DG1 - 1).X, 2 * Goban(DG1 \ 2, DG1).Y - Goban(DG1 \ 2, DG1 - 1).Y)
                P(1) = New PointF((Goban(DG1 \ 2 + 2, DG1 - 1).X + Goban(DG1 \ 2 + 1, DG1 - 1).X) / 2, (Goban(DG1 \ 2 + 2, DG1 - 1).Y + Goban(DG1 \ 2 + 1, DG1 - 1).Y) / 2)
                P(2) = New PointF((Goban(DG1 \ 2, DG1 - 1).X + Goban(DG1 \ 2 + 1, DG1 - 1).X) / 2, (Goban(DG1 \ 2, DG1 - 1).Y + Goban(DG1 \ 2 + 1, DG1 - 1).Y) / 2)
                P(3) = New PointF(Goban(DG1 \ 2, DG1 \ 2).X, Goban(DG1 \ 2, DG1 \ 2).Y)
                P(4) = New PointF((Goban(DG1 \ 2, DG1 - 1).X + Goban(DG1 \ 2 - 1, DG1 - 1).X) / 2, (Goban(DG1 \ 2, DG1 - 1).Y + Goban(DG1 \ 2 - 1, DG1 - 1).Y) / 2)
                P(5) = New PointF((Goban(DG1 \ 2 - 2, DG1 - 1).X + Goban(DG1 \ 2 - 1, DG1 - 1).X) / 2, (Goban(DG1 \ 2 - 2, DG1 - 1).Y + Goban(DG1 \ 2 - 1, DG1 - 1).Y) / 2)
            Case "E"
                R = DimensionePietra(DG1, DG1 \ 2, D_LarghezzaEllittica)
                P(0) = New PointF(2 * Goban(DG1, DG1 \ 2).X - Goban(DG1 - 1, DG1 \ 2).X, 2 * Goban(DG1, DG1 \ 2).Y - Goban(DG1 - 1, DG1 \ 2).Y)
                P(1) = New PointF((Goban(DG1 - 1, DG1 \ 2 + 2).X + Goban(DG1 - 1, DG1 \ 2 + 1).X) / 2, (Goban(DG1 - 1, DG1 \ 2 + 2).Y + Goban(DG1 - 1, DG1 \ 2 + 1).Y) / 2)
                P(2) = New PointF((Goban(DG1 - 1, DG1 \ 2).X + Goban(DG1 - 1, DG1 \ 2 + 1).X) / 2, (Goban(DG1 - 1, DG1 \ 2).Y + Goban(DG1 - 1, DG1 \ 2 + 1).Y) / 2)
                P(3) = New PointF(Goban(DG1 \ 2, DG1 \ 2).X, Goban(DG1 \ 2, DG1 \ 2).Y)
                P(4) = New PointF((Goban(DG1 - 1, DG1 \ 2).X + Goban(DG1 - 1, DG1 \ 2 - 1).X) / 2, (Goban(DG1 - 1, DG1 \ 2).Y + Goban(DG1 - 1, DG1 \ 2 - 1).Y) / 2)
                P(5) = New PointF((Goban(DG1 - 1, DG1 \ 2 - 2).X + Goban(DG1 - 1, DG1 \ 2 - 1).X) / 2, (Goban(DG1 - 1, DG1 \ 2 - 2).Y + Goban(DG1 - 1, DG1 \ 2 - 1).Y) / 2)
            Case "W"
                R = DimensionePietra(0, DG1 \ 2, D_LarghezzaEllittica)
                P(0) = New PointF(2 * Goban(0, DG1 \ 2).X - Goban(1, DG1 \ 2).X, 2 * Goban(0, DG1 \ 2).Y - Goban(1, DG1 \ 2).Y)
                P(1) = New PointF((Goban(1, DG1 \ 2 + 2).X + Goban(1, DG1 \ 2 + 1).X) / 2, (Goban(1, DG1 \ 2 + 2).Y + Goban(1, DG1 \ 2 + 1).Y) / 2)
                P(2) = New PointF((Goban(1, DG1 \ 2).X + Goban(1, DG1 \ 2 + 1).X) / 2, (Goban(1, DG1 \ 2).Y + Goban(1, DG1 \ 2 + 1).Y) / 2)
                P(3) = New PointF(Goban(DG1 \ 2, DG1 \ 2).X, Goban(DG1 \ 2, DG1 \ 2).Y)
                P(4) = New PointF((Goban(1, DG1 \ 2).X + Goban(1, DG1 \ 2 - 1).X) / 2, (Goban(1, DG1 \ 2).Y + Goban(1, DG1 \ 2 - 1).Y) / 2)
                P(5) = New PointF((Goban(1, DG1 \ 2 - 2).X + Goban(1, DG1 \ 2 - 1).X) / 2, (Goban(1, DG1 \ 2 - 2).Y + Goban(1, DG1 \ 2 - 1).Y) / 2)
        End Select
        ' Drawn before the curve on the same Graphics, so the curve lies over the bold
        ' coordinates.
        DisegnaCoordinate(PosN, FontStyle.Bold, Kifu)
        ' The pen width is a sixth of the measure and at least 2 px.
        R /= 6
        If R < 2 Then R = 2
        Dim myPen As New Pen(Color.FromArgb(128, 0, 0), R) With {
            .Alignment = Drawing2D.PenAlignment.Center
        }
        ' DrawClosedCurve fits a spline through all six points and joins P(5) back to P(0).
        Kifu.DrawClosedCurve(myPen, P)
        myPen.Dispose()
        picFrame.Refresh()
        Kifu.Dispose()
        ' DoEvents processes pending messages, so the refreshed frame is painted before the caller
        ' goes on.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Fills a red quadrilateral over each stone played in the same frame as row IndicePartita,
    ''' forward rows included. The fills build up on FrameRettRosso, which this method does not
    ''' clear, and the result replaces picFrame's image. A return of -1 from
    ''' ElencoPietreContemporanee makes the loop run zero times.
    ''' </summary>
    Private Sub DisegnaQuadrilateroRosso(ByVal IndicePartita As Integer)
        Dim A, T1, B, T2 As Double
        Dim N As Integer
        Dim PI(3), P1 As Point

        For N = 0 To ElencoPietreContemporanee(IndicePartita, True)
            ' The intersection's point is shifted by SG at the same indices.
            P1 = Goban(ELP(N).X, ELP(N).Y) + SG(ELP(N).X, ELP(N).Y)
            ' On the rectified view the half-sizes and angles are constants and the point is
            ' carried across by QDaFrame. Otherwise they come from the stone's own measures: a
            ' quarter of its width along the grid's X angle and a sixth of its height along the Y
            ' angle.
            If chkRettifica.Checked Then
                A = 6.25
                T1 = 0
                B = 4.166666666666667
                T2 = PiQuarti(2)
                P1 = QDaFrame(P1)
            Else
                A = DimensionePietra(ELP(N).X, ELP(N).Y, D_LarghezzaEllittica) / 4
                T1 = DimensionePietra(ELP(N).X, ELP(N).Y, D_AngoloAscissaGriglia)
                B = DimensionePietra(ELP(N).X, ELP(N).Y, D_AltezzaEllittica) / 6
                T2 = DimensionePietra(ELP(N).X, ELP(N).Y, D_AngoloOrdinataGriglia)
            End If
            ' Zero or opposite-signed half-sizes skip the stone.
            If A * B > 0 Then
                ' The corners are P1 ± A along T1 ± B along T2, with Y negated because image rows
                ' grow downward. They run round the parallelogram for FillConvexPoly. With T1 = 0,
                ' T2 = π/2, A = 6, B = 4 and P1 = (100,100), the corners are (106,96), (106,104),
                ' (94,104), (94,96). The Double values are rounded to Integer pixels.
                PI(0) = New Point(P1.X + A * Math.Cos(T1) + B * Math.Cos(T2), P1.Y - A * Math.Sin(T1) - B * Math.Sin(T2))
                PI(1) = New Point(P1.X + A * Math.Cos(T1) - B * Math.Cos(T2), P1.Y - A * Math.Sin(T1) + B * Math.Sin(T2))
                PI(2) = New Point(P1.X - A * Math.Cos(T1) - B * Math.Cos(T2), P1.Y + A * Math.Sin(T1) + B * Math.Sin(T2))
                PI(3) = New Point(P1.X - A * Math.Cos(T1) + B * Math.Cos(T2), P1.Y + A * Math.Sin(T1) - B * Math.Sin(T2))
                FrameRettRosso.FillConvexPoly(PI, New Bgr(Color.Red), LineType.EightConnected)
            End If
        Next
        picFrame.Image = FrameRettRosso.ToBitmap
        If picEquazione.Visible Then picEquazione.Visible = False
        picFrame.Refresh()
    End Sub

    ''' <summary>
    ''' Draws one entry as "n1 → n2" plus PV. Each number is right-aligned in a field as wide as
    ''' "000" and outlined. First its halo colour is drawn at every offset in a square of side 2R+1,
    ''' then its own colour on top. Colour 0 gives black text with a white halo; any other value
    ''' gives the reverse. Spessore 4 gives R = 2, so each halo is 25 draws.
    ''' </summary>
    Private Sub DisegnaRipetizioneText(ByRef Kifu As Graphics, ByRef f As Font, ByVal X As Single, ByVal Y As Single, ByVal col1 As Integer, ByVal n1 As Integer, ByVal col2 As Integer, ByVal n2 As Integer, ByVal Spessore As Single, ByVal PV As String)
        Dim s As String
        Dim k, j As Integer
        Dim c As Brush
        Dim R As Integer = Spessore / 2

        If R < 1 Then R = 1
        If n1 > 0 Then
            s = Format(n1, "")
        Else
            ' A number of 0 or less encodes a point: column (-n Mod DG), row 1 + (-n \ DG). If DG
            ' were 19, n = -40 would give column 2 "C" and row 3, so "C3". The case n = 0 gives
            ' "A1".
            s = Mid(Coordinate, 1 + (-n1 Mod DG), 1) & Format(1 + -n1 \ DG, "")
        End If
        If col1 = 0 Then
            c = Brushes.White
        Else
            c = Brushes.Black
        End If
        For k = -R To R
            For j = -R To R
                ' Adding the width of "000" and subtracting the label's width puts the label's
                ' right edge where "000" would end, whatever its length.
                Kifu.DrawString(s, f, c, X + k + TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(s, f).Width, Y + j)
            Next
        Next
        If col1 = 0 Then
            c = Brushes.Black
        Else
            c = Brushes.White
        End If
        Kifu.DrawString(s, f, c, X + TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(s, f).Width, Y)
        If n2 > 0 Then
            s = Format(n2, "")
        Else
            s = Mid(Coordinate, 1 + (-n2 Mod DG), 1) & Format(1 + -n2 \ DG, "")
        End If
        If col2 = 0 Then
            c = Brushes.White
        Else
            c = Brushes.Black
        End If
        For k = -R To R
            For j = -R To R
                ' The second label's right edge is aligned with the end of "000 → 000".
                Kifu.DrawString(s, f, c, X + k + TextRenderer.MeasureText("000 → 000", f).Width - TextRenderer.MeasureText(s, f).Width, Y + j)
            Next
        Next
        If col2 = 0 Then
            c = Brushes.Black
        Else
            c = Brushes.White
        End If
        Kifu.DrawString(s, f, c, X + TextRenderer.MeasureText("000 → 000", f).Width - TextRenderer.MeasureText(s, f).Width, Y)
        ' PV starts about where "000 → 000" ends, plus a gap of Spessore.
        Kifu.DrawString(PV, f, Brushes.Black, X + TextRenderer.MeasureText("000 → 000" & PV, f).Width - TextRenderer.MeasureText(PV, f).Width + Spessore, Y)
        ' The arrow's X combines half of the second label's padding with the start of "→" inside
        ' "000 →".
        DisegnaFrecciaKifu(Kifu, f, X + (TextRenderer.MeasureText("000", f).Width - TextRenderer.MeasureText(s, f).Width) / 2 + TextRenderer.MeasureText("000 →", f).Width - TextRenderer.MeasureText("→", f).Width + Spessore / 12, Y, Spessore, True)
    End Sub

    ''' <summary>
    ''' The magnifier. E is in picFrame's control coordinates. A click darkens a square round the
    ''' nearest vertex on the frame, while hovering only removes a square left by an earlier click.
    ''' The magnified crop goes to picStones with a centre cross and a red mark on the vertex. A
    ''' tooltip shows when the pointer is near a vertex.
    ''' </summary>
    Private Sub DisegnaZoom(ByVal E As PointF, ByVal ClickSuFoto As Boolean, ByVal MostraToolTipAlternativo As Boolean)
        Dim C, Angolo As Double
        Dim K, J As Integer
        Dim F As MCvScalar
        Dim DelX As Integer = 2
        Dim SpanDimensionePietra As Integer = 16
        Dim VerticeDistanza As Integer
        Dim IntensitàProblematica As Integer
        Dim SpostamentoRosso As Point
        Dim ToolTip As String
        Dim P, PV As Point
        ' The crop side 2R+1 times Zoom fits picStones: width 330 and Zoom 10 give (33 - 1) \ 2 =
        ' 16, a 33 px crop and a 330 px image.
        Dim RaggioR As Integer = (picStones.Width \ Zoom - 1) \ 2
        Dim DimensioneRiquadroNero As Integer = Math.Min(8, RaggioR \ 2)

        picFrame.Cursor = Cursors.UpArrow
        ' Scales from control to image pixels: image width 1920 shown in 960 px turns E.X = 100
        ' into P.X = 200.
        P.X = E.X * picFrame.Image.Width / picFrame.Width
        P.Y = E.Y * picFrame.Image.Height / picFrame.Height
        VerticeDistanza = VerticeVicino(P)
        PV = VerticePointDaInteger(VerticeDistanza)
        ' PV holds the nearest vertex's grid indices, and Pi holds its pixel point.
        Dim Pi As Point = Goban(PV.X, PV.Y)
        If ClickSuFoto Then
            GrigliaNera = True
            FrameTemporaneo.Bitmap = picFrame.Image
            CvInvoke.Rectangle(FrameTemporaneo, New Rectangle(Pi.X - RaggioR - 1, Pi.Y - RaggioR - 1, 2 * RaggioR + 2, 2 * RaggioR + 2), New Bgr(Color.Black).MCvScalar, 1, LineType.EightConnected)
            ' Step 2 in both directions blacks out one pixel in four, so the picture still shows
            ' through the square. The bounds are clamped to the image.
            For K = Math.Max(0, Pi.X - RaggioR + 1) To Math.Min(FrameTemporaneo.Width - 1, Pi.X + RaggioR - 1) Step 2
                For J = Math.Max(0, Pi.Y - RaggioR + 1) To Math.Min(FrameTemporaneo.Height - 1, Pi.Y + RaggioR - 1) Step 2
                    FrameTemporaneo.Data(J, K, 0) = 0
                    FrameTemporaneo.Data(J, K, 1) = 0
                    FrameTemporaneo.Data(J, K, 2) = 0
                Next
            Next
            picFrame.Image = FrameTemporaneo.ToBitmap
            If picEquazione.Visible Then picEquazione.Visible = False
            picFrame.Refresh()
        Else
            ' Redrawing the calibration grid is what removes the square an earlier click drew.
            If GrigliaNera Then DisegnaGrigliaCalibrazione(True, False)
            GrigliaNera = False
        End If

        ' This exit comes after the square handling, so GrigliaNera is still cleared when the
        ' pointer has not moved.
        If P = UltimoZoom And Not ClickSuFoto Then Exit Sub

        UltimoZoom = P
        'Disegna prima la pietra ingrandita
        FileAttuale.ROI = New Rectangle(P.X - RaggioR, P.Y - RaggioR, 2 * RaggioR + 1, 2 * RaggioR + 1)
        MG(0) = FileAttuale.Copy.Resize(Zoom, Inter.Area)
        FileAttuale.ROI = Rectangle.Empty

        CompletaRitaglio(MG(0), Zoom * (2 * RaggioR + 1), E)
        'Disegna una piccola croce al centro della pietra, come traccia
        If ClickSuFoto = False And P.X >= 0 And P.Y >= 0 And P.X < FileAttuale.Width And P.Y < FileAttuale.Height Then
            ' A luma from the R, G and B channels picks a cross colour that contrasts with the
            ' pixel under it.
            IntensitàProblematica = 0.299 * FileAttuale.Data(P.Y, P.X, 2) + 0.587 * FileAttuale.Data(P.Y, P.X, 1) + 0.114 * FileAttuale.Data(P.Y, P.X, 0)
            If IntensitàProblematica < 128 Then
                F = New Bgr(Color.White).MCvScalar
            Else
                F = New Bgr(Color.Black).MCvScalar
            End If
            ' Each arm starts one zoomed pixel from the centre, so the centre pixel stays visible,
            ' and runs out to DimensioneRiquadroNero zoomed pixels.
            CvInvoke.Line(MG(0), New Point(MG(0).Width \ 2, MG(0).Height \ 2 - Zoom), New Point(MG(0).Width \ 2, MG(0).Height \ 2 - Zoom * DimensioneRiquadroNero), F, 1, LineType.EightConnected)
            CvInvoke.Line(MG(0), New Point(MG(0).Width \ 2 + Zoom, MG(0).Height \ 2), New Point(MG(0).Width \ 2 + Zoom * DimensioneRiquadroNero, MG(0).Height \ 2), F, 1, LineType.EightConnected)
            CvInvoke.Line(MG(0), New Point(MG(0).Width \ 2, MG(0).Height \ 2 + Zoom), New Point(MG(0).Width \ 2, MG(0).Height \ 2 + Zoom * DimensioneRiquadroNero), F, 1, LineType.EightConnected)
            CvInvoke.Line(MG(0), New Point(MG(0).Width \ 2 - Zoom, MG(0).Height \ 2), New Point(MG(0).Width \ 2 - Zoom * DimensioneRiquadroNero, MG(0).Height \ 2), F, 1, LineType.EightConnected)
        End If

        'Disegna il quadratino rosso al centro del vertice
        If Math.Abs(Pi.X - P.X) <= RaggioR + SpanDimensionePietra And Math.Abs(Pi.Y - P.Y) <= RaggioR + SpanDimensionePietra Then
            ' The vertex's zoomed position: with Zoom 10 and a 330 px image, a vertex 3 px right
            ' of P lands at X = 165 + 30 = 195.
            SpostamentoRosso = New Point(MG(0).Width \ 2 + Zoom * (Pi.X - P.X), MG(0).Height \ 2 + Zoom * (Pi.Y - P.Y))
            CvInvoke.Line(MG(0), New Point(SpostamentoRosso.X - DelX, SpostamentoRosso.Y), New Point(SpostamentoRosso.X + DelX, SpostamentoRosso.Y), New Bgr(Color.Red).MCvScalar, 3, LineType.EightConnected)
            CvInvoke.Line(MG(0), New Point(SpostamentoRosso.X, SpostamentoRosso.Y - DelX), New Point(SpostamentoRosso.X, SpostamentoRosso.Y + DelX), New Bgr(Color.Red).MCvScalar, 3, LineType.EightConnected)
            Angolo = DimensionePietra(PV.X, PV.Y, D_AngoloAscissaGriglia)
            ' The sign depends on which half of the board the vertex is in. On the middle column
            ' it is 0, and the axis line has no length.
            SpanDimensionePietra *= Math.Sign(DG1 \ 2 - PV.X)
            CvInvoke.Line(MG(0), SpostamentoRosso, New Point(SpostamentoRosso.X + SpanDimensionePietra * Math.Cos(Angolo), SpostamentoRosso.Y - SpanDimensionePietra * Math.Sin(Angolo)), New Bgr(Color.Red).MCvScalar, 1, LineType.EightConnected)
            Angolo = DimensionePietra(PV.X, PV.Y, D_AngoloOrdinataGriglia)
            SpanDimensionePietra = 16 * Math.Sign(PV.Y - DG1 \ 2)
            CvInvoke.Line(MG(0), SpostamentoRosso, New Point(SpostamentoRosso.X + SpanDimensionePietra * Math.Cos(Angolo), SpostamentoRosso.Y - SpanDimensionePietra * Math.Sin(Angolo)), New Bgr(Color.Red).MCvScalar, 1, LineType.EightConnected)
            ' fraPartita.Tag gets the vertex only when it lies inside the crop itself. Outside the
            ' wider margin test, Tag is left as it was.
            If Math.Abs(Pi.X - P.X) <= RaggioR And Math.Abs(Pi.Y - P.Y) <= RaggioR Then
                fraPartita.Tag = PV
            Else
                fraPartita.Tag = Nothing
            End If
        End If
        picStones.Image = MG(0).ToBitmap

        ' C is the shortest of the six distances between the four corners. The tooltip shows only
        ' within C/3 of the vertex: 600 px gives 200 px.
        C = Modulo(Goban(0, 0), Goban(DG1, 0))
        C = Math.Min(C, Modulo(Goban(0, 0), Goban(DG1, DG1)))
        C = Math.Min(C, Modulo(Goban(0, 0), Goban(0, DG1)))
        C = Math.Min(C, Modulo(Goban(DG1, 0), Goban(DG1, DG1)))
        C = Math.Min(C, Modulo(Goban(DG1, 0), Goban(0, DG1)))
        C = Math.Min(C, Modulo(Goban(DG1, DG1), Goban(0, DG1)))
        If Modulo(P, Pi) > C / 3 Then
            EliminaToolTip()
        Else
            If MostraToolTipAlternativo Then
                ToolTip = D("Click or use the arrow keys" & vbNewLine & "for precisely pinpointing the" & vbNewLine & "corner of the grid (the red dot).", -1)
            Else
                ToolTip = D("Click to use the magnified area" & vbNewLine & "on the right or use the arrow keys" & vbNewLine & "for precisely pinpointing the" & vbNewLine & "corner of the grid (the red dot).", -1)
            End If
            If lblToolTip.Text <> ToolTip Then lblToolTip.Text = ToolTip
            lblToolTip.Tag = "Show"
        End If
    End Sub

    ''' <summary>
    ''' Step DG1 visits only 0 and DG1, so only the four corners are checked. The result is the
    ''' least pixel distance from any corner to any image edge: a corner at (5,300) makes it at most
    ''' 5. The early -1 also keeps Step from being 0. Any corner outside the image gives -1.
    ''' </summary>
    Private Function DistanzaGrigliaDaBordo() As Integer
        Dim Dmin As Integer = Integer.MaxValue
        Dim Pi, Pj As Integer

        If DG1 <= 0 Then Return -1
        For Pi = 0 To DG1 Step DG1
            For Pj = 0 To DG1 Step DG1
                If PuntoInterno(Goban(Pi, Pj)) Then
                    Dmin = Math.Min(Dmin, Goban(Pi, Pj).X)
                    Dmin = Math.Min(Dmin, Goban(Pi, Pj).Y)
                    Dmin = Math.Min(Dmin, FileAttuale.Width - 1 - Goban(Pi, Pj).X)
                    Dmin = Math.Min(Dmin, FileAttuale.Height - 1 - Goban(Pi, Pj).Y)
                Else
                    Return -1
                End If
            Next
        Next
        Return Dmin
    End Function

    ''' <summary>
    ''' Repaints a GroupBox with a border of the given colour and width, leaving a gap round the
    ''' caption. g is disposed at the end, so the caller must not use it afterwards.
    ''' </summary>
    Private Sub DrawFlattedGroupBox(ByVal g As Graphics, ByVal sender As GroupBox, ByVal borderColor As Color, ByVal borderSize As Integer)
        g.Clear(sender.BackColor)

        Dim proposedRectangle As Rectangle = sender.ClientRectangle
        ' Converte l'ClientRectangle in un Rectangle su cui è possibile manipolare il
        ' bordo sinistro, il bordo destro e l'altezza senza la necessità di conoscere 
        ' l'offset del rettangolo.
        Dim textRect As Rectangle = proposedRectangle

        Dim flags As TextFormatFlags = TextFormatFlags.Default

        ' Leaves room for the 8 px indent added to the caption's X below.
        textRect.Width -= 8
        ' Misura il testo in modo da poter ottenere l'altezza del testo per ridisegnare il rettangolo superiore e 
        ' centrarlo con il testo.
        Dim textSize As Size = TextRenderer.MeasureText(g, sender.Text, sender.Font, New Size(textRect.Width, textRect.Height), flags)
        textRect.Width = textSize.Width
        textRect.Height = textSize.Height
        If (flags And TextFormatFlags.Right) = TextFormatFlags.Right Then
            textRect.X = proposedRectangle.Right - textRect.Width - 8
        Else
            textRect.X += 8
        End If

        Dim foreColor As Color
        If sender.Enabled Then
            foreColor = sender.ForeColor
        Else
            foreColor = SystemColors.GrayText
        End If
        TextRenderer.DrawText(g, sender.Text, sender.Font, textRect, foreColor, flags)

        ' Imposta il rettangolo sopra il testo in modo da non essere mascherato dalla
        ' TextRenderer.DrawText
        If textRect.Width > 0 Then
            textRect.Inflate(2, 0)
        End If

        ' Imposta la penna che disegna il bordo del GroupBox. Viene creato un buco 
        ' nel bordo superiore in corrispondenza del testo, in modo da non
        ' sovrascriverlo.
        Dim p As New Pen(borderColor, borderSize)
        ' Half the font height puts the top border through the middle of the caption.
        Dim vertPosY As Integer = CInt(proposedRectangle.Top + (sender.Font.Height / 2))
        g.DrawLine(p, proposedRectangle.Left + (borderSize - 1), vertPosY, proposedRectangle.Left + (borderSize - 1), proposedRectangle.Height - 1)   '|
        g.DrawLine(p, proposedRectangle.Left + (borderSize - 1), proposedRectangle.Height - borderSize, proposedRectangle.Width - borderSize, proposedRectangle.Height - borderSize) '_
        g.DrawLine(p, proposedRectangle.Left + 1, vertPosY, textRect.X, vertPosY)                     ' _ al centro sinistra del bordo della casella
        g.DrawLine(p, textRect.X + textRect.Width, vertPosY, proposedRectangle.Width - borderSize + 1, vertPosY)    ' caselle centro destra del bordo della casella
        g.DrawLine(p, proposedRectangle.Width - borderSize, vertPosY, proposedRectangle.Width - borderSize, proposedRectangle.Height - 1)

        p.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Intersection of line P1P2 with line P3P4 by the determinant formula. For (0,0)-(2,2) and
    ''' (0,2)-(2,0), the denominator is -8 and both numerators are -8, giving (1,1). A denominator
    ''' below 1e-12 in size becomes +1e-12, so nearly parallel lines give very far points.
    ''' </summary>
    Private Function DuRette(ByVal P1 As PointF, ByVal P2 As PointF, ByVal P3 As PointF, ByVal P4 As PointF) As PointF
        Dim Denominatore As Single
        DuRette = New PointF(0, 0)
        Denominatore = (P1.X - P2.X) * (P3.Y - P4.Y) - (P1.Y - P2.Y) * (P3.X - P4.X)
        If Math.Abs(Denominatore) < 0.000000000001 Then Denominatore = 0.000000000001
        DuRette.X = (-P2.X * P3.Y * P4.X + P1.Y * P2.X * (-P3.X + P4.X) + P2.X * P3.X * P4.Y + P1.X * (P2.Y * (P3.X - P4.X) + P3.Y * P4.X - P3.X * P4.Y)) / Denominatore
        DuRette.Y = (P2.Y * (-P3.Y * P4.X + P1.X * (P3.Y - P4.Y) + P3.X * P4.Y) + P1.Y * (P3.Y * P4.X - P3.X * P4.Y + P2.X * (-P3.Y + P4.Y))) / Denominatore
    End Function

    ''' <summary>
    ''' Each line is a distance-angle pair, X the distance ρ and Y the angle θ in radians, meaning
    ''' x·cosθ + y·sinθ = ρ. For θ1 = 0, ρ1 = 10 and θ2 = π/2, ρ2 = 20, the denominator is -1 and
    ''' the result is (10,20).
    ''' </summary>
    Private Function DuRetteCV(ByVal Retta1 As PointF, ByVal Retta2 As PointF) As PointF
        Dim Denominatore As Double
        Denominatore = Math.Sin(Retta1.Y - Retta2.Y)
        If Math.Abs(Denominatore) < 0.000000000001 Then
            ' For parallel lines the point is put 1e24 away along their mean direction. An exactly
            ' zero denominator takes the -1 side.
            If Denominatore > 0 Then
                Denominatore = 1
            Else
                Denominatore = -1
            End If
            DuRetteCV.X = Denominatore * Math.Sin((Retta1.Y + Retta2.Y) / 2) * 1.0E+24
            DuRetteCV.Y = -Denominatore * Math.Cos((Retta1.Y + Retta2.Y) / 2) * 1.0E+24
        Else
            DuRetteCV.X = (Retta2.X * Math.Sin(Retta1.Y) - Retta1.X * Math.Sin(Retta2.Y)) / Denominatore
            DuRetteCV.Y = (Retta1.X * Math.Cos(Retta2.Y) - Retta2.X * Math.Cos(Retta1.Y)) / Denominatore
        End If
    End Function

    ''' <summary>
    ''' Gathers the non-pass moves of the run of consecutive rows sharing row Indice's frame into
    ''' ELP from index 0. Forward rows come first when asked, then Indice and the rows before it.
    ''' The return is the last index filled, -1 when none is or when Indice is not a move row. If
    ''' rows 4 to 6 share a frame and Indice is 5, ELP gets moves 6, 5 and 4 and the return is 2;
    ''' without AncheInAvanti it gets 5 and 4 and returns 1.
    ''' </summary>
    Private Function ElencoPietreContemporanee(ByVal Indice As Integer, Optional ByVal AncheInAvanti As Boolean = True) As Integer
        Dim j As Integer
        Dim k As Integer = 0
        If Indice < 0 Or Indice > lstMosse.Rows.Count - 2 Then Return -1
        If AncheInAvanti Then
            For j = Indice + 1 To lstMosse.Rows.Count - 2
                If Partita.Fotogramma(j) <> Partita.Fotogramma(Indice) Then Exit For
                If Partita.Mossa(j) = Passo Then Continue For
                ELP(k) = Partita.Mossa(j)
                k += 1
            Next
        End If

        For j = Indice To 0 Step -1
            If Partita.Fotogramma(j) <> Partita.Fotogramma(Indice) Then Exit For
            If Partita.Mossa(j) = Passo Then Continue For
            ELP(k) = Partita.Mossa(j)
            k += 1
        Next

        Return k - 1
    End Function

    Private Sub EliminaAvvisi(ByVal sender As Object, ByVal e As EventArgs)
        ' The row's menu: Tag is the row, and the text names the warning as AvvisiTestuali wrote
        ' it, so the bit whose text matches goes. "Remove all warnings" clears the certain mark
        ' too, as it is listed among them.
        Dim Voce As ToolStripItem = CType(sender, ToolStripItem)
        Dim Riga As Integer = CInt(Voce.Tag)
        For b As Integer = 0 To 30
            If Voce.Text = D("Remove all warnings", -1) OrElse AvvisiTestuali(Partita.Avvisi(Riga) And (1 << b), D("Remove warning: ", -1), "") = Voce.Text Then
                ' And Not clears just that bit. "Remove all warnings" clears every bit from 0 to
                ' 30.
                Partita.Avvisi(Riga) = Partita.Avvisi(Riga) And Not (1 << b)
            End If
        Next
        RicoloraLista(False)
    End Sub

    Private Sub EliminaToolTip()
        ' As the list's mouse leave does: hidden, emptied and centred again.
        If lblToolTip.Visible Then lblToolTip.Visible = False
        If Not String.IsNullOrEmpty(lblToolTip.Text) Then lblToolTip.Text = ""
        If lblToolTip.TextAlign <> ContentAlignment.MiddleCenter Then lblToolTip.TextAlign = ContentAlignment.MiddleCenter
    End Sub

    Private Sub Enabler(ByVal A As Boolean, ByVal B As Boolean, ByVal C As Boolean)
        ' A: the frame slider of a video file, with the move steps. B: the return to the latest
        ' analysed frame, which the slider turns on once it leaves that frame. C: the move steps
        ' alone, for a live source that cannot be rewound.
        trbMosse.Enabled = A
        cmd0.Enabled = B
        cmdSX.Enabled = A Or C
        cmdDX.Enabled = A Or C
    End Sub

    Private Sub EnablerAddDel()
        ' Rows are inserted and removed while the analysis is paused or over. The last row is the
        ' new-row line, which can take an insertion but not a removal.
        Dim Riga As Integer = If(lstMosse.CurrentCell Is Nothing, -1, lstMosse.CurrentCell.RowIndex)
        ' With no current cell, Riga is -1 and both buttons are off.
        Dim Modifica As Boolean = (Status = S_Pause Or Status = S_End) And Riga >= 0
        cmdAggiungi.Enabled = Modifica
        cmdTogli.Enabled = Modifica And Riga <= lstMosse.Rows.Count - 2
    End Sub

    Private Sub EnablerPostBianca()
        ' The score and the saved analysis need a game, so they wait for White's first move.
        Dim Bianca As Boolean = IndicePrimaBianca() >= 0
        cmdPunteggio.Enabled = Bianca
        cmdSaveVK.Enabled = Bianca
    End Sub

    Public Function Encrypt(ByVal inputInString As String, Optional ByVal Password As String = "") As String
        ' The counterpart of Decrypt: the same key and IV, UTF-8 text in, Base64 out.
        Dim key() As Byte = New Byte(23) {}
        Dim iv() As Byte = New Byte(7) {}
        InizializzaTDES(Password, key, iv)
        Dim transform As ICryptoTransform = New TripleDESCryptoServiceProvider().CreateEncryptor(key, iv)
        Dim bytes As Byte() = New UTF8Encoding().GetBytes(inputInString)
        ' The whole text is encrypted in one final block call, so the output is padded to whole
        ' 8-byte blocks.
        Return Convert.ToBase64String(transform.TransformFinalBlock(bytes, 0, bytes.Length))
    End Function

    Private Sub EvidenziaCella(ByVal Riga As Integer, ByVal Attiva As Boolean)
        ' The row's move is ringed on the frame and on the mini-board, over the position shown.
        ' A pass, the new-row line or Attiva False leave Passo, which matches no point.
        Dim P As Point = Passo
        ' The move is read from the text in column 1 of the row.
        If Attiva And Riga >= 0 And Riga < lstMosse.Rows.Count - 1 Then P = Go2XY(lstMosse.Item(1, Riga).Value)
        ' The point is passed as the index X + Y·DG: if DG were 19, (3,2) would give 41. -1 means
        ' no point.
        DisegnaDecorazioniGoban(True, True, FontStyle.Bold, If(P = Passo, -1, P.X + P.Y * DG), False)
        DisegnaMiniGoban(CInt(Val(picStones.Tag)), P.X, P.Y, False)
    End Sub

    Private Function FillActiveWindowsList(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
        ' EnumWindows callback: lists the title of each window that ProcessIsActiveWindow accepts.
        If ProcessIsActiveWindow(hWnd) Then
            Dim sb As New StringBuilder(255)
            GetWindowText(hWnd, sb, 255)
            cboFinestre.Items.Add(sb.ToString)
        End If
        ' Returning True lets EnumWindows go on to the next window.
        Return True
    End Function

    Private Sub FineElaborazione()
        ' The end of an analysis. Before any start only the preview stops, at the end of the file.
        tmrVideo.Enabled = False
        tmrArresta.Enabled = False
        If Status = S_Start Then Exit Sub
        TerminaSalvataggioVideo(False)
        ' CancelAsync only requests a stop; the worker has to notice it.
        bgwSuperFunzione.CancelAsync()
        Semaforo = 1
        ' frmEndgame keeps the candidate ending the user picks and gives back its move count; the
        ' moves found after it go.
        If VKTerminali.Count > 0 Then
            frmEndgame.Tag = True
            frmEndgame.ShowDialog(Me)
            Dim Mosse As Integer = CInt(Val(CStr(frmEndgame.Tag)))
            ' Rows are removed from index Count - 2 so the new-row line stays last. With 120 rows
            ' and Mosse 80, removal stops at 81 rows, which leaves 80 moves.
            If Mosse > 0 AndAlso Mosse < lstMosse.Rows.Count - 1 Then
                While lstMosse.Rows.Count - 1 > Mosse
                    lstMosse.Rows.RemoveAt(lstMosse.Rows.Count - 2)
                End While
                RicostruzionePosizioneELista(False)
            End If
            VKTerminali.Clear()
        End If
        ' With no game found (White never played) the analysis stays paused and can be resumed.
        Status = If(Fase > F_AttesaPrimaBianca, S_End, S_Pause)
        cmdElabora.ImageKey = "cmdPlay.png"
        cmdElabora.Enabled = (Status = S_Pause)
        cmdArresta.Enabled = False
        cmdCreate.Enabled = (Fase > F_AttesaPrimaBianca)
        If Not IsNothing(FileAttuale) Then DisegnaGrigliaCalibrazione(False, False)
        picEquazione.Visible = False
        DisegnaDecorazioniGoban(True, True, FontStyle.Bold, -1, False)
        DeMassimizzaForm()
        Enabler(True, False, False)
        If lstMosse.Rows.Count > 1 Then cmdMiniGoban_Click(cmd0, EventArgs.Empty)
        ' Last, as the sign that the end is done: the steps above pump messages.
        BarraDiStato(D("Processing completed.", -1), False, False)
    End Sub

    Private Function FormattaPunti(ByVal Punti As Double) As String
        ' A dot whatever the locale, as in cboKomi and the SGF result: 6.5, 0.5, 7.
        Return Format(Punti, "0.#").Replace(",", ".")
    End Function

    Private Function FormattaTempo(ByVal Secondi As Double, ByVal Lungo As Boolean, ByVal ISO As Boolean) As String
        ' Whole seconds. ISO gives the part after "PT" of a duration, as "1H2M3S". On screen the
        ' hours show when there are some or Lungo asks for them ("1:02:03"), else "2:03".
        Dim T As Integer = CInt(Math.Floor(Math.Max(Secondi, 0)))
        ' \ binds tighter than Mod, so T \ 60 Mod 60 is the minutes within the hour: 3723 gives 1,
        ' 2 and 3.
        If ISO Then Return Format(T \ 3600) & "H" & Format(T \ 60 Mod 60) & "M" & Format(T Mod 60) & "S"
        If Lungo Or T >= 3600 Then Return Format(T \ 3600) & ":" & Format(T \ 60 Mod 60, "00") & ":" & Format(T Mod 60, "00")
        Return Format(T \ 60) & ":" & Format(T Mod 60, "00")
    End Function

    Private Function FormCapture(ByVal hWnd As IntPtr) As Bitmap
        ' The window as shown on screen, so only its visible part holds its contents; Nothing when
        ' it is gone or has no size. The bounds come as a RECT in a Rectangle (see the Declare).
        Dim R As Rectangle
        ' 16 is the byte size of a RECT. Any non-zero result is a failure, and the method returns
        ' Nothing.
        If DwmGetWindowAttribute(hWnd, DWMWINDOWATTRIBUTE.DWMWA_EXTENDED_FRAME_BOUNDS, R, 16) <> 0 Then Return Nothing
        WinRect = New Rect With {.Left = R.X, .Top = R.Y, .Right = R.Width, .Bottom = R.Height}
        Dim Visibile As Rectangle = Rectangle.Intersect(Rectangle.FromLTRB(R.X, R.Y, R.Width, R.Height), SystemInformation.VirtualScreen)
        If Visibile.Width <= 0 Or Visibile.Height <= 0 Then Return Nothing
        ' The bitmap covers the whole window. Parts off every screen keep the new bitmap's blank
        ' pixels.
        Dim Cattura As New Bitmap(R.Width - R.X, R.Height - R.Y)
        Using g As Graphics = Graphics.FromImage(Cattura)
            ' The visible part is copied to its own place in the window: a window starting at X =
            ' -100 gets screen column 0 at bitmap column 100.
            g.CopyFromScreen(Visibile.Location, New Point(Visibile.X - R.X, Visibile.Y - R.Y), Visibile.Size)
        End Using
        Return Cattura
    End Function

    Private Function FrameDaQ(ByVal p As Point) As PointF
        ' The inverse of QDaFrame: a point of the rectified image back into the frame.
        If IsNothing(MatriceInversa) Then Return p
        Return CvInvoke.PerspectiveTransform({CType(p, PointF)}, MatriceInversa)(0)
    End Function

    Private Function FrazioneGobanCoperto(ByVal n As Integer) As Double
        ' The share of the intersections that hold a stone in position n; none while no grid is known.
        If DG <= 0 Then Return 0
        Dim Pietre As Integer = 0
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                If Partita.Posizione(x, y, n) <> 0 Then Pietre += 1
            Next
        Next
        ' If DG were 19, 90 stones would give 90 / 361, about 0.249.
        Return Pietre / (DG * DG)
    End Function

    Public Function Go2XY(ByVal s As String) As Point
        ' The inverse of XY2Go. A colour prefix ends at the colon; the letters skip I and row DG
        ' is the top line, Y = 0. The localised "Pass", or any text that names no point of the
        ' board, gives Passo.
        s = UCase(Trim(Mid(s & "", InStr(s & "", ":") + 1)))
        ' A letter that is not in Coordinate gives X = -1. Val reads the leading digits, so "D4"
        ' gives X = 3 and Y = DG - 4.
        Dim P As New Point(InStr(Coordinate, Strings.Left(s, 1)) - 1, DG - CInt(Val(Mid(s, 2))))
        If s = "" Or s = UCase(D("Pass", -1)) Or P.X < 0 Or P.X > DG1 Or P.Y < 0 Or P.Y > DG1 Then Return Passo
        Return P
    End Function

End Class
