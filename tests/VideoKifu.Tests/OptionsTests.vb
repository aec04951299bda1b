Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit
Imports VideoKifu.modVideoKifu

''' <summary>
''' Checks that SaveINI and LoadINI keep every option and the language, that an older settings
''' header is still read, and that a bad registration is refused. Imposta sets the options through
''' the form's controls and a few private fields, and Stato joins them into one string separated by
''' "|" so that a whole round trip is a single comparison. The INI beside the test assembly is read
''' first and written back afterwards, then LoadINI runs again, so the other tests keep the settings
''' they started with. The registration test runs on the form's thread without waiting and closes
''' the modal warning with xdotool.
''' </summary>
Public Class OptionsTests

    Private Shared ReadOnly Ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VideoKifu.ini")

    ''' <summary>Sets every option the INI keeps, the way a user does, through the form's controls.</summary>
    Private Shared Sub Imposta(ByVal M As VideoKifu.frmMain, ByVal A As Boolean, ByVal n As Integer, ByVal s As String)
        ' A chooses Italian and every checkbox at once, so two calls with different A change all
        ' of them.
        If A Then M.optIT.Checked = True Else M.optEN.Checked = True
        M.chkTooltips.Checked = A : M.chkMostraFotogramma.Checked = A : M.chkDecorazioni.Checked = A : M.chkRettifica.Checked = A
        M.chkBeep.Checked = A : M.chkMassimizza.Checked = A : M.chkKifu.Checked = A
        ' n drives the indexes and numbers; n = 2 gives width 20, DPI 200, and below komi "2.5"
        ' and time 120.
        M.cboFPS.SelectedIndex = n : M.cboLarghezza.SelectedIndex = n : M.txtLarghezza.Text = 10 * n : M.txtDPI.Text = 100 * n
        M.txtEvento.Text = s : M.txtLuogo.Text = s : M.cboKomi.Text = n & ".5" : M.txtTempo.Text = 60 * n : M.txtByoyomi.Text = s
        For Each c As String In {"LiveIP", "LiveForm"}
            ' LiveIP and LiveForm are private fields, set through reflection because no control
            ' holds them.
            GetType(VideoKifu.frmMain).GetField(c, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(M, s)
        Next
        M.WCD.Clipping = New Size(n, n) : M.WCD.Offset = New Point(n, n)
        VKTV.FTPPassword = s
    End Sub

    Private Shared Function Stato(ByVal M As VideoKifu.frmMain) As String
        ' The two labels are included because their text follows the language, such as "Fattore
        ' (%):" in Italian.
        Return String.Join("|", L, M.optIT.Checked, M.lblFattore.Text, M.lblSoglia.Text, M.chkTooltips.Checked, M.chkMostraFotogramma.Checked,
            M.chkDecorazioni.Checked, M.chkRettifica.Checked, M.chkBeep.Checked, M.chkMassimizza.Checked, M.chkKifu.Checked, M.cboFPS.SelectedIndex,
            Host.Campo("VFPindex"), M.cboLarghezza.SelectedIndex, M.txtLarghezza.Text, M.txtDPI.Text, M.txtEvento.Text, M.txtLuogo.Text, M.cboKomi.Text,
            M.txtTempo.Text, M.txtByoyomi.Text, Host.Campo("LiveIP"), Host.Campo("LiveForm"), M.WCD.Clipping, M.WCD.Offset, VKTV.FTPPassword)
    End Function

    <Fact>
    Public Sub OptionsAndLanguageAreKeptAcrossSaveINIAndLoadINI()
        Dim M As VideoKifu.frmMain = Host.Main
        Dim Prima As String = File.ReadAllText(Ini)
        Dim Salvato As String = "", Cambiato As String = "", Letto As String = ""
        Host.Run(Sub()
                     ' The euro sign checks that non-ASCII text survives the file's encoding.
                     Imposta(M, True, 2, "Torneo €")
                     M.SaveINI()
                     Salvato = Stato(M)
                     Imposta(M, False, 1, "x")
                     ' As at a start, no language is chosen yet when LoadINI picks one.
                     M.optEN.Checked = False
                     Cambiato = Stato(M)
                     ' Run is already on the form's thread, and Invoke from the owning thread runs
                     ' the call at once.
                     Host.Chiama("LoadINI")
                     Letto = Stato(M)
                 End Sub)
        ' The written file is kept before the original is put back, for the password check below.
        Dim Scritto As String = File.ReadAllText(Ini)
        File.WriteAllText(Ini, Prima)
        Host.Chiama("LoadINI")
        Assert.StartsWith("1|True|Fattore (%):|Soglia (livelli):|True|", Salvato)
        ' This proves the second Imposta changed what Stato sees, so the equality after LoadINI
        ' means something.
        Assert.NotEqual(Salvato, Cambiato)
        Assert.Equal(Salvato, Letto)
        ' The FTP password is kept encrypted.
        Assert.DoesNotContain("FTPPassword=Torneo", Scritto)
    End Sub

    <Fact>
    Public Sub ASettingsFileOfVersion155IsReadLineByLine()
        ' Version 1.5.5 wrote its settings in the order of today's.
        Dim M As VideoKifu.frmMain = Host.Main
        Dim Prima As String = File.ReadAllText(Ini)
        Dim Salvato As String = "", Letto As String = ""
        Host.Run(Sub()
                     Imposta(M, False, 2, "Torneo")
                     M.SaveINI()
                     Salvato = Stato(M)
                     ' Rewrites the header's version, up to the first space, to v1.5.5, so that
                     ' LoadINI takes the older reading path.
                     File.WriteAllText(Ini, System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(Ini), "^\[VideoKifu v[^ ]*", "[VideoKifu v1.5.5"))
                     Imposta(M, False, 1, "x")
                     Host.Chiama("LoadINI")
                     Letto = Stato(M)
                 End Sub)
        File.WriteAllText(Ini, Prima)
        Host.Chiama("LoadINI")
        Assert.Equal(Salvato, Letto)
    End Sub

    <Fact>
    Public Sub AnInvalidRegistrationIsRefusedAndTheProgramStaysInDemo()
        Dim M As VideoKifu.frmMain = Host.Main
        ' BeginInvoke, because the warning is modal and would block Invoke until closed, while
        ' this thread must stay free to close it.
        Dim Fatto As IAsyncResult = M.BeginInvoke(
            Sub()
                Dim R As VideoKifu.frmRegister = VideoKifu.My.MyProject.Forms.frmRegister
                R.txtName.Text = "Mario Rossi" : R.txtAddress.Text = "mario@example.org" : R.txtPassword.Text = "QUJDREVGR0g="
                GetType(VideoKifu.frmRegister).GetMethod("cmdOK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(R, {R, EventArgs.Empty})
            End Sub)
        ' The refusal is a warning box, which the user closes.
        Dim Box As String = ""
        ' Looks for the box by its title for up to 40 × 250 ms, that is 10 seconds.
        For i As Integer = 1 To 40
            Thread.Sleep(250)
            Box = StartTests.Esegui("xdotool", "search --name ""Paul Smith & John Brown""")
            If Box <> "" Then Exit For
        Next
        Dim Titolo As String = StartTests.Esegui("xdotool", "getwindowname " & Box)
        ' Pressed on the focused box, not sent to it: a release sent after the box had gone was
        ' lost, and with a window manager Mono then closed the next message boxes at once.
        StartTests.Esegui("xdotool", "windowactivate --sync " & Box & " key Return")
        ' The queued call only returns once the box is closed, so this confirms the key closed it.
        Assert.True(Fatto.AsyncWaitHandle.WaitOne(10000))
        Assert.EndsWith("Warning!", Titolo)
        ' A refused registration leaves UserName empty and Versione ending in "demo".
        Assert.Equal("", UserName)
        Assert.EndsWith("demo", Versione)
    End Sub

End Class
