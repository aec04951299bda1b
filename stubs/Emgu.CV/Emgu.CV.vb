' Emgu.CV.vb: a stand-in for the Emgu.CV library (namespaces Emgu.CV, .Structure, .CvEnum,
' .Util), written from the calls VideoKifu makes; OpenCvSharp4 does the work. An Image keeps
' its pixels in a managed TDepth(row, col, channel) array (Data) and each OpenCV call sees it
' through a Mat over that array (ROI applied).
Option Strict Off
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports OC = OpenCvSharp

Namespace Emgu.CV
    ''' <summary>What CvInvoke accepts: Image, Matrix or Mat.</summary>
    Public Interface IInputArray
    End Interface

    Public Interface IColor
        Property MCvScalar As MCvScalar
    End Interface

    Friend Interface IPin
        Function Pin() As Pin
        ''' <summary>Stores an operation's result (taking ownership of r).</summary>
        Sub Assign(r As OC.Mat)
    End Interface

    ''' <summary>M: a Mat over a pinned array (its ROI part) or over a Mat; Dispose unpins.</summary>
    Friend NotInheritable Class Pin
        Implements IDisposable
        Public M As OC.Mat
        Private H As GCHandle
        Sub New(m As OC.Mat)
            Me.M = m
        End Sub
        Sub New(a As Array, t As OC.MatType, roi As Rectangle)
            H = GCHandle.Alloc(a, GCHandleType.Pinned)
            M = OC.Mat.FromPixelData(a.GetLength(0), a.GetLength(1), t, H.AddrOfPinnedObject())
            If roi.IsEmpty Then Return
            Dim f = M
            M = f(New OC.Rect(roi.X, roi.Y, roi.Width, roi.Height))
            f.Dispose()
        End Sub
        Sub Dispose() Implements IDisposable.Dispose
            If Not H.IsAllocated Then Return
            M.Dispose()
            H.Free()
        End Sub
    End Class

    Friend Module Cvt
        Function P(a As IInputArray) As Pin
            Return DirectCast(a, IPin).Pin()
        End Function
        Function Sc(c As MCvScalar) As OC.Scalar
            Return New OC.Scalar(c.V0, c.V1, c.V2, c.V3)
        End Function
        Function CP(p As Point) As OC.Point
            Return New OC.Point(p.X, p.Y)
        End Function
        Function F2(a As PointF()) As OC.Point2f()
            Return a.Select(Function(q) New OC.Point2f(q.X, q.Y)).ToArray()
        End Function
        Function PF(a As OC.Point2f()) As PointF()
            Return a.Select(Function(q) New PointF(q.X, q.Y)).ToArray()
        End Function
        ''' <summary>Runs f(src, result) and stores the result into dst.</summary>
        Sub Run(src As IInputArray, dst As IInputArray, f As Action(Of OC.Mat, OC.Mat))
            Dim r As New OC.Mat
            Using s = P(src)
                f(s.M, r)
            End Using
            DirectCast(dst, IPin).Assign(r)
        End Sub
        Function Gray8(m As OC.Mat) As OC.Mat
            Gray8 = New OC.Mat
            If m.Channels() = 3 Then OC.Cv2.CvtColor(m, Gray8, OC.ColorConversionCodes.BGR2GRAY) Else m.CopyTo(Gray8)
        End Function
    End Module

    ''' <summary>Pixels in Arr(row, col, channel); Width/Height/Size follow the ROI.</summary>
    Public MustInherit Class CvArray(Of TDepth As Structure)
        Implements IInputArray, IPin
        Friend Arr As TDepth(,,)
        Friend Area As Rectangle

        Public ReadOnly Property Size As Size
            Get
                Return If(Area.IsEmpty, New Size(Arr.GetLength(1), Arr.GetLength(0)), Area.Size)
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return Size.Width
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Return Size.Height
            End Get
        End Property

        Friend Shared Function MType(ch As Integer) As OC.MatType
            Return New OC.MatType(If(GetType(TDepth) Is GetType(Single), 5, 0) + 8 * (ch - 1))
        End Function
        ''' <summary>A Mat header over the array (its ROI part); dispose it after use.</summary>
        Friend Function Pin() As Pin Implements IPin.Pin
            Return New Pin(Arr, MType(Arr.GetLength(2)), Area)
        End Function
        ''' <summary>Copies r in place when it fits the ROI size, else replaces the array.</summary>
        Friend Sub Assign(r As OC.Mat) Implements IPin.Assign
            If r.Cols <> Width OrElse r.Rows <> Height Then ReDim Arr(r.Rows - 1, r.Cols - 1, Arr.GetLength(2) - 1) : Area = Rectangle.Empty
            Using m = Pin()
                r.CopyTo(m.M)
            End Using
            r.Dispose()
        End Sub
        ''' <summary>Lets the pixels go; the image is not to be used after.</summary>
        Public Sub Dispose()
            Arr = Nothing
        End Sub
    End Class

    Public Class Matrix(Of TDepth As Structure)
        Inherits CvArray(Of TDepth)
        Public Sub New(rows As Integer, cols As Integer)
            ReDim Arr(rows - 1, cols - 1, 0)
        End Sub
        Default Public Property Item(row As Integer, col As Integer) As TDepth
            Get
                Return Arr(row, col, 0)
            End Get
            Set(v As TDepth)
                Arr(row, col, 0) = v
            End Set
        End Property
    End Class

    Public Class Image(Of TColor As {Structure, IColor}, TDepth As Structure)
        Inherits CvArray(Of TDepth)

        Public Sub New(width As Integer, height As Integer)
            ReDim Arr(height - 1, width - 1, If(GetType(TColor) Is GetType(Gray), 0, 2))
        End Sub
        Public Sub New(width As Integer, height As Integer, value As TColor)
            Me.New(width, height)
            Using m = Pin()
                m.M.SetTo(Sc(value.MCvScalar))
            End Using
        End Sub
        Public Sub New(bmp As Bitmap)
            Me.New(0, 0)
            Bitmap = bmp
        End Sub
        Friend Sub New(r As OC.Mat)
            Me.New(0, 0)
            Assign(r)
        End Sub

        ''' <summary>The whole pixel buffer (ROI ignored), indexed (row, col, channel).</summary>
        Public ReadOnly Property Data As TDepth(,,)
            Get
                Return Arr
            End Get
        End Property

        Public Property ROI As Rectangle
            Get
                Return If(Area.IsEmpty, New Rectangle(Point.Empty, Size), Area)
            End Get
            Set(v As Rectangle)
                Area = If(v.IsEmpty, v, Rectangle.Intersect(v, New Rectangle(0, 0, Arr.GetLength(1), Arr.GetLength(0))))
            End Set
        End Property

        ''' <summary>
        ''' Read-only in this stub; Emgu's pixel indexer can also set a pixel. Reading uses row and
        ''' col relative to the ROI, and when the image has fewer than four channels, the remaining
        ''' scalar slots stay 0.
        ''' </summary>
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As TColor
            Get
                Dim c As New TColor, v(3) As Double
                For i = 0 To Arr.GetLength(2) - 1
                    v(i) = CDbl(CObj(Arr(row + Area.Y, col + Area.X, i)))
                Next
                c.MCvScalar = New MCvScalar(v(0), v(1), v(2), v(3))
                Return c
            End Get
        End Property

        Public WriteOnly Property Bitmap As Bitmap
            Set(b As Bitmap)
                Dim d = b.LockBits(New Rectangle(0, 0, b.Width, b.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                Using m = OC.Mat.FromPixelData(b.Height, b.Width, OC.MatType.CV_8UC3, d.Scan0, d.Stride)
                    Assign(If(Arr.GetLength(2) = 1, Gray8(m), m.Clone()))
                End Using
                b.UnlockBits(d)
            End Set
        End Property

        Public Function ToBitmap() As Bitmap
            ' 32-bit: Mono's PictureBox draws nothing of a 24-bit bitmap placed unscaled (CenterImage).
            Dim b As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
            Dim d = b.LockBits(New Rectangle(0, 0, b.Width, b.Height), ImageLockMode.WriteOnly, b.PixelFormat)
            Using s = Pin(), m = OC.Mat.FromPixelData(b.Height, b.Width, OC.MatType.CV_8UC4, d.Scan0, d.Stride)
                OC.Cv2.CvtColor(s.M, m, If(s.M.Channels() = 1, OC.ColorConversionCodes.GRAY2BGRA, OC.ColorConversionCodes.BGR2BGRA))
            End Using
            b.UnlockBits(d)
            Return b
        End Function

        ''' <summary>
        ''' Each read gives a new copy of the ROI pixels, so drawing on or changing the returned Mat
        ''' leaves this image unchanged. Emgu's Image.Mat shares its data with the image.
        ''' </summary>
        Public ReadOnly Property Mat As Mat
            Get
                Using s = Pin()
                    Return New Mat(s.M.Clone())
                End Using
            End Get
        End Property

        ''' <summary>A new image made by f(this ROI, result).</summary>
        Private Function Op(f As Action(Of OC.Mat, OC.Mat)) As Image(Of TColor, TDepth)
            Dim r As New OC.Mat
            Using s = Pin()
                f(s.M, r)
            End Using
            Return New Image(Of TColor, TDepth)(r)
        End Function

        Public Function Copy() As Image(Of TColor, TDepth)
            Return Op(Sub(s, r) s.CopyTo(r))
        End Function
        Public Function Clone() As Image(Of TColor, TDepth)
            Return New Image(Of TColor, TDepth)(0, 0) With {.Arr = Arr.Clone(), .Area = Area}
        End Function
        Public Sub CopyTo(dest As Image(Of TColor, TDepth))
            Using s = Pin(), d = dest.Pin()
                s.M.CopyTo(d.M)
            End Using
        End Sub
        Public Function [Not]() As Image(Of TColor, TDepth)
            Return Op(Sub(s, r) OC.Cv2.BitwiseNot(s, r))
        End Function
        Public Function Resize(scale As Double, interpolationType As Inter) As Image(Of TColor, TDepth)
            Return Op(Sub(s, r) OC.Cv2.Resize(s, r, New OC.Size(Int(s.Cols * scale), Int(s.Rows * scale)), 0, 0, interpolationType))
        End Function
        Public Function ThresholdBinary(threshold As TColor, maxValue As TColor) As Image(Of TColor, TDepth)
            Return Op(Sub(s, r) OC.Cv2.Threshold(s, r, threshold.MCvScalar.V0, maxValue.MCvScalar.V0, OC.ThresholdTypes.Binary))
        End Function
        Public Function SmoothGaussian(kernelSize As Integer) As Image(Of TColor, TDepth)
            Return Op(Sub(s, r) OC.Cv2.GaussianBlur(s, r, New OC.Size(kernelSize, kernelSize), 0))
        End Function

        ''' <summary>Colour conversion: Bgr to Gray or Hls (OpenCV 8-bit HLS), or same colour.</summary>
        Public Function Convert(Of TOtherColor As {Structure, IColor}, TOtherDepth As Structure)() As Image(Of TOtherColor, TOtherDepth)
            ' Only Bgr to Gray and Bgr to Hls are converted here. Every other pair of colour types
            ' falls through to a plain copy followed by a depth change, whereas Emgu converts
            ' between its supported colour types.
            Dim r As New OC.Mat, k = GetType(TColor).Name & GetType(TOtherColor).Name
            Using s = Pin()
                If k = "BgrGray" Then
                    OC.Cv2.CvtColor(s.M, r, OC.ColorConversionCodes.BGR2GRAY)
                ElseIf k = "BgrHls" Then
                    OC.Cv2.CvtColor(s.M, r, OC.ColorConversionCodes.BGR2HLS)
                Else
                    s.M.CopyTo(r)
                End If
            End Using
            r.ConvertTo(r, Image(Of TOtherColor, TOtherDepth).MType(r.Channels()))
            Return New Image(Of TOtherColor, TOtherDepth)(r)
        End Function

        ''' <summary>Canny edges; on a colour image OpenCV, so Emgu, takes each pixel's strongest channel.</summary>
        Public Function Canny(thresh As Double, threshLinking As Double) As Image(Of Gray, Byte)
            Dim r As New OC.Mat
            Using s = Pin()
                OC.Cv2.Canny(s.M, r, threshLinking, thresh)
            End Using
            Return New Image(Of Gray, Byte)(r)
        End Function

        Public Function HoughCircles(cannyThreshold As TColor, accumulatorThreshold As TColor, dp As Double, minDist As Double, Optional minRadius As Integer = 0, Optional maxRadius As Integer = 0) As CircleF()()
            Using s = Pin()
                ' Only each circle's centre is kept, and all circles come back in one inner array.
                ' Emgu's CircleF also carries the circle's radius.
                Return {OC.Cv2.HoughCircles(s.M, OC.HoughModes.Gradient, dp, minDist, cannyThreshold.MCvScalar.V0, accumulatorThreshold.MCvScalar.V0, minRadius, maxRadius).
                    Select(Function(c) New CircleF With {.Center = New PointF(c.Center.X, c.Center.Y)}).ToArray()}
            End Using
        End Function

        Public Function MatchTemplate(template As Image(Of TColor, TDepth), method As TemplateMatchingType) As Image(Of Gray, Single)
            Dim r As New OC.Mat
            Using s = Pin(), t = template.Pin()
                OC.Cv2.MatchTemplate(s.M, t.M, r, method)
            End Using
            Return New Image(Of Gray, Single)(r)
        End Function

        ''' <summary>Non-zero pixels of each channel.</summary>
        Public Function CountNonzero() As Integer()
            Using s = Pin()
                Return OC.Cv2.Split(s.M).Select(Function(c) OC.Cv2.CountNonZero(c)).ToArray()
            End Using
        End Function

        Public Sub FillConvexPoly(pts As Point(), color As TColor, Optional lineType As LineType = LineType.EightConnected)
            Using s = Pin()
                OC.Cv2.FillConvexPoly(s.M, pts.Select(AddressOf CP), Sc(color.MCvScalar), CType(lineType, OC.LineTypes))
            End Using
        End Sub

        ''' <summary>Writes the image; the format follows the extension.</summary>
        Public Sub Save(fileName As String)
            Using s = Pin()
                OC.Cv2.ImWrite(fileName.Replace("\"c, "/"c), s.M)
            End Using
        End Sub
    End Class

    Public Class Mat
        Implements IInputArray, IPin
        Friend Inner As OC.Mat

        Public Sub New()
            Inner = New OC.Mat()
        End Sub
        Friend Sub New(m As OC.Mat)
            Inner = m
        End Sub
        Friend Function Pin() As Pin Implements IPin.Pin
            Return New Pin(Inner)
        End Function
        Friend Sub Assign(r As OC.Mat) Implements IPin.Assign
            Inner = r
        End Sub
        Public Sub Dispose()
            Inner.Dispose()
        End Sub
        Public Function Clone() As Mat
            Return New Mat(Inner.Clone())
        End Function
        Public Function ToImage(Of TColor As {Structure, IColor}, TDepth As Structure)(Optional tryShareData As Boolean = False) As Image(Of TColor, TDepth)
            ' tryShareData is ignored in this stub, so the image always gets its own copy of the
            ' pixels. In Emgu, passing True may let the image share the Mat's data.
            Return New Image(Of TColor, TDepth)(Inner.Clone())
        End Function
        ''' <summary>True when both hold the same size, type and pixels.</summary>
        Public Overloads Function Equals(other As Mat) As Boolean
            Return other IsNot Nothing AndAlso Inner.Size() = other.Inner.Size() AndAlso Inner.Type() = other.Inner.Type() AndAlso
                (Inner.Empty() OrElse OC.Cv2.Norm(Inner, other.Inner, OC.NormTypes.INF) = 0)
        End Function
    End Class

    Public Class CvInvoke
        Public Shared Sub CopyMakeBorder(src As IInputArray, dst As IInputArray, top As Integer, bottom As Integer, left As Integer, right As Integer, bordertype As BorderType, value As MCvScalar)
            Run(src, dst, Sub(s, r) OC.Cv2.CopyMakeBorder(s, r, top, bottom, left, right, bordertype, Sc(value)))
        End Sub
        Public Shared Sub Rotate(src As IInputArray, dst As IInputArray, rotateType As RotateFlags)
            Run(src, dst, Sub(s, r) OC.Cv2.Rotate(s, r, rotateType))
        End Sub
        Public Shared Sub LUT(src As IInputArray, lut As IInputArray, dst As IInputArray)
            Using l = P(lut)
                Run(src, dst, Sub(s, r) OC.Cv2.LUT(s, l.M, r))
            End Using
        End Sub
        Public Shared Function GetPerspectiveTransform(src As PointF(), dest As PointF()) As Mat
            Return New Mat(OC.Cv2.GetPerspectiveTransform(F2(src), F2(dest)))
        End Function
        Public Shared Function PerspectiveTransform(src As PointF(), mat As Mat) As PointF()
            Return PF(OC.Cv2.PerspectiveTransform(F2(src), mat.Inner))
        End Function
        Public Shared Sub WarpPerspective(src As IInputArray, dst As IInputArray, mapMatrix As IInputArray, dsize As Size, interpolationType As Inter, warpType As Warp, borderMode As BorderType, borderValue As MCvScalar)
            Using m = P(mapMatrix)
                Run(src, dst, Sub(s, r) OC.Cv2.WarpPerspective(s, r, m.M, New OC.Size(dsize.Width, dsize.Height), interpolationType Or warpType, borderMode, Sc(borderValue)))
            End Using
        End Sub
        ''' <summary>Returns the threshold used (the computed one with Otsu).</summary>
        Public Shared Function Threshold(src As IInputArray, dst As IInputArray, thresh As Double, maxValue As Double, thresholdType As ThresholdType) As Double
            Dim t As Double
            Run(src, dst, Sub(s, r) t = OC.Cv2.Threshold(s, r, thresh, maxValue, thresholdType))
            Return t
        End Function
        Public Shared Sub MinMaxLoc(arr As IInputArray, ByRef minVal As Double, ByRef maxVal As Double, ByRef minLoc As Point, ByRef maxLoc As Point)
            Dim a, b As OC.Point
            Using s = P(arr)
                OC.Cv2.MinMaxLoc(s.M, minVal, maxVal, a, b)
            End Using
            minLoc = New Point(a.X, a.Y) : maxLoc = New Point(b.X, b.Y)
        End Sub
        ''' <summary>Fills lines with (rho, theta) pairs, strongest first.</summary>
        Public Shared Sub HoughLines(image As IInputArray, lines As VectorOfPointF, rho As Double, theta As Double, threshold As Integer, Optional srn As Double = 0, Optional stn As Double = 0)
            Using s = P(image)
                lines.L = OC.Cv2.HoughLines(s.M, rho, theta, threshold, srn, stn).Select(Function(l) New PointF(l.Rho, l.Theta)).ToList()
            End Using
        End Sub
        Public Shared Function ConvexHull(points As PointF(), Optional clockwise As Boolean = False) As PointF()
            Return PF(OC.Cv2.ConvexHull(F2(points), clockwise))
        End Function
        ''' <summary>contour: N rows of (x, y), or a point Mat.</summary>
        Public Shared Function ContourArea(contour As IInputArray, Optional oriented As Boolean = False) As Double
            Using s = P(contour)
                Return OC.Cv2.ContourArea(s.M, oriented)
            End Using
        End Function
        Public Shared Sub Line(img As IInputArray, pt1 As Point, pt2 As Point, color As MCvScalar, thickness As Integer, Optional lineType As LineType = LineType.EightConnected, Optional shift As Integer = 0)
            Using s = P(img)
                OC.Cv2.Line(s.M, CP(pt1), CP(pt2), Sc(color), thickness, lineType, shift)
            End Using
        End Sub
        ''' <summary>Draws rect; a zero-size one gives a dot as big as the thickness.</summary>
        Public Shared Sub Rectangle(img As IInputArray, rect As Rectangle, color As MCvScalar, thickness As Integer, Optional lineType As LineType = LineType.EightConnected)
            Using s = P(img)
                OC.Cv2.Rectangle(s.M, CP(rect.Location), New OC.Point(rect.X + Math.Max(rect.Width - 1, 0), rect.Y + Math.Max(rect.Height - 1, 0)), Sc(color), thickness, CType(lineType, OC.LineTypes))
            End Using
        End Sub
        Public Shared Sub Circle(img As IInputArray, center As Point, radius As Integer, color As MCvScalar, thickness As Integer)
            Using s = P(img)
                OC.Cv2.Circle(s.M, CP(center), radius, Sc(color), thickness)
            End Using
        End Sub
        Public Shared Sub PutText(img As IInputArray, text As String, org As Point, fontFace As FontFace, fontScale As Double, color As MCvScalar, thickness As Integer)
            Using s = P(img)
                OC.Cv2.PutText(s.M, text, CP(org), fontFace, fontScale, Sc(color), thickness)
            End Using
        End Sub
        ''' <summary>4-connected flood fill from seedPoint; mask is not supported (pass Nothing).</summary>
        Public Shared Function FloodFill(src As IInputArray, mask As IInputArray, seedPoint As Point, newVal As MCvScalar, ByRef rect As Rectangle, loDiff As MCvScalar, upDiff As MCvScalar) As Integer
            Dim r As OC.Rect
            Using s = P(src)
                FloodFill = OC.Cv2.FloodFill(s.M, CP(seedPoint), Sc(newVal), r, Sc(loDiff), Sc(upDiff), OC.FloodFillFlags.Link4)
            End Using
            rect = New Rectangle(r.X, r.Y, r.Width, r.Height)
        End Function
        Public Shared Sub GaussianBlur(src As IInputArray, dst As IInputArray, ksize As Size, sigmaX As Double)
            Run(src, dst, Sub(s, r) OC.Cv2.GaussianBlur(s, r, New OC.Size(ksize.Width, ksize.Height), sigmaX))
        End Sub
        Public Shared Sub AddWeighted(src1 As IInputArray, alpha As Double, src2 As IInputArray, beta As Double, gamma As Double, dst As IInputArray)
            Using b = P(src2)
                Run(src1, dst, Sub(s, r) OC.Cv2.AddWeighted(s, alpha, b.M, beta, gamma, r))
            End Using
        End Sub
        Public Shared Sub AbsDiff(src1 As IInputArray, src2 As IInputArray, dst As IInputArray)
            Using b = P(src2)
                Run(src1, dst, Sub(s, r) OC.Cv2.Absdiff(s, b.M, r))
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' A capture from a file or URL (FFmpeg; a URL through the ffmpeg program), or from camera
    ''' number camIndex of the list [VIDEOKIFU_CAMERA if set] + sorted /dev/video*. The
    ''' VIDEOKIFU_CAMERA source plays as a live camera: each frame comes at its wall-clock time
    ''' since opening, at the source's rate, the last one stays, and Focus, Zoom, FrameWidth and
    ''' FrameHeight are kept as set (frames resized).
    ''' </summary>
    Public Class VideoCapture
        Implements IDisposable
        Private ReadOnly C As OC.VideoCapture, Live As Stopwatch, Fps As Double, Props As New Dictionary(Of CapProp, Double)
        Private Last As Integer = -1, Held As OC.Mat, Feed As Process

        ' The program writes paths with "\", which MONO_IOMAP maps for managed IO only (so also in
        ' Save and VideoWriter).
        Public Sub New(fileName As String)
            If fileName.Contains("://") Then
                ' OpenCvSharp's FFmpeg is built without network: the ffmpeg program reads the
                ' stream and hands its frames on through a pipe that OpenCV reads as "pipe:<fd>".
                Feed = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -i """ & fileName & """ -c:v rawvideo -f nut pipe:1") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                fileName = "pipe:" & CType(Feed.StandardOutput.BaseStream, IO.FileStream).SafeFileHandle.DangerousGetHandle().ToString()
            End If
            C = New OC.VideoCapture(fileName.Replace("\"c, "/"c), OC.VideoCaptureAPIs.FFMPEG)
        End Sub
        Public Sub New(camIndex As Integer)
            Dim env = Environment.GetEnvironmentVariable("VIDEOKIFU_CAMERA"), l As New List(Of String)
            If Not String.IsNullOrEmpty(env) Then l.Add(env)
            Dim d = IO.Directory.GetFiles("/dev", "video*")
            Array.Sort(d)
            l.AddRange(d)
            If camIndex = 0 AndAlso l.Count > d.Length Then
                C = New OC.VideoCapture(env, OC.VideoCaptureAPIs.FFMPEG)
                Fps = C.Fps
                If Not Fps > 0 Then Fps = 25
                Props(CapProp.FrameWidth) = C.FrameWidth : Props(CapProp.FrameHeight) = C.FrameHeight
                Props(CapProp.Focus) = 0 : Props(CapProp.Zoom) = 0
                Live = Stopwatch.StartNew()
            Else
                C = New OC.VideoCapture(If(camIndex >= 0 AndAlso camIndex < l.Count, l(camIndex), ""), OC.VideoCaptureAPIs.V4L2)
            End If
        End Sub

        ''' <summary>The next frame, or Nothing when none is left.</summary>
        Public Function QueryFrame() As Mat
            If Live IsNot Nothing Then
                Dim n = CInt(Math.Floor(Live.Elapsed.TotalSeconds * Fps))
                If n <= Last Then
                    Threading.Thread.Sleep(Math.Max(0, CInt(((Last + 1) / Fps - Live.Elapsed.TotalSeconds) * 1000)))
                    n = Last + 1
                End If
                While Last < n - 1 AndAlso C.Grab()
                    Last += 1
                End While
                Last += 1
            End If
            Dim m As New OC.Mat
            If Not C.Read(m) OrElse m.Empty() Then
                ' A camera does not run out: past the file's end its last frame stays.
                If Held Is Nothing Then Return Nothing
                m = Held.Clone()
            ElseIf Live IsNot Nothing Then
                Held = m.Clone()
            End If
            If Live IsNot Nothing AndAlso (m.Cols <> Props(CapProp.FrameWidth) OrElse m.Rows <> Props(CapProp.FrameHeight)) Then
                OC.Cv2.Resize(m, m, New OC.Size(Props(CapProp.FrameWidth), Props(CapProp.FrameHeight)))
            End If
            Return New Mat(m)
        End Function

        Public Function GetCaptureProperty(index As CapProp) As Double
            If Props.ContainsKey(index) Then Return Props(index)
            Return C.Get(index)
        End Function
        Public Function SetCaptureProperty(index As CapProp, value As Double) As Boolean
            If Not Props.ContainsKey(index) Then Return C.Set(index, value)
            If value < 1 AndAlso (index = CapProp.FrameWidth OrElse index = CapProp.FrameHeight) Then Return False
            Props(index) = value
            Return True
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            C.Dispose()
            If Feed IsNot Nothing AndAlso Not Feed.HasExited Then Feed.Kill()
        End Sub
    End Class

    Public Class VideoWriter
        Implements IDisposable
        Private ReadOnly W As OC.VideoWriter
        Public Sub New(fileName As String, compressionCode As Integer, fps As Double, size As Size, isColor As Boolean)
            W = New OC.VideoWriter(fileName.Replace("\"c, "/"c), compressionCode, fps, New OC.Size(size.Width, size.Height), isColor)
        End Sub
        Public Shared Function Fourcc(c1 As Char, c2 As Char, c3 As Char, c4 As Char) As Integer
            Return OC.FourCC.FromFourChars(c1, c2, c3, c4)
        End Function
        Public Sub Write(frame As Mat)
            W.Write(frame.Inner)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            W.Dispose()
        End Sub
    End Class
End Namespace

Namespace Emgu.CV.Structure
    Public Structure MCvScalar
        Public V0, V1, V2, V3 As Double
        Public Sub New(v0 As Double, Optional v1 As Double = 0, Optional v2 As Double = 0, Optional v3 As Double = 0)
            Me.V0 = v0 : Me.V1 = v1 : Me.V2 = v2 : Me.V3 = v3
        End Sub
    End Structure

    Public Structure Bgr
        Implements IColor
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
        Public Sub New(blue As Double, green As Double, red As Double)
            MCvScalar = New MCvScalar(blue, green, red)
        End Sub
        Public Sub New(color As Color)
            Me.New(color.B, color.G, color.R)
        End Sub
        Public ReadOnly Property Blue As Double
            Get
                Return MCvScalar.V0
            End Get
        End Property
        Public ReadOnly Property Green As Double
            Get
                Return MCvScalar.V1
            End Get
        End Property
        Public ReadOnly Property Red As Double
            Get
                Return MCvScalar.V2
            End Get
        End Property
    End Structure

    Public Structure Gray
        Implements IColor
        ''' <summary>
        ''' Unlike Emgu's Gray, this stub has no Intensity property. The value is read and written
        ''' only through MCvScalar.V0.
        ''' </summary>
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
        Public Sub New(intensity As Double)
            MCvScalar = New MCvScalar(intensity)
        End Sub
    End Structure

    ''' <summary>OpenCV 8-bit HLS: channel 0 hue (0..180), 1 lightness, 2 saturation.</summary>
    Public Structure Hls
        Implements IColor
        ''' <summary>
        ''' Unlike Emgu's Hls, this stub has no constructor and no per-channel properties. Hue,
        ''' lightness and saturation are reached only through MCvScalar.V0, V1 and V2.
        ''' </summary>
        Public Property MCvScalar As MCvScalar Implements IColor.MCvScalar
    End Structure

    Public Structure CircleF
        Public Center As PointF
    End Structure
End Namespace

Namespace Emgu.CV.Util
    ''' <summary>
    ''' Only ToArray and the indexer exist in this stub, with no Size or Push as Emgu's
    ''' VectorOfPointF has. The list is filled only by CvInvoke.HoughLines.
    ''' </summary>
    Public Class VectorOfPointF
        Friend L As New List(Of PointF)
        Public Function ToArray() As PointF()
            Return L.ToArray()
        End Function
        Default Public ReadOnly Property Item(index As Integer) As PointF
            Get
                Return L(index)
            End Get
        End Property
    End Class
End Namespace

' OpenCV numbering, as in Emgu.
Namespace Emgu.CV.CvEnum
    ''' <summary>
    ''' This enum and the ones after it hold only a few of the members that Emgu's enums define. A
    ''' value outside them can still be cast in and is passed on to OpenCV as its number.
    ''' </summary>
    Public Enum CapProp
        PosMsec = 0
        PosFrames = 1
        FrameWidth = 3
        FrameHeight = 4
        Fps = 5
        FrameCount = 7
        Zoom = 27
        Focus = 28
    End Enum
    Public Enum LineType
        EightConnected = 8
    End Enum
    Public Enum FontFace
        HersheyPlain = 1
    End Enum
    Public Enum Inter
        Area = 3
    End Enum
    Public Enum TemplateMatchingType
        SqdiffNormed = 1
    End Enum
    Public Enum ThresholdType
        Otsu = 8
    End Enum
    Public Enum BorderType
        Constant = 0
    End Enum
    Public Enum Warp
        [Default] = 0
    End Enum
    Public Enum RotateFlags
        Rotate90Clockwise = 0
        Rotate180 = 1
        Rotate90CounterClockwise = 2
    End Enum
End Namespace

' Namespaces that VideoKifu imports but does not use.
Namespace Emgu.CV.UI
    Friend Module Unused
    End Module
End Namespace
Namespace Emgu.CV.Dnn
    Friend Module Unused
    End Module
End Namespace
Namespace Emgu.CV.Aruco
    Friend Module Unused
    End Module
End Namespace
Namespace Emgu.Util
    Friend Module Unused
    End Module
End Namespace
