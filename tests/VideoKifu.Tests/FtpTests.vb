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
        Host.Chiama("ResetGlobale")
        VKTV = Vecchio
        Host.Run(Sub() Host.Main.txtDestinazione.Text = Cartella)
    End Sub

    <Fact>
    Public Sub TheSgfOnTheServerHoldsTheMoveJustPlayed()
        Dim M As frmMain = Host.Main
        Imposta("vk", "cmdOK")
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     ' A new game is named as cmdElabora_Click names it.
                     VKTV.GameID = Format(Now, "yyyy-MM-dd HH.mm.ss")
                     M.DG = 9
                     M.DG1 = 8
                     Host.Chiama("InizializzaMiniMediGoban")
                     Host.Chiama("MossaOK", M.Go2XY(" E5"), 0, False, 0, False, False, True)
                 End Sub)
        ' tmrVKTV uploads 4 s after the move, on a thread of its own.
        Dim Copia As String = Path.Combine(Environment.GetEnvironmentVariable("VKFTP_DIR"), VKTV.GameID & ".sgf")
        For i As Integer = 1 To 60
            Thread.Sleep(250)
            If File.Exists(Copia) AndAlso File.ReadAllText(Copia).Contains(";B[ee]") Then Exit For
        Next
        Assert.Contains(";B[ee]", File.ReadAllText(Copia))
    End Sub

    <Fact>
    Public Sub CheckFtpWithAWrongPasswordShowsTheServersRefusal()
        Assert.Contains("530 Authentication failed.", Imposta("wrong", "cmdFTPCheck"))
    End Sub

End Class
