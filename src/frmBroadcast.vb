''' <summary>
''' Edits the broadcast settings for OGS and FTP publishing in the Settings field, while the shared
''' VKTV keeps the settings in force until OK is pressed. On the first activation after Tag is set,
''' it fills the controls with Ignore raised, so their change handlers stay quiet, and then replays
''' those handlers once. Each later edit goes through vktv_Changed, which copies the controls into
''' Settings and enables OK only while Settings differs from VKTV. The FTP buttons either test the
''' connection with a round-trip file or upload the current position. OK adopts Settings, deletes a
''' remote file left under a changed alias and saves again.
''' </summary>
Public Class frmBroadcast

    ''' <summary>
    ''' When True, the change handlers do nothing; it is raised only while the controls are loaded
    ''' from Settings.
    ''' </summary>
    Private Ignore As Boolean = False
    Private Settings As VideoKifuTV

    ''' <summary>
    ''' Writes a small local text file, uploads it, downloads it back, then deletes the remote and
    ''' local copies. Returns True only when the download reports "OK" and its content equals the
    ''' written text; any exception puts its message in the warnings box and returns False.
    ''' </summary>
    Private Function CheckFTP() As Boolean

        ' Element 0 receives the FTPget status and element 1 the downloaded text.
        Dim ftpres(1) As String

        ' Earlier warnings are kept, separated from the test output by a blank line.
        If Not String.IsNullOrEmpty(txtWarnings.Text) Then txtWarnings.Text &= vbNewLine & vbNewLine
        ' DoEvents lets the box repaint before the blocking transfers start.
        Me.txtWarnings.Text &= D("Testing FTP connection...", -1) & vbNewLine : Application.DoEvents()

        Try
            Dim nomefile As String = frmMain.NomeFileCompleto(".Test.txt", True)
            Dim swText As IO.StreamWriter = IO.File.CreateText(nomefile)
            swText.Write("VideoKifu by Luca Bianchi & Paolo Verdi")
            swText.Flush()
            swText.Close()

            FTPput(nomefile, System.IO.Path.GetFileName(nomefile), False, Settings)
            ftpres = FTPget(System.IO.Path.GetFileName(nomefile), False, Settings)
            FTPdel(System.IO.Path.GetFileName(nomefile), Settings)

            IO.File.Delete(nomefile)
        Catch ex As Exception
            txtWarnings.Text &= ex.Message : Return False
        End Try

        ' Reached only when no exception occurred, so ftpres holds the FTPget result.
        If ftpres(0) = "OK" Then
            If ftpres(1) = "VideoKifu by Luca Bianchi & Paolo Verdi" Then txtWarnings.Text &= D("&OK", -1).Replace("&", "") : Return True _
            Else txtWarnings.Text &= D("A test file was sent to ""???"" and later it was retrieved, obtaining a different file.", -1).Replace("???", Settings.FTPDestination) : Return False
        Else txtWarnings.Text &= ftpres(0) & vbNewLine : Return False
        End If

    End Function

    Private Sub Traduzione()

        Me.Text = D("VideoKifu - Manage broadcast", -1)
        chkOGS.Text = D("Publish the game on O&GS", -1)
        lblOGS.Text = D("Live broadcasts will be displayed in the ""Active Games"" list of " & VKTV.OGSWhiteUsername & " and " & VKTV.OGSBlackUsername & " OGS accounts. Completed games are stored in their respective ""Game History"".", -1)
        lblOGS.Links.Clear()
        ' Each link covers the username where it occurs in the label text, so both names must
        ' appear in the text returned by D.
        Dim linkStart As Integer = lblOGS.Text.IndexOf(VKTV.OGSWhiteUsername)
        lblOGS.Links.Add(linkStart, VKTV.OGSWhiteUsername.Length, "https://online-go.com/player/1000001/")
        linkStart = lblOGS.Text.IndexOf(VKTV.OGSBlackUsername)
        lblOGS.Links.Add(linkStart, VKTV.OGSBlackUsername.Length, "https://online-go.com/player/1000002/")

        chkFTP.Text = D("Publish the game on &FTP server", -1)
        lblFTPDestination.Text = D("Remote destination path:", -1)
        lblFTPUsername.Text = D("Username:", -1)
        lblFTPPassword.Text = D("Password:", -1)
        chkFTPPassword.Text = D("&Show", -1).Replace("&", "")
        lblFTPAlias.Text = D("Alias:", -1)
        cmdFTPCheck.Text = D("Check FTP Settings", -1)
        cmdFTPSendGame.Text = D("&Publish current position", -1)
        lblWarnings.Text = D("Warnings:", -1) : txtWarnings.Text = ""

        cmdOK.Text = D("&OK", -1) : cmdCancel.Text = D("&Cancel", -1)

    End Sub

    ''' <summary>
    ''' The body runs only when Tag is truthy and clears it at once, so later activations leave the
    ''' user's edits untouched.
    ''' </summary>
    Private Sub frmBroadcast_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        If Me.Tag Then
            Me.Tag = False

            Traduzione()

            Settings = VKTV

            ' The assignments below raise change events; Ignore stops those handlers from writing
            ' back to Settings or the warnings while the form is only partly filled.
            Ignore = True
            chkOGS.Checked = Settings.OGSEnabled
            chkFTP.Checked = Settings.FTPEnabled
            txtFTPAlias.Text = Settings.FTPAlias
            txtFTPDestination.Text = Settings.FTPDestination
            txtFTPUsername.Text = Settings.FTPUsername
            txtFTPPassword.Text = Settings.FTPPassword
            Ignore = False
            ' The replay order matters: the FTP warnings come first, then the enabled states, then
            ' the OGS notes, which replace the FTP warnings when OGS is checked.
            chkFTP_CheckedChanged(Me, System.EventArgs.Empty)
            vktv_Changed(Me, System.EventArgs.Empty)
            chkOGS_CheckedChanged(Me, System.EventArgs.Empty)

            ' Disabled after the replay, because vktv_Changed may have enabled it before anything
            ' was edited.
            cmdOK.Enabled = False
        End If

    End Sub

    Private Sub frmBroadcast_Load(sender As Object, e As EventArgs) Handles Me.Load

        cmdOK.Image = frmMain.imlIcone.Images("OK.png")
        cmdCancel.Image = frmMain.imlIcone.Images("Cancel.png")

    End Sub

    ''' <summary>
    ''' Rebuilds the FTP warnings; it is also called when OGS is unchecked and whenever the alias
    ''' changes. With FTP unchecked, the box ends up holding just a line break.
    ''' </summary>
    Private Sub chkFTP_CheckedChanged(sender As Object, e As EventArgs) Handles chkFTP.CheckedChanged

        Dim alias_ As String = "anonymous"

        If Not Ignore Then

            Me.txtWarnings.Text = ""

            If chkFTP.Checked Then
                If Not String.IsNullOrEmpty(txtFTPAlias.Text) Then alias_ = txtFTPAlias.Text

                ' For the preset destination and credentials, the message names the alias section;
                ' any other account starts with an empty box.
                If txtFTPDestination.Text = "ftp://ftp.kifu-archive.example/" AndAlso txtFTPPassword.Text = "<FTP_PASSWORD>" AndAlso
                   txtFTPUsername.Text = "<FTP_USERNAME>" Then Me.txtWarnings.Text = D("Games will be streamed and stored in ""$$$"" section of:" + vbNewLine +
                                                                                          "https://kifu-archive.example/", -1).Replace("$$$", alias_) _
                Else Me.txtWarnings.Text = ""

                If Not (txtFTPDestination.Text.StartsWith("ftp://") And txtFTPDestination.Text.EndsWith("/") And Len(txtFTPDestination.Text) >= 11 And Not String.IsNullOrEmpty(txtFTPUsername.Text)) Then
                    txtWarnings.Text &= D("Please, enter complete credentials of your FTP account.", -1) & vbNewLine & vbNewLine : Beep()
                End If
            End If
            ' Normalises the end to exactly one line break: a text ending in two loses one, and
            ' any text, even an empty one, gets one appended if it is missing.
            If Me.txtWarnings.Text.EndsWith(vbNewLine & vbNewLine) Then Me.txtWarnings.Text = Strings.Left(Me.txtWarnings.Text, Len(Me.txtWarnings.Text) - Len(vbNewLine))
            If Not Me.txtWarnings.Text.EndsWith(vbNewLine) Then Me.txtWarnings.Text &= vbNewLine
        End If

    End Sub

    Private Sub chkOGS_CheckedChanged(sender As Object, e As EventArgs) Handles chkOGS.CheckedChanged

        If Not Ignore Then
            ' Checking OGS replaces the warnings with the OGS notes; unchecking rebuilds the FTP
            ' warnings instead.
            If chkOGS.Checked Then Me.txtWarnings.Text = D("Notes and restrictions." & vbNewLine &
                                                           "1. When VideoKifu is closed, the game will be ended as a resignation, regardless of the actual result." & vbNewLine &
                                                           "2. If filled in, the fields under ""Game details"" will be sent as chat messages." & vbNewLine &
                                                           "3. In case of ""Customised"" (unsupported) rules, the default ""Japanese"" ones will be set." & vbNewLine &
                                                           "4. Handicap is not supported: any handicap stone will be simulated with " & VKTV.OGSWhiteUsername & "'s Passes.", -1) _
                                         Else chkFTP_CheckedChanged(Me, System.EventArgs.Empty)
        End If

    End Sub

    Private Sub chkFTPPassword_CheckedChanged(sender As Object, e As EventArgs) Handles chkFTPPassword.CheckedChanged

        ' Converting an empty string to Char gives the null character, which turns masking off.
        If Me.chkFTPPassword.Checked Then Me.txtFTPPassword.PasswordChar = "" Else Me.txtFTPPassword.PasswordChar = "*"

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' The button is disabled and the wait cursor shown during the blocking test. The Boolean
    ''' result is not used here, because CheckFTP writes its outcome into the warnings box.
    ''' </summary>
    Private Sub cmdFTPCheck_Click(sender As Object, e As EventArgs) Handles cmdFTPCheck.Click

        Me.cmdFTPCheck.Enabled = False : Me.Cursor = Cursors.WaitCursor
        txtWarnings.Text = "" : Application.DoEvents()

        CheckFTP()

        Me.Cursor = Cursors.Default : Me.cmdFTPCheck.Enabled = True

    End Sub

    ''' <summary>
    ''' Uploads the current position using the settings being edited: VKTV is swapped for Settings,
    ''' together with the checkbox state and the current GameID, for the save, and then restored.
    ''' </summary>
    Private Sub cmdFTPSendGame_Click(sender As Object, e As EventArgs) Handles cmdFTPSendGame.Click

        Dim Risultato As String
        Dim VKTVtemp As VideoKifuTV = VKTV

        Me.cmdFTPSendGame.Enabled = False : Me.Cursor = Cursors.WaitCursor
        txtWarnings.Text = D("Sending current position...", -1) & vbNewLine : Application.DoEvents()

        ' The move list must have more than one row before anything is sent.
        If frmMain.lstMosse.Rows.Count > 1 Then
            VKTV = Settings : VKTV.FTPEnabled = chkFTP.Checked : VKTV.GameID = VKTVtemp.GameID

            ' The first argument is true when a file was loaded or the status is S_End; any result
            ' other than "OK" is shown as returned.
            Risultato = frmMain.SaveVKTV((frmMain.CaricatoVK Or Status = frmMain.S_End), False)
            If Risultato = "OK" Then txtWarnings.Text &= D("&OK", -1).Replace("&", "") Else txtWarnings.Text &= Risultato

            VKTV = VKTVtemp
        Else
            txtWarnings.Text &= D("No move has been played yet!", -1)
        End If

        Me.Cursor = Cursors.Default : Me.cmdFTPSendGame.Enabled = True

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        ' GameID is kept so that adopting Settings does not change the game identity; the old
        ' alias names the file to remove below.
        Dim GameIDold As String = VKTV.GameID, FTPAliasold As String = VKTV.FTPAlias
        Dim FileRemoto As String

        Me.Cursor = Cursors.WaitCursor

        VKTV = Settings : VKTV.GameID = GameIDold

        frmMain.DisegnaIconaBroadcast()

        If VKTV.FTPEnabled AndAlso frmMain.lstMosse.Rows.Count > 1 Then
            ' When the alias has changed, the file saved under the old name is deleted before
            ' saving again. On the preset destination, the remote name is the old alias in braces,
            ' then a space, then the file name.
            If VKTV.FTPAlias <> FTPAliasold Then
                FileRemoto = System.IO.Path.GetFileName(frmMain.NomeFileCompleto(".sgf", False))
                If VKTV.FTPDestination = "ftp://ftp.kifu-archive.example/" AndAlso Not FTPAliasold = "" Then FileRemoto = "{" & FTPAliasold & "} " & FileRemoto
                FTPdel(FileRemoto, Settings)
            End If
            ' Unlike the send button, this call passes True as the second argument.
            frmMain.SaveVKTV((frmMain.CaricatoVK Or Status = frmMain.S_End), True)
        End If

        ' Runs after VKTV holds the adopted settings and the FTP work is done.
        frmMain.OGSTimersManagement()

        Me.Cursor = Cursors.Default : Me.Close()

    End Sub

    Private Sub lblOGS_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblOGS.LinkClicked

        ' Shell execution lets the system's default handler open the link data.
        Process.Start(New ProcessStartInfo(e.Link.LinkData.ToString()) With {.UseShellExecute = True})

    End Sub

    ''' <summary>
    ''' The alias appears in the preset-destination message, so the FTP warnings are rebuilt as the
    ''' alias is typed.
    ''' </summary>
    Private Sub txtFTPAlias_Changed(sender As Object, e As EventArgs) Handles txtFTPAlias.TextChanged

        Call chkFTP_CheckedChanged(Me, System.EventArgs.Empty)

    End Sub

    Private Sub txtFTPAlias_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFTPAlias.KeyPress

        ' Each typed character is replaced by whatever NoCaratteriVietati returns for it.
        e.KeyChar = frmMain.NoCaratteriVietati(e.KeyChar, True)

    End Sub

    ''' <summary>
    ''' On leaving the box, two exact spellings are replaced and spaces are trimmed. Setting Text
    ''' raises TextChanged, which updates Settings again.
    ''' </summary>
    Private Sub txtFTPAlias_LostFocus(sender As Object, e As EventArgs) Handles txtFTPAlias.LostFocus

        If txtFTPAlias.Text = "anonymous" Then txtFTPAlias.Text = "Anonymous"
        If txtFTPAlias.Text = "&quot;everybody&quot;" Then txtFTPAlias.Text = "''everybody''"
        txtFTPAlias.Text = Trim(txtFTPAlias.Text)

    End Sub

    ''' <summary>
    ''' Shares these TextChanged events with vktv_Changed and clears the warnings, so old test
    ''' results are not shown for changed credentials.
    ''' </summary>
    Private Sub txt_Changed(sender As Object, e As EventArgs) Handles txtFTPPassword.TextChanged, txtFTPDestination.TextChanged, txtFTPUsername.TextChanged

        Me.txtWarnings.Text = ""

    End Sub

    ''' <summary>
    ''' Copies every control into Settings on each change and recomputes the enabled states. OK
    ''' stays enabled only while Settings differs from VKTV, so restoring the original values
    ''' disables it again.
    ''' </summary>
    Private Sub vktv_Changed(sender As Object, e As EventArgs) Handles chkOGS.CheckedChanged, chkFTP.CheckedChanged,
                                                                        txtFTPDestination.TextChanged, txtFTPUsername.TextChanged,
                                                                        txtFTPPassword.TextChanged, txtFTPAlias.TextChanged

        If Not Ignore Then

            Settings.OGSEnabled = chkOGS.Checked
            Settings.FTPEnabled = chkFTP.Checked

            If Not Settings.FTPDestination = txtFTPDestination.Text Then Settings.FTPDestination = txtFTPDestination.Text
            If Not Settings.FTPUsername = txtFTPUsername.Text Then Settings.FTPUsername = txtFTPUsername.Text
            If Not Settings.FTPPassword = txtFTPPassword.Text Then Settings.FTPPassword = txtFTPPassword.Text
            If Not Settings.FTPAlias = txtFTPAlias.Text Then Settings.FTPAlias = txtFTPAlias.Text

            lblOGS.Enabled = chkOGS.Checked : fraFTP.Enabled = chkFTP.Checked
            ' A length above 10 is the same rule as "at least 11" in chkFTP_CheckedChanged; the
            ' send button follows the check button.
            cmdFTPCheck.Enabled = (txtFTPDestination.Text.StartsWith("ftp://") And txtFTPDestination.Text.EndsWith("/") And Len(txtFTPDestination.Text) > 10 And Not String.IsNullOrEmpty(txtFTPUsername.Text))
            cmdFTPSendGame.Enabled = cmdFTPCheck.Enabled

            Me.cmdOK.Enabled = Not Settings.Equals(VKTV)

        End If

    End Sub
End Class
