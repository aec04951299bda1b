Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports VideoKifu
Imports Xunit

''' <summary>The live broadcast to the local FTP server that tests/run starts (user vk, password vk).</summary>
Public Class FtpTests
    Implements IDisposable

    ' Host.Main starts the program first, so VKTV is read as its start leaves it.
    Private ReadOnly Cartella As String = Host.Main.txtDestinazione.Text
    Private ReadOnly Vecchio As VideoKifuTV = VKTV

    ''' <summary>Sets the local server in frmBroadcast as a user does, presses the button and
    ''' returns the warnings that the form shows.</summary>
    Private Shared Function Imposta(ByVal Password As String, ByVal Pulsante As String) As String
        Dim Avvisi As String = ""
        Host.Run(Sub()
                     Host.Main.txtDestinazione.Text = Path.GetTempPath()
                     Dim F As frmBroadcast = VideoKifu.My.MyProject.Forms.frmBroadcast
                     F.Tag = "True"
                     F.Show()
                     ' The window manager may activate the form later than this, so the test does it now.
                     GetType(Form).GetMethod("OnActivated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, {EventArgs.Empty})
                     F.chkFTP.Checked = True
                     F.txtFTPDestination.Text = "ftp://127.0.0.1:" & Environment.GetEnvironmentVariable("VKFTP_PORT") & "/"
                     F.txtFTPUsername.Text = "vk"
                     F.txtFTPPassword.Text = Password
                     CType(F.Controls.Find(Pulsante, True)(0), Button).PerformClick()
                     Avvisi = F.txtWarnings.Text
                     F.Close()
                 End Sub)
        Return Avvisi
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        VKTV = Vecchio
        Host.Run(Sub() Host.Main.txtDestinazione.Text = Cartella)
    End Sub

    <Fact>
    Public Sub TheSgfOnTheServerHoldsTheMovesOfTheAnalysis()
        ' Publish on, then a video analysed from the program's start; tmrVKTV uploads 4 s after each move.
        Dim M As frmMain = Host.Main
        Dim Video As String = AnalysisTests.Video(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, {"E5", "E4", "D4"})
        Imposta("vk", "cmdOK")
        Host.Run(Sub()
                     M.Show()
                     M.txtFile.Text = Video
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        AnalysisTests.Aspetta(Function() M.cmdElabora.Enabled, 120)
        Host.Run(Sub() M.cmdElabora.PerformClick())
        Dim Copia As String = Path.Combine(Environment.GetEnvironmentVariable("VKFTP_DIR"), VKTV.GameID & ".sgf")
        AnalysisTests.Aspetta(Function() File.Exists(Copia) AndAlso File.ReadAllText(Copia).Contains(";B[ee];W[ef];B[df]"), 300)
        Host.Run(Sub() Host.Chiama("cmdArresta_MouseDown", M.cmdArresta, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        AnalysisTests.Aspetta(Function() M.lblStatus.Text = "Processing completed.", 60)
        Directory.Delete(Path.GetDirectoryName(Video), True)
    End Sub

    <Fact>
    Public Sub CheckFtpWithAWrongPasswordShowsTheServersRefusal()
        Assert.Contains("530 Authentication failed.", Imposta("wrong", "cmdFTPCheck"))
    End Sub

End Class
