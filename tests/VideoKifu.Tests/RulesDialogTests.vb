Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Checks that the rules dialog, the preset combo cboRegoleV and the shared Regole agree with each
''' other. Each test saves the combo index (and the custom set, where changed), then restores them
''' on the form's thread before any assertion, so a failure leaves the form as it was. The first
''' test opens the modal dialog without waiting and polls the open forms until it is visible. The
''' second test saves a custom set through the INI and reads it back, and the third steps through
''' the presets and switches language.
''' </summary>
Public Class RulesDialogTests

    <Fact>
    Public Sub RulesSetInTheDialogReachRegoleAndTheComboShowsTheirPreset()
        Dim M As VideoKifu.frmMain = Host.Main
        Dim R As VideoKifu.frmRules = Nothing
        Dim Indice, Dopo As Integer, Mostrate As Boolean, Scelte As VideoKifu.Regolamento = Nothing
        Host.Run(Sub()
                     Indice = M.cboRegoleV.SelectedIndex
                     ' Preset 2 is chosen so the dialog opens on known options, the territory,
                     ' Japanese ko and loss buttons checked below.
                     M.cboRegoleV.SelectedIndex = 2
                 End Sub)
        ' The Game details button shows the dialog modally, so it runs on the form's thread
        ' while the test waits for the dialog.
        M.BeginInvoke(New Action(Sub() Host.Chiama("cmdRegole_Click", M.cmdRegole, EventArgs.Empty)))
        ' Polls up to 100 × 100 ms for a visible frmRules, each time on the form's thread, where
        ' OpenForms is kept.
        For i As Integer = 1 To 100
            Thread.Sleep(100)
            Host.Run(Sub() R = Application.OpenForms.OfType(Of VideoKifu.frmRules)().FirstOrDefault(Function(f) f.Visible))
            If R IsNot Nothing Then Exit For
        Next
        Host.Run(Sub()
                     ' The window manager may activate the dialog later than this, so the test does it now.
                     GetType(Form).GetMethod("OnActivated", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(R, {EventArgs.Empty})
                     Mostrate = R.optTerritorio.Checked And R.optGiapponese.Checked And R.optSconfitta.Checked
                     ' This combination must be recognised as the Chinese preset: the rules get
                     ' the name "Chinese" with positional superko, and the combo moves to
                     ' R_Cinese.
                     R.optArea.Checked = True
                     R.optSuperPosizionale.Checked = True
                     R.optLibero.Checked = True
                     R.optPasso.Checked = True
                     R.cmdOK.PerformClick()
                 End Sub)
        Host.Run(Sub()
                     Scelte = VideoKifu.Regole
                     Dopo = M.cboRegoleV.SelectedIndex
                     M.cboRegoleV.SelectedIndex = Indice
                 End Sub)
        Assert.True(Mostrate)
        Assert.Equal(New VideoKifu.Regolamento With {.Nome = "Chinese", .Ko = VideoKifu.K_SuperPosizionale}, Scelte)
        Assert.Equal(VideoKifu.R_Cinese, Dopo)
    End Sub

    <Fact>
    Public Sub ACustomSetIsSavedAndReadBackThroughTheIni()
        Dim M As VideoKifu.frmMain = Host.Main
        Dim Ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VideoKifu.ini")
        ' Copia stays Nothing when there was no INI, and then the file written here is deleted
        ' instead.
        Dim Copia As Byte() = If(File.Exists(Ini), File.ReadAllBytes(Ini), Nothing)
        Dim Club As New VideoKifu.Regolamento With {.Nome = "Club", .SuicidioAmmesso = True, .Ko = VideoKifu.K_CicloCorto, .IllecitoSconfitta = True}
        Dim Prima As VideoKifu.Regolamento, Letto As VideoKifu.Regolamento = Nothing, Indice, Dopo As Integer
        Host.Run(Sub()
                     Prima = M.RegolePersonalizzate
                     Indice = M.cboRegoleV.SelectedIndex
                     M.RegolePersonalizzate = Club
                     ' Index 5 is the custom set; after LoadINI the combo must come back to 5.
                     M.cboRegoleV.SelectedIndex = 5
                     Host.Chiama("SaveINI")
                     ' Both the rules and the combo are changed before LoadINI, so matching values
                     ' can only come from the file.
                     M.RegolePersonalizzate = Prima
                     M.cboRegoleV.SelectedIndex = 2
                     Host.Chiama("LoadINI")
                     Letto = VideoKifu.Regole
                     Dopo = M.cboRegoleV.SelectedIndex
                     M.RegolePersonalizzate = Prima
                     M.cboRegoleV.SelectedIndex = Indice
                 End Sub)
        If Copia Is Nothing Then File.Delete(Ini) Else File.WriteAllBytes(Ini, Copia)
        Assert.Equal(5, Dopo)
        Assert.Equal(Club, Letto)
    End Sub

    <Fact>
    Public Sub EachPresetIsTheOneTipoRegoleNamesAndALanguageSwitchKeepsIt()
        Dim M As VideoKifu.frmMain = Host.Main
        Dim Tipi As New List(Of Integer), Indice, InItaliano As Integer
        Host.Run(Sub()
                     Indice = M.cboRegoleV.SelectedIndex
                     ' Going from 4 down to 0, TipoRegole must return each selected index in turn,
                     ' giving {4, 3, 2, 1, 0}.
                     For i As Integer = 4 To 0 Step -1
                         M.cboRegoleV.SelectedIndex = i
                         Tipi.Add(VideoKifu.TipoRegole(VideoKifu.Regole))
                     Next
                     ' The loop ended on index 0, and after the language switch the combo must
                     ' still show R_AGA.
                     M.optIT.Checked = True
                     InItaliano = M.cboRegoleV.SelectedIndex
                     ' English is chosen again before the saved index is restored, so the restore
                     ' happens in the test's starting language.
                     M.optEN.Checked = True
                     M.cboRegoleV.SelectedIndex = Indice
                 End Sub)
        Assert.Equal({4, 3, 2, 1, 0}, Tipi.ToArray())
        Assert.Equal(VideoKifu.R_AGA, InItaliano)
    End Sub

End Class
