''' <summary>
''' A dialog for viewing and editing the game rules held in Regole. When the form is activated, it
''' assigns Regole to the working set Nuove and sets the option buttons and the name box to match.
''' Every later change to those controls rewrites Nuove, may fill in a preset or custom name, and
''' enables OK only while Nuove differs from Regole. OK stores Nuove into Regole and makes the main
''' form's rules combo select the matching preset; Cancel only closes the form.
''' </summary>
Public Class frmRules

    Private Nuove As Regolamento

    ''' <summary>
    ''' Sets every caption by passing its English text to D; an ampersand marks the following letter
    ''' as the control's access key.
    ''' </summary>
    Private Sub Traduzione()
        Text = D("VideoKifu - Rules Details", -1)
        lblNome.Text = D("&Rules:", -1)
        fraConteggio.Text = D("Scoring &method", -1)
        optTerritorio.Text = D("Territory", -1)
        optArea.Text = D("Area", -1)
        fraSuicidio.Text = D("&Suicide", -1)
        optVietato.Text = D("Forbidden", -1)
        optAmmesso.Text = D("Allowed", -1)
        fraKo.Text = D("&Ko rule", -1)
        optGiapponese.Text = D("Japanese style", -1)
        optSuperPosizionale.Text = D("Positional superko", -1)
        optSuperSituazionale.Text = D("Situational superko", -1)
        optSuperSituazionaleNaturale.Text = D("Natural situational superko", -1)
        optIng.Text = D("Ing", -1)
        optCicloLungo.Text = D("Long cycle", -1)
        optCicloCorto.Text = D("Short cycle", -1)
        optFisso.Text = D("Fixed-ko", -1)
        fraHandicap.Text = D("&Handicap", -1)
        optHoshi.Text = D("Japanese style", -1)
        optLibero.Text = D("Free positioning", -1)
        fraIllecito.Text = D("&Illegal move", -1)
        optSconfitta.Text = D("Forfeits the game", -1)
        optPasso.Text = D("Is regarded as a pass", -1)
        cmdOK.Text = D("&OK", -1)
        cmdAnnulla.Text = D("&Cancel", -1)
    End Sub

    Private Sub frmRules_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The controls are loaded only while Tag holds True. Clearing it stops later activations,
        ' such as returning from another window, from overwriting the user's edits.
        If Tag Then
            Tag = False

            ' Setting the controls below raises their change events, so Regole_Changed runs and
            ' rewrites Nuove from the controls as they are filled.
            Nuove = Regole
            If Regole.ConteggioTerritorio Then
                optTerritorio.Checked = True
            Else
                optArea.Checked = True
            End If
            If Regole.SuicidioAmmesso Then
                optAmmesso.Checked = True
            Else
                optVietato.Checked = True
            End If

            ' If Ko matches none of these cases, no ko option is checked and Nuove keeps the Ko it
            ' got from Regole.
            Select Case Regole.Ko
                Case K_Giapponese
                    optGiapponese.Checked = True
                Case K_SuperPosizionale
                    optSuperPosizionale.Checked = True
                Case K_SuperSituazionale
                    optSuperSituazionale.Checked = True
                Case K_SuperSituazionaleNaturale
                    optSuperSituazionaleNaturale.Checked = True
                Case K_Ing
                    optIng.Checked = True
                Case K_CicloLungo
                    optCicloLungo.Checked = True
                Case K_CicloCorto
                    optCicloCorto.Checked = True
                Case K_Fisso
                    optFisso.Checked = True
            End Select
            ' Hoshi placement is shown only when the rule flag and H.InHoshi are both true;
            ' otherwise free positioning is selected.
            If Regole.HandicapInHoshi And H.InHoshi Then
                optHoshi.Checked = True
            Else
                optLibero.Checked = True
            End If
            If Regole.IllecitoSconfitta Then
                optSconfitta.Checked = True
            Else
                optPasso.Checked = True
            End If

            txtNome.Text = Regole.Nome

            ' The change events raised above may have enabled OK. Disabling it here means the
            ' dialog opens with nothing to apply.
            cmdOK.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The icon keys must exist in frmMain's image list.
    ''' </summary>
    Private Sub frmRules_Load(sender As Object, e As EventArgs) Handles Me.Load
        Traduzione()
        cmdOK.Image = My.Forms.frmMain.imlIcone.Images("OK.png")
        cmdAnnulla.Image = My.Forms.frmMain.imlIcone.Images("Cancel.png")
    End Sub

    Private Sub cmdAnnulla_Click(sender As Object, e As EventArgs) Handles cmdAnnulla.Click
        Close()
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Regole = Nuove
        ' A set that matches no preset becomes the custom one, and the combo shows the matching
        ' preset; passing through -1 makes the combo apply it even when its index stays the same.
        If TipoRegole(Nuove) = R_Personalizzato Then My.Forms.frmMain.RegolePersonalizzate = Nuove
        My.Forms.frmMain.cboRegoleV.SelectedIndex = -1
        My.Forms.frmMain.cboRegoleV.SelectedIndex = TipoRegole(Nuove)
        ' A non-modal dialog also has the main form run RicostruzioneLista before closing.
        If Not Modal Then
            My.Forms.frmMain.RicostruzioneLista()
        End If
        Close()
    End Sub

    Private Sub Regole_Changed(sender As Object, e As EventArgs) Handles txtNome.TextChanged, optTerritorio.CheckedChanged, optArea.CheckedChanged, optAmmesso.CheckedChanged, optVietato.CheckedChanged, optGiapponese.CheckedChanged, optSuperPosizionale.CheckedChanged, optSuperSituazionale.CheckedChanged, optSuperSituazionaleNaturale.CheckedChanged, optIng.CheckedChanged, optCicloLungo.CheckedChanged, optCicloCorto.CheckedChanged, optFisso.CheckedChanged, optHoshi.CheckedChanged, optLibero.CheckedChanged, optSconfitta.CheckedChanged, optPasso.CheckedChanged

        ' Every field is rebuilt from the controls on each event. The name is trimmed here, so
        ' spaces the Leave handler strips later never count as a change.
        Nuove.Nome = Trim(txtNome.Text)
        Nuove.ConteggioTerritorio = optTerritorio.Checked
        Nuove.SuicidioAmmesso = optAmmesso.Checked
        ' Only one option in the group is checked at a time, so at most one of these assignments
        ' applies. If none is checked, Ko keeps its value.
        If optGiapponese.Checked Then Nuove.Ko = K_Giapponese
        If optSuperPosizionale.Checked Then Nuove.Ko = K_SuperPosizionale
        If optSuperSituazionale.Checked Then Nuove.Ko = K_SuperSituazionale
        If optSuperSituazionaleNaturale.Checked Then Nuove.Ko = K_SuperSituazionaleNaturale
        If optIng.Checked Then Nuove.Ko = K_Ing
        If optCicloLungo.Checked Then Nuove.Ko = K_CicloLungo
        If optCicloCorto.Checked Then Nuove.Ko = K_CicloCorto
        If optFisso.Checked Then Nuove.Ko = K_Fisso
        Nuove.HandicapInHoshi = optHoshi.Checked
        Nuove.IllecitoSconfitta = optSconfitta.Checked

        ' Assigning txtNome.Text here raises TextChanged, which re-enters this handler, and that
        ' second pass stores the filled-in name in Nuove. For example, clearing the name of a set
        ' matching the Japanese preset refills it with "Japanese".
        Select Case TipoRegole(Nuove)
            Case R_AGA
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Then
                    txtNome.Text = D("AGA", -1)
                End If
            Case R_Cinese
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Then
                    txtNome.Text = D("Chinese", -1)
                End If
            Case R_Giapponese
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Then
                    txtNome.Text = D("Japanese", -1)
                End If
            Case R_GOE
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Then
                    txtNome.Text = D("GOE", -1)
                End If
            Case R_NZ
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Then
                    txtNome.Text = D("NZ", -1)
                End If
            ' For a set matching none of the five presets, an empty name or a leftover preset name
            ' becomes "Customised". For example, a set named "Japanese" that stops matching any
            ' preset is renamed, so the name no longer claims a preset.
            Case Else
                If String.IsNullOrEmpty(Trim(txtNome.Text)) Or
              txtNome.Text = D("AGA", -1) Or
              txtNome.Text = D("Chinese", -1) Or
              txtNome.Text = D("Japanese", -1) Or
              txtNome.Text = D("GOE", -1) Or
              txtNome.Text = D("NZ", -1) Then
                    txtNome.Text = D("Customised", -1)
                End If
        End Select

        ' OK stays enabled only while at least one field differs from Regole. Undoing every change
        ' disables it again.
        cmdOK.Enabled = Nuove.Nome <> Regole.Nome Or
                        Nuove.ConteggioTerritorio <> Regole.ConteggioTerritorio Or
                        Nuove.SuicidioAmmesso <> Regole.SuicidioAmmesso Or
                        Nuove.Ko <> Regole.Ko Or
                        Nuove.HandicapInHoshi <> Regole.HandicapInHoshi Or
                        Nuove.IllecitoSconfitta <> Regole.IllecitoSconfitta
    End Sub

    ''' <summary>
    ''' Trimming the text raises TextChanged, but Nome was already stored trimmed, so the enabled
    ''' state of OK does not change.
    ''' </summary>
    Private Sub txtNome_Leave(sender As Object, e As EventArgs) Handles txtNome.Leave
        txtNome.Text = Trim(txtNome.Text)
    End Sub

End Class
