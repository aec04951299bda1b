Public Class frmRegister

    'Come traduce la form
    Private Sub Traduzione()
        Me.Text = "VideoKifu - " + D("Registration", -1)
        Me.fraRegister.Text = D("Registration data", -1)
        Me.lblName.Text = D("&Name:", -1)
        Me.lblAddress.Text = D("&Address:", -1)
        Me.lblPassword.Text = D("&Password:", -1)
        Me.chkPassword.Text = D("&Show", -1)
        Me.cmdOK.Text = D("&OK", -1)
        Me.cmdAnnulla.Text = D("&Cancel", -1)
    End Sub

    'Quando viene attivata
    Private Sub frmRegister_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'Se è appena stata caricata
        If Me.Tag Then
            ' The designer sets Tag to "False", so the caller must set it to True before showing
            ' the form. Clearing it first means later activations, such as after a message box
            ' closes, do not reload the stored values over the user's edits.
            Me.Tag = False
            'Traduce la form
            Traduzione()
            'Assegna ai controlli i valori correnti
            txtName.Text = UserName
            txtAddress.Text = UserAddress
            ' Each assignment raises txt_TextChanged. Once all three match the stored values, OK
            ' ends up disabled.
            txtPassword.Text = UserPassword
        End If
    End Sub

    'Al caricamento della form
    Private Sub frmRegister_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        cmdOK.Image = frmMain.imlIcone.Images("OK.png")
        cmdAnnulla.Image = frmMain.imlIcone.Images("Cancel.png")
    End Sub

    'Per indicare se la password è visibile o meno
    Private Sub chkPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPassword.CheckedChanged
        If chkPassword.Checked Then
            txtPassword.PasswordChar = ""
        Else
            txtPassword.PasswordChar = "*"
        End If
    End Sub

    'Assegna le variabili
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Se è valida...
        If cmdAnnulla.Enabled Then
            'Prova a decrittare la password utilizzando l'indirizzo e confronta con il nome
            Try
                ' The code is valid only if decrypting it with the address as key gives the name
                ' exactly. Any exception from Decrypt is treated as invalid data.
                If frmMain.Decrypt(txtPassword.Text, txtAddress.Text) = txtName.Text Then
                    'Assegna i nuovi valori e salva nell'INI
                    UserName = txtName.Text
                    UserAddress = txtAddress.Text
                    UserPassword = txtPassword.Text
                    ' The globals are assigned first because SaveINI takes no arguments.
                    frmMain.SaveINI()
                    'Cambia la Versione
                    If Versione.EndsWith("demo") Then
                        ' Drops the last four characters, e.g. "1.2 demo" becomes "1.2 ", keeping
                        ' the space.
                        Versione = Strings.Left(Versione, Len(Versione) - 4)
                    End If
                    'Messaggio di ringraziamento
                    MsgBox(D("VideoKifu is now unrestricted!", -1), MsgBoxStyle.Information, "VideoKifu by Paul Smith & John Brown - " + D("Thanks!", -1))
                Else
                    'Annuncia che la registrazione non è valida
                    MsgBox(D("Sorry, registration data are not valid.", -1), MsgBoxStyle.Exclamation, "VideoKifu by Paul Smith & John Brown - " + D("Warning!", -1))
                End If
            Catch ex As Exception
                'Non fa nulla, ma annuncia che la registrazione non è valida
                MsgBox(D("Sorry, registration data are not valid.", -1), MsgBoxStyle.Exclamation, "VideoKifu by Paul Smith & John Brown - " + D("Warning!", -1))
            End Try
        End If
        'Chiude la form
        Me.Close()
    End Sub

    'Se viene modificato un dato
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress.TextChanged, txtName.TextChanged, txtPassword.TextChanged
        'Controlla che sia stato modificato qualcosa e abilita il tasto OK
        cmdOK.Enabled = txtName.Text <> UserName Or _
                            txtAddress.Text <> UserAddress Or _
                            txtPassword.Text <> UserPassword
    End Sub

End Class
