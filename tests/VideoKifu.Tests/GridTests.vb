Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Checks the hand calibration of the board grid and the handling of single frames, all run on the
''' form's thread through Host.Run, with private members reached through Host.Chiama and Host.Campo.
''' Calibrazione opens a generated video, freezes the preview and enters hand calibration. Every
''' test that calls it must end with Fine, which confirms the grid, resets the program and returns
''' to no source. This lets the next test start without a preview still searching for the grid. The
''' blank-frame test drives a single timer tick by hand, and the Print Screen test uses the live
''' preview before the same clean-up.
''' </summary>
Public Class GridTests

    ''' <summary>
    ''' Opens a board video and takes its first frame with the preview stopped, so that no tick
    ''' runs meanwhile, then enters the calibration by hand on it (no grid found yet).
    ''' </summary>
    Private Shared Sub Calibrazione()
        Host.Run(Sub() Host.Main.Show())
        ' The video is written to the temp folder with no moves in it, so the board stays empty.
        Dim Nome As String = AnalysisTests.Video(IO.Path.GetTempPath(), {})
        Host.Run(Sub()
                     Host.Main.txtDestinazione.Text = IO.Path.GetTempPath()
                     Host.Main.txtFile.Text = Nome
                     Host.Chiama("SorgenteVideo", True)
                     ' The timer is turned off only after SorgenteVideo has started the source, so
                     ' the frame loaded next is the one that stays on screen.
                     Host.Main.tmrVideo.Enabled = False
                     Host.Chiama("LoadFrame", -1)
                     ' With no grid found yet, this click shows the confirm button and tooltip
                     ' that the corner test checks first.
                     Host.Main.cmdGriglia.PerformClick()
                 End Sub)
    End Sub

    Private Shared Sub Fine()
        Host.Run(Sub()
                     ' Confirming hides cmdConfermaGriglia, which is how the corner test knows
                     ' calibration ended.
                     Host.Main.cmdConfermaGriglia.PerformClick()
                     Host.Chiama("ResetGlobale")
                     ' Back to no source, so that no preview goes on finding the grid.
                     Host.Main.txtFile.Text = ""
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ACornerMovedByHandIsKeptOnConfirming()
        Calibrazione()
        Host.Run(Sub()
                     Dim M As VideoKifu.frmMain = Host.Main
                     Assert.True(M.cmdConfermaGriglia.Visible And M.lblToolTip.Visible)
                     ' A click a few pixels off the top left corner of the frame shown takes it there.
                     Dim G As Point(,) = CType(Host.Campo("Goban"), Point(,))
                     ' Converts the image-space corner to control coordinates by scaling with
                     ' integer division, then moves it right 4 and down 3; for a 640-wide image in
                     ' a 320-wide box, X 100 becomes 50, then 54.
                     Dim c As New Point(G(0, 0).X * M.picFrame.Width \ M.picFrame.Image.Width + 4, G(0, 0).Y * M.picFrame.Height \ M.picFrame.Image.Height + 3)
                     ' The expected corner is the click mapped back to image pixels, not the old
                     ' corner: in the example 54 * 640 / 320 gives 108.
                     Dim Atteso As Point = Point.Round(New PointF(c.X * M.picFrame.Image.Width / M.picFrame.Width, c.Y * M.picFrame.Image.Height / M.picFrame.Height))
                     ' The handler is called directly with a left-button event, so no real mouse
                     ' or window manager is needed.
                     Host.Chiama("picFrame_MouseDown", M.picFrame, New MouseEventArgs(MouseButtons.Left, 1, c.X, c.Y, 0))
                     M.cmdConfermaGriglia.PerformClick()
                     Assert.False(M.cmdConfermaGriglia.Visible)
                     ' Goban is read again after confirming, since confirming must keep the moved
                     ' point and not recompute it.
                     Assert.Equal(Atteso, CType(Host.Campo("Goban"), Point(,))(0, 0))
                 End Sub)
        Fine()
    End Sub

    <Fact>
    Public Sub EscCyclesTheGridSizeOnTheSameCorners()
        Calibrazione()
        Dim Dimensioni As New List(Of Integer)
        Host.Run(Sub()
                     ' InizializzaGoban starts at 19 when no grid was found.
                     Dim Angolo As Point = CType(Host.Campo("Goban"), Point(,))(18, 18)
                     For i As Integer = 1 To 3
                         ' Escape goes through the KeyPress handler, which steps the grid size
                         ' once per call.
                         Host.Chiama("frmMain_KeyPress", Host.Main, New KeyPressEventArgs(ChrW(Keys.Escape)))
                         Dimensioni.Add(CInt(Host.Campo("DG")))
                         ' DG1 is the last index for the current size, so the far corner must land
                         ' on the same point whether the grid has 9, 13 or 19 lines.
                         Assert.Equal(Angolo, CType(Host.Campo("Goban"), Point(,))(CInt(Host.Campo("DG1")), CInt(Host.Campo("DG1"))))
                     Next
                 End Sub)
        ' Starting from 19, three presses go through 9 and 13 and back to 19.
        Assert.Equal({9, 13, 19}, Dimensioni)
        Fine()
    End Sub

    <Fact>
    Public Sub ABlankFrameShowsNoGrid()
        ' A video that starts black, as many do: the frame has no line at all.
        Host.Run(Sub() Host.Main.Show())
        Dim Nome As String = IO.Path.Combine(IO.Path.GetTempPath(), "Blank.avi")
        ' A 640×480 MJPG file at 25 fps, the same format the other generated videos use.
        Dim W As New Emgu.CV.VideoWriter(Nome, Emgu.CV.VideoWriter.Fourcc("M"c, "J"c, "P"c, "G"c), 25, New Size(640, 480), True)
        For f As Integer = 1 To 10
            W.Write(New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(640, 480).Mat)
        Next
        ' Disposing the writer finishes the file before the program opens it.
        W.Dispose()
        Host.Run(Sub()
                     Host.Main.txtFile.Text = Nome
                     Host.Chiama("SorgenteVideo", True)
                     Host.Main.tmrVideo.Enabled = False
                     ' Exactly one tick runs by hand, so exactly one blank frame is examined.
                     Host.Chiama("tmrVideo_Tick", Host.Main.tmrVideo, EventArgs.Empty)
                     ' SpaziaturaHT stays False when no grid spacing was found in the frame.
                     Assert.False(CBool(Host.Campo("SpaziaturaHT")))
                     Host.Main.txtFile.Text = ""
                     ' The source is released before the file is deleted below.
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        IO.File.Delete(Nome)
    End Sub

    <Fact>
    Public Sub PrintScreenSavesTheFrameInTheDestinationFolder()
        ' A folder as cmdDestinazione_Click leaves it, ending with a backslash.
        Dim Cartella As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Host.Run(Sub()
                     Host.Main.Show()
                     ' The folder text gets a trailing backslash so the saving code has to handle
                     ' that separator itself.
                     Host.Main.txtDestinazione.Text = Cartella & "\"
                     Host.Main.txtFile.Text = AnalysisTests.Video(Cartella, {})
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        ' Here the preview keeps running, so the test waits until the timer has put a frame on
        ' screen.
        AnalysisTests.Aspetta(Function() Host.Main.picFrame.Image IsNot Nothing, 30)
        Dim Mostrato As Size
        Host.Run(Sub()
                     ' Print Screen arrives through KeyUp, the event the handler uses for this
                     ' key.
                     Host.Chiama("frmMain_KeyUp", Host.Main, New KeyEventArgs(Keys.Snapshot))
                     ' The shown size is read in the same call as the key, before any later tick
                     ' can replace the image.
                     Mostrato = Host.Main.picFrame.Image.Size
                 End Sub)
        ' Single fails if the key saved no file or more than one, so the test proves exactly one
        ' image was written.
        Using Img As Image = Image.FromFile(IO.Directory.GetFiles(Cartella, ".Frame*.png").Single())
            Assert.Equal(Mostrato, Img.Size)
        End Using
        ' Fine also returns to no source, which releases the video inside the folder before the
        ' folder is deleted.
        Fine()
        IO.Directory.Delete(Cartella, True)
    End Sub

End Class
