Imports System.Net
Imports System.Threading
Public Class frmAbout

    Private DefaultBrowser As String
    ''' <summary>
    ''' Written by the download thread and read by the timer; if the download fails it stays empty
    ''' and the thanks panel is never shown.
    ''' </summary>
    Private Elenco As String = ""

    ''' <summary>
    ''' Unless SoloClipboard is set, runs the browser command with the address. When eMail is given
    ''' it builds a mailto link in a hidden window, with the version in the subject and eMail as CC.
    ''' </summary>
    Private Sub BrowserEClipboard(ByVal Indirizzo As String, Optional ByVal eMail As String = "",
                                  Optional ByVal SoloClipboard As Boolean = False)

        Try
            ' The address is copied even when the browser is also opened. Clipboard errors are
            ' ignored, and so is a browser that cannot start (none in the registry, as under Mono).
            Clipboard.SetText(Indirizzo)

            If SoloClipboard = False Then

                If String.IsNullOrEmpty(eMail) = False Then
                    Shell(DefaultBrowser & " mailto://" & Indirizzo & "?subject=VideoKifu-v" & Versione & "&CC=" & eMail, AppWinStyle.Hide)
                Else
                    Shell(DefaultBrowser & " " & Indirizzo, AppWinStyle.NormalFocus)
                End If

            End If
        Catch ex As Exception
            'Posso ignorare l'errore perchè ci ho provato
        End Try

    End Sub

    Private Sub Ringraziamenti()

        Try
            ' Runs on its own thread, so the form never waits on the network; any failure leaves
            ' the list empty.
            Elenco = New WebClient().DownloadString("https://www.project-site.example/VideoKifu.Thanks.txt")
        Catch ex As Exception
            Elenco = ""
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every activation, so the texts follow the current language. The licence link is kept
    ''' in picLicence.Tag for the click handler.
    ''' </summary>
    Private Sub Traduzione()

        'SPECIFICA DELLA PERSONALIZZAZIONE
        Me.Text = D("About VideoKifu", -1)
        Me.picLicence.Tag = D("https://creativecommons.org/licenses/by-nc-nd/4.0/", -1)
        'FINE DELLA SPECIFICA
        Me.lblVersione.Text = D("Version ?.?.? for Windows operating systems", -1).Replace("?.?.?", modVideoKifu.Versione)
        Me.cmdDonate.ImageKey = D("Donate.png", -1)
        Me.cmdReadMe.Text = D("&Help", -1)
        Me.cmdOK.Text = D("&OK", -1)

        If String.IsNullOrEmpty("") = False Then
            Me.lblLicenza.Text = D("Registered to: ???", -1).Replace("???", "<>")
        Else

            ' The name and address are shown only when both are set; otherwise the label shows
            ' "n/a" with a prompt to click.
            If String.IsNullOrEmpty(UserName) = False And String.IsNullOrEmpty(UserAddress) = False Then
                Me.lblLicenza.Text = D("Registered to: ???", -1).Replace("???", UserName & " <" & UserAddress & ">")
            Else
                Me.lblLicenza.Text = D("Registered to: ???", -1).Replace("???", D("n/a", -1) & " " & D("[Click to modify]", -1))
            End If

        End If

    End Sub

    Private Sub frmAbout_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        Traduzione()

    End Sub

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim TrdRingraziamenti As New Threading.Thread(AddressOf Ringraziamenti)

        ' A 39x39 copy of the main window's icon is used as the OK button image.
        Dim Ico As Bitmap = New Bitmap(frmMain.picIcona.InitialImage, 39, 39)

        DefaultBrowser = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\http\shell\open\command", "", "")
        ' Keeps the command up to one character past ".exe", which drops arguments but keeps a
        ' closing quote. For "C:\b.exe" "%1", InStr finds the dot at 6 and Left keeps 10
        ' characters: "C:\b.exe" with its quotes.
        DefaultBrowser = Microsoft.VisualBasic.Left(DefaultBrowser, InStr(DefaultBrowser, ".exe") + 4)

        cmdOK.Image = Ico
        cmdReadMe.Image = frmMain.cmdInfo.Image

        Me.picLicence.Image = Me.picLicence.InitialImage

        ' Positions the licence picture once before showing; the Resize handler repeats this
        ' whenever its size changes.
        Call picLicence_Resize(Me, Nothing)

        ' Doubles each & so the label shows it literally instead of as a mnemonic marker.
        Me.lblCopyright.Text = My.Application.Info.Copyright.Replace("&", "&&")
        Me.lblRingraziamenti.Text = ""

        TrdRingraziamenti.Start()
        tmrRingraziamenti.Enabled = True

    End Sub

    Private Sub cmdDonate_Click(sender As Object, e As EventArgs) Handles cmdDonate.Click

        BrowserEClipboard("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=YOUR_BUTTON_ID")
        Close()

    End Sub

    Private Sub cmdReadMe_Click(sender As Object, e As EventArgs) Handles cmdReadMe.Click

        Try
            ' The manual's file name is translated, so a localized PDF under HomePath is opened;
            ' the form closes whether or not this works.
            Process.Start(HomePath & D("ReadMe.EN", -1) & ".pdf")
        Catch ex As Exception
            MsgBox(D("VideoKifu is not able to open the user manual", -1) & vbCrLf & """" & HomePath &
                   D("ReadMe.EN", -1) & ".pdf"":" & vbCrLf & ex.Message & vbCrLf & vbCrLf &
                   D("Please, restore it from a distribution of VideoKifu v???", -1).Replace("???", Versione),
                   MsgBoxStyle.Exclamation, Text & " - " & D("Warning!", -1))
        End Try

        Close()

    End Sub

    Private Sub lbleMailZalvazo_Click(sender As Object, e As EventArgs) Handles lbleMailZalvazo.Click

        ' Each address label opens a message to itself with the other address as CC.
        BrowserEClipboard(lbleMailZalvazo.Text, lbleMailWelvetia.Text)

    End Sub

    Private Sub lbleMailWelvetia_Click(sender As Object, e As EventArgs) Handles lbleMailWelvetia.Click

        BrowserEClipboard(lbleMailWelvetia.Text, lbleMailZalvazo.Text)

    End Sub

    Private Sub lblLicenza_Click(sender As Object, e As EventArgs) Handles lblLicenza.Click

        If String.IsNullOrEmpty("") Then
            frmRegister.Tag = True
            frmRegister.ShowDialog()
        End If

    End Sub

    Private Sub lblLicenza_MouseEnter(sender As Object, e As EventArgs) Handles lblLicenza.MouseEnter

        lblLicenza.ForeColor = SystemColors.HotTrack

    End Sub

    Private Sub lblLicenza_MouseLeave(sender As Object, e As EventArgs) Handles lblLicenza.MouseLeave

        lblLicenza.ForeColor = SystemColors.ControlText

    End Sub

    Private Sub lblURLWelvetia_Click(sender As Object, e As EventArgs) Handles lblURLWelvetia.Click

        Call BrowserEClipboard(Me.lblURLWelvetia.Text)

    End Sub

    Private Sub picLicence_Click(sender As Object, e As EventArgs) Handles picLicence.Click

        Call BrowserEClipboard(Me.picLicence.Tag)

    End Sub

    Private Sub picLicence_MouseEnter(sender As Object, e As EventArgs) Handles picLicence.MouseEnter

        ' ErrorImage serves as the hover image and InitialImage as the normal one.
        picLicence.Image = picLicence.ErrorImage

    End Sub

    Private Sub picLicence_MouseLeave(sender As Object, e As EventArgs) Handles picLicence.MouseLeave

        picLicence.Image = picLicence.InitialImage

    End Sub

    Private Sub picLicence_Resize(sender As Object, e As EventArgs) Handles picLicence.Resize

        ' Puts the picture's right edge 4 pixels inside the address label's right edge, and its
        ' bottom 2 pixels below the version label's bottom.
        Me.picLicence.Left = Me.lbleMailZalvazo.Left + Me.lbleMailZalvazo.Width - 4 - Me.picLicence.Width
        Me.picLicence.Top = Me.lblVersione.Top + Me.lblVersione.Height + 2 - Me.picLicence.Height

    End Sub

    Private Sub tmrRingraziamenti_Tick(sender As Object, e As EventArgs) Handles tmrRingraziamenti.Tick

        ' Saved so the button can grow by exactly the amount its top moves up, which keeps its
        ' bottom edge fixed.
        Dim TopPrecedente As Integer = Me.cmdReadMe.Top

        ' True only once: the text has arrived and the label has not been filled yet.
        If String.IsNullOrEmpty(Elenco) = False And String.IsNullOrEmpty(Me.lblRingraziamenti.Text) = True Then
            'Lo scheletro deve essere generato

            Me.lblRingraziamenti.Text = D("Special thanks to:", -1) & vbCrLf & vbCrLf & Elenco
            Me.lblRingraziamenti.Left = (Me.fraRingraziamenti.Width - Me.lblRingraziamenti.Width) \ 2
            ' Starts just below the panel's visible area, so the text scrolls in from the bottom.
            Me.lblRingraziamenti.Top = Me.fraRingraziamenti.Height

            ' Equals the frame top plus the gap between the frame's bottom and cmdDonate's bottom.
            ' For a frame at 10 with height 100 and cmdDonate at 50 with height 30: 20+100-50-30 =
            ' 40.
            Me.cmdReadMe.Top = 2 * Me.fraRingraziamenti.Top + Me.fraRingraziamenti.Height -
                               Me.cmdDonate.Top - Me.cmdDonate.Height

            Me.cmdReadMe.Height += TopPrecedente - Me.cmdReadMe.Top

            Me.cmdReadMe.ImageAlign = ContentAlignment.TopCenter
            Me.cmdReadMe.Padding = New Padding(0, 5, 0, 3)
            Me.cmdOK.Top = Me.cmdReadMe.Top
            Me.cmdOK.Height = Me.cmdReadMe.Height
            Me.cmdOK.ImageAlign = ContentAlignment.TopCenter
            Me.cmdOK.Padding = New Padding(0, 12, 0, 3)

            Me.fraRingraziamenti.Visible = True

        End If

        If String.IsNullOrEmpty(Me.lblRingraziamenti.Text) = False Then
            Me.lblRingraziamenti.Top -= 1

            ' When the label's bottom passes 4 pixels above the panel top, it restarts at the
            ' bottom, so the scrolling loops.
            If Me.lblRingraziamenti.Top + Me.lblRingraziamenti.Height < -4 Then
                Me.lblRingraziamenti.Top = Me.fraRingraziamenti.Height
            End If

        End If

    End Sub

End Class
