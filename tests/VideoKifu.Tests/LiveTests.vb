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

    <Fact>
    Public Sub AnotherProgramsWindowIsListedAndCapturedByItsTypedTitle()
        Dim Main As VideoKifu.frmMain = Host.Main
        ' A window of a colour of its own, beside the main window and kept above it.
        Dim Finestra As Process = Process.Start("ffplay", "-loglevel quiet -alwaysontop -left 1250 -top 700 -window_title GoGame -f lavfi color=c=0x2050A0:s=320x240")
        Dim Io As Object = Nothing
        Host.Run(Sub()
                     Main.Show()
                     Main.optWebcam.Checked = True
                     Main.cboWebcam.SelectedIndex = Main.cboWebcam.Items.Count - 1
                 End Sub)
        ' Update lists, until the window manager has mapped the new window.
        AnalysisTests.Aspetta(Function()
                                  Main.cmdAggiornaElencoWebcam.PerformClick()
                                  Return Main.cboFinestre.Items.Contains("GoGame")
                              End Function, 30)
        ' The title is typed into the list's text, the program's window having the focus again.
        Host.Run(Sub() Io = GetType(VideoKifu.frmMain).GetMethod("FindWindow", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {Nothing, Main.Text}))
        Process.Start("xdotool", "windowactivate --sync " & Io.ToString()).WaitForExit(30000)
        Host.Run(Sub() Main.cboFinestre.Select())
        Process.Start("xdotool", "type GoGame").WaitForExit()
        ' The middle of the window's bounds, in the frame last captured, is that colour.
        AnalysisTests.Aspetta(Function()
                                  Dim R As VideoKifu.frmMain.Rect = Main.WinRect
                                  Dim F As Mat = Host.Campo("FileOriginale")
                                  If Main.cboFinestre.Text <> "GoGame" Or F Is Nothing Or R.Right - R.Left < 320 Then Return False
                                  Dim P As Emgu.CV.Structure.Bgr = F.ToImage(Of Emgu.CV.Structure.Bgr, Byte)()((R.Bottom - R.Top) \ 2, (R.Right - R.Left) \ 2)
                                  Return Math.Abs(P.Blue - 160) + Math.Abs(P.Green - 80) + Math.Abs(P.Red - 32) < 12
                              End Function, 30)
        ' Once the window is gone and the program has let it go, back to no video source.
        Finestra.Kill()
        AnalysisTests.Aspetta(Function() Host.Campo("hWnd").Equals(IntPtr.Zero), 30)
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     Main.txtFile.Text = ""
                     Main.optFile.Checked = True
                 End Sub)
    End Sub

End Class
