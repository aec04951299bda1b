Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Emgu.CV
Imports Xunit

Public Class LiveTests

    Private Shared Sub Aspetta(ByVal Condizione As Func(Of Boolean), ByVal Secondi As Integer)
        Dim Fatto As Boolean
        For i As Integer = 1 To Secondi * 5
            Host.Run(Sub() Fatto = Condizione())
            If Fatto Then Exit For
            Thread.Sleep(200)
        Next
        Assert.True(Fatto)
    End Sub

    <Fact>
    Public Sub AGameFromTheCameraIsAnalysedAndRecorded()
        Dim Mosse As String() = {"C4", "G6", "D6", "F3"}
        Dim Main As VideoKifu.frmMain = Host.Main
        ' Each frame of the game lasts five on the stand-in camera: ten seconds of empty board to
        ' find the grid, then a move every four seconds, which a slow analysis still sees.
        Dim Camera As String = Path.Combine(Path.GetTempPath(), "VideoKifu.Live.avi")
        Using Sorgente As New VideoCapture(AnalysisTests.Video(Path.GetTempPath(), Mosse)), W As New VideoWriter(Camera, VideoWriter.Fourcc("M"c, "J"c, "P"c, "G"c), 25, New Size(640, 480), True)
            Dim F As Mat = Sorgente.QueryFrame()
            Do Until F Is Nothing
                For i As Integer = 1 To 5
                    W.Write(F)
                Next
                F = Sorgente.QueryFrame()
            Loop
        End Using
        Environment.SetEnvironmentVariable("VIDEOKIFU_CAMERA", Camera)
        Dim Cartella As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName & "/"
        Host.Run(Sub()
                     Main.Show()
                     Host.Chiama("ResetGlobale")
                     Main.txtDestinazione.Text = Cartella
                     Main.cmdAggiornaElencoWebcam.PerformClick()
                     Main.cboWebcam.SelectedIndex = 0
                     ' 640×480, as Settings would set it, keeps the analysis quick enough for each move.
                     VideoKifu.CaptureZ.SetCaptureProperty(CvEnum.CapProp.FrameWidth, 640)
                     VideoKifu.CaptureZ.SetCaptureProperty(CvEnum.CapProp.FrameHeight, 480)
                     Host.Chiama("CalcolaRitaglio")
                 End Sub)
        Aspetta(Function() Main.cmdElabora.Enabled, 60)
        Host.Run(Sub() Main.cmdElabora.PerformClick())
        Aspetta(Function() Main.lstMosse.Rows.Count > Mosse.Length, 60)
        Host.Run(Sub() Host.Chiama("cmdArresta_MouseDown", Main.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Aspetta(Function() Main.lblStatus.Text = "Processing completed.", 30)
        Dim Lista As New List(Of String)
        Host.Run(Sub()
                     For r As Integer = 0 To Main.lstMosse.Rows.Count - 2
                         Lista.Add(CStr(Main.lstMosse.Rows(r).Cells(1).Value).Trim())
                     Next
                     Host.Chiama("ResetGlobale")
                     Main.optFile.Checked = True
                 End Sub)
        Environment.SetEnvironmentVariable("VIDEOKIFU_CAMERA", Nothing)
        Assert.Equal({"B: C4", "W: G6", "B: D6", "W: F3"}, Lista.ToArray())
        ' The recording holds the twelve frames before the start, then each frame examined.
        Dim Video As String = Directory.GetFiles(Cartella, "*.mp4").Single()
        Using V As New VideoCapture(Video)
            Assert.True(V.GetCaptureProperty(CvEnum.CapProp.FrameCount) > 12)
        End Using
        Directory.Delete(Cartella, True)
    End Sub

    <Fact>
    Public Sub AWindowIsListedAndCaptured()
        Const Titolo As String = "VideoKifu.Live window"
        ' Made on the form's thread: Mono's WinForms posts to the thread of the first control made.
        Dim Finestra As Form = Nothing
        Host.Run(Sub()
                     Finestra = New Form With {.Text = Titolo, .BackColor = Color.Red, .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(200, 150, 320, 240)}
                     Finestra.Show()
                 End Sub)
        ' A busy X server maps the window late: the list is refreshed until it shows.
        For i As Integer = 1 To 40
            Thread.Sleep(500)
            Host.Run(Sub() Host.Main.cmdAggiornaElencoWebcam.PerformClick())
            If Host.Main.cboFinestre.Items.Contains(Titolo) Then Exit For
        Next
        Dim Cattura As Bitmap = Nothing
        Host.Run(Sub()
                     Assert.Contains(Titolo, Host.Main.cboFinestre.Items.Cast(Of String))
                     Cattura = Host.Chiama("FormCapture", GetType(VideoKifu.frmMain).GetMethod("FindWindow", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {Nothing, Titolo}))
                     Finestra.Close()
                 End Sub)
        Dim R = Host.Main.WinRect
        Assert.Equal(New Size(R.Right - R.Left, R.Bottom - R.Top), Cattura.Size)
        Assert.Equal(Color.Red.ToArgb(), Cattura.GetPixel(Cattura.Width \ 2, Cattura.Height \ 2).ToArgb())
    End Sub

End Class
