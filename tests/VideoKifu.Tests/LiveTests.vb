Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Emgu.CV
Imports Xunit

Public Class LiveTests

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
        AnalysisTests.Aspetta(Function() Main.cmdElabora.Enabled, 60)
        Host.Run(Sub() Main.cmdElabora.PerformClick())
        AnalysisTests.Aspetta(Function() Main.lstMosse.Rows.Count > Mosse.Length, 60)
        Host.Run(Sub() Host.Chiama("cmdArresta_MouseDown", Main.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        AnalysisTests.Aspetta(Function() Main.lblStatus.Text = "Processing completed.", 30)
        Dim Lista As New List(Of String)
        Host.Run(Sub()
                     For r As Integer = 0 To Main.lstMosse.Rows.Count - 2
                         Lista.Add(CStr(Main.lstMosse.Rows(r).Cells(1).Value).Trim())
                     Next
                     Host.Chiama("ResetGlobale")
                     Main.txtFile.Text = ""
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

End Class
