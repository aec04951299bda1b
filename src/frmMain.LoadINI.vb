' Loads the program settings from VideoKifu.ini in the home folder into the form's controls and
' shared fields, or writes a default file when none exists. The file is read strictly line by
' line, so the statements must consume keys in the exact order the file holds them. Reads of keys
' added in later layouts are gated on the version number parsed from the header line. LoadGood
' tracks whether the file matched the expected layout, and a mismatch or a different version makes
' the method call SaveINI to rewrite the file.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Dichiarazioni"


#End Region

#Region "LOAD INI"

    Private Sub LoadINI()

        Dim VerS As String
        Dim s As String
        Dim LoadGood As Boolean
        Dim LoadGoodVKTV As Boolean

        ' Capture-window state starts from a no-clipping, zero-offset default, which holds if the
        ' file lacks the live-form keys.
        BarraDiStato(D("Data entry and initialisations.", -1), False, False)
        WCD.Clipping = New Size(-1, -1)
        WCD.Offset = New Point(0, 0)
        WCD.WindowName = ""
        ' The rules list is filled only on first use, so calling LoadINI again does not duplicate
        ' its entries.
        If cboRegoleV.Items.Count = 0 Then InizializzaRegoleV(en)
        cboRegoleV.SelectedIndex = R_Giapponese
        ' With no settings file, defaults are applied, with Italian chosen only for an Italian UI
        ' culture, and saved at once so the next start finds a file.
        If Not File.Exists(HomePath & "VideoKifu.ini") Then
            If System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName = "it" Then
                optIT.Checked = True
            Else
                optEN.Checked = True
            End If
            chkMassimizza.Checked = False
            chkKifu.Checked = True
            chkTooltips.Checked = True
            chkDecorazioni.Checked = True
            chkMostraFotogramma.Checked = True
            chkRettifica.Checked = False
            chkBeep.Checked = False
            cboLarghezza.SelectedIndex = 1
            txtLarghezza.Text = "8"
            txtDPI.Text = "300"
            cboFPS.SelectedIndex = Moltiplicatori.Count - 1
            CheckDimensioneKifu()
            UserAddress = ""
            UserName = ""
            UserPassword = ""
            VKTV.FTPAlias = ""
            VKTV.FTPDestination = "ftp://ftp.kifu-archive.example/"
            VKTV.FTPEnabled = False
            VKTV.FTPPassword = "<FTP_PASSWORD>"
            VKTV.FTPUsername = "<FTP_USERNAME>"
            OGSReset(True)
            SaveINI()
            Exit Sub
        End If
        ' From here any runtime error skips the failing statement, so a value that cannot be
        ' converted leaves the earlier default in place.
        On Error Resume Next
        LoadGood = True
        With New StreamReader(HomePath & "VideoKifu.ini")
            LoadGoodVKTV = True
            'Controllo della versione
            s = .ReadLine
            If Not s.StartsWith("[VideoKifu v") Or Not s.EndsWith(" by Luca Bianchi & Paolo Rossi]") Then LoadGood = False
            ' Mid from position 13 drops the 12-character "[VideoKifu v" prefix, leaving the
            ' version text followed by the rest of the header.
            VerS = Mid(s, 13)
            ' The version must be followed by a space after at least five characters; otherwise
            ' the file is marked bad and VerS keeps the whole tail.
            If InStr(VerS, " ") > 5 Then
                VerS = Strings.Left(VerS, InStr(VerS, " ") - 1)
            Else
                LoadGood = False
            End If
            'Lingua
            Select Case VRead(.ReadLine, "Language=", "EN", LoadGood, Integer.MinValue, Integer.MinValue)
                Case "EN" : optEN.Checked = True
                Case "IT" : optIT.Checked = True
                Case Else
                    If System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName = "it" Then
                        optIT.Checked = True
                    Else
                        optEN.Checked = True
                    End If
                    LoadGood = False
            End Select
            ' Version gates skip the ReadLine entirely for older files, which lack these keys, so
            ' later reads stay aligned with the file's lines.
            If VersioneStringToInteger(VerS) > 1005004 Then
                txtByoyomi.Text = VRead(.ReadLine, "LastByoyomi=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                txtEvento.Text = VRead(.ReadLine, "LastEvent=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                LiveIP = VRead(.ReadLine, "LastIPCamera=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                cboKomi.Text = VRead(.ReadLine, "LastKomi=", "", LoadGood, Integer.MinValue, Integer.MinValue)
            End If
            If VersioneStringToInteger(VerS) > 1004001 Then
                LiveForm = VRead(.ReadLine, "LastLiveForm=", "", LoadGood, Integer.MinValue, Integer.MinValue)
            End If
            WCD.WindowName = LiveForm
            If VersioneStringToInteger(VerS) > 1005004 Then
                ' The -1 lower bound lets the "no clipping" value set at the start survive a round
                ' trip.
                WCD.Clipping.Height = VRead(.ReadLine, "LastLiveFormHeight=", -1, LoadGood, -1, Integer.MaxValue)
                WCD.Offset.X = VRead(.ReadLine, "LastLiveFormLeft=", 0, LoadGood, 0, Integer.MaxValue)
                WCD.Offset.Y = VRead(.ReadLine, "LastLiveFormTop=", 0, LoadGood, 0, Integer.MaxValue)
                WCD.Clipping.Width = VRead(.ReadLine, "LastLiveFormWidth=", -1, LoadGood, -1, Integer.MaxValue)
            End If
            ' Older layouts store LastIPCamera after LastLiveForm rather than before LastKomi, so
            ' it is read here only for that version range.
            If VersioneStringToInteger(VerS) > 1000000 And VersioneStringToInteger(VerS) < 1005005 Then
                LiveIP = VRead(.ReadLine, "LastIPCamera=", "", LoadGood, Integer.MinValue, Integer.MinValue)
            End If
            If VersioneStringToInteger(VerS) > 1005004 Then
                txtTempo.Text = VRead(.ReadLine, "LastMainTime=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                txtLuogo.Text = VRead(.ReadLine, "LastPlace=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                ' The custom rule set is read before LastRules may select it.
                s = VRead(.ReadLine, "LastRuleDetails=", "", LoadGood)
                ' Layout: characters 1, 2, 5 and 6 are 0/1 flags, 3-4 the ko value, 7 onward the
                ' name; e.g. "010310Mine" gives no territory count, suicide allowed, Ko 3,
                ' handicap on hoshi, no loss for illegal moves, name "Mine".
                If Len(s) > 6 Then
                    RegolePersonalizzate.ConteggioTerritorio = (Mid(s, 1, 1) = "1")
                    RegolePersonalizzate.SuicidioAmmesso = (Mid(s, 2, 1) = "1")
                    RegolePersonalizzate.Ko = Val(Mid(s, 3, 2))
                    RegolePersonalizzate.HandicapInHoshi = (Mid(s, 5, 1) = "1")
                    RegolePersonalizzate.IllecitoSconfitta = (Mid(s, 6, 1) = "1")
                    RegolePersonalizzate.Nome = Mid(s, 7)
                End If
                ' The custom rules are filled in above so that selecting R_Personalizzato here
                ' already finds them populated.
                cboRegoleV.SelectedIndex = VRead(.ReadLine, "LastRules=", R_Giapponese, LoadGood, R_AGA, R_Personalizzato)
            End If
            chkMassimizza.Checked = VRead(.ReadLine, "Maximise=", False, LoadGood, Integer.MinValue, Integer.MinValue)
            chkBeep.Checked = VRead(.ReadLine, "PlayBeep=", False, LoadGood, Integer.MinValue, Integer.MinValue)
            chkDecorazioni.Checked = VRead(.ReadLine, "ShowCoordinates=", True, LoadGood, Integer.MinValue, Integer.MinValue)
            chkMostraFotogramma.Checked = VRead(.ReadLine, "ShowElaboration=", True, LoadGood, Integer.MinValue, Integer.MinValue)
            chkRettifica.Checked = VRead(.ReadLine, "ShowRectification=", False, LoadGood, Integer.MinValue, Integer.MinValue)
            chkTooltips.Checked = VRead(.ReadLine, "ShowTooltips=", True, LoadGood, Integer.MinValue, Integer.MinValue)
            If VersioneStringToInteger(VerS) > 1005002 Then
                ' The index is clamped to 0 through 2*Moltiplicatori.Count-1; the default Count-1
                ' matches the value used for a new file.
                cboFPS.SelectedIndex = Math.Max(0, Math.Min(VRead(.ReadLine, "VFPindex=", Moltiplicatori.Count - 1, LoadGood, 0, (2 * Moltiplicatori.Count) - 1), (2 * Moltiplicatori.Count) - 1))
            Else
                cboFPS.SelectedIndex = Moltiplicatori.Count - 1
            End If
            ' Files from this narrow version range carry one extra line here, discarded to keep
            ' alignment.
            If VersioneStringToInteger(VerS) > 1005000 AndAlso VersioneStringToInteger(VerS) < 1005003 Then
                .ReadLine()
            End If
            ' Each section ends with an empty line; end of file also passes this test since
            ' ReadLine then returns Nothing.
            If Not String.IsNullOrEmpty(.ReadLine) Then LoadGood = False
            If (.ReadLine <> "[Kifu]") Then LoadGood = False '*** Kifu ***
            chkKifu.Checked = VRead(.ReadLine, "Save=", True, LoadGood, Integer.MinValue, Integer.MinValue)
            Select Case VRead(.ReadLine, "Unit=", "in", LoadGood, Integer.MinValue, Integer.MinValue)
                Case "cm" : cboLarghezza.SelectedIndex = 0
                Case "in" : cboLarghezza.SelectedIndex = 1
                Case "px" : cboLarghezza.SelectedIndex = 2
                Case Else
                    LoadGood = False
                    cboLarghezza.SelectedIndex = 1
            End Select
            txtLarghezza.Text = VRead(.ReadLine, "Width=", "8", LoadGood, Integer.MinValue, Integer.MinValue)
            ' Only the first comma becomes a dot, e.g. "8,5" becomes "8.5".
            If InStr(txtLarghezza.Text, ",") > 0 Then Mid(txtLarghezza.Text, InStr(txtLarghezza.Text, ","), 1) = "."
            txtDPI.Text = VRead(.ReadLine, "DPI=", "300", LoadGood, Integer.MinValue, Integer.MinValue)
            If Not String.IsNullOrEmpty(.ReadLine) Then LoadGood = False
            ' The Registration section exists only above 1001000, and its key names and order
            ' changed above 1002000.
            If VersioneStringToInteger(VerS) > 1001000 Then
                If (.ReadLine <> "[Registration]") Then LoadGood = False '*** Registration ***
                If VersioneStringToInteger(VerS) > 1002000 Then
                    UserName = VRead(.ReadLine, "Name=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                    UserAddress = VRead(.ReadLine, "Address=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                    UserPassword = VRead(.ReadLine, "Password=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                Else
                    UserAddress = VRead(.ReadLine, "UserAddress=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                    UserName = VRead(.ReadLine, "UserName=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                    UserPassword = VRead(.ReadLine, "UserPassword=", "", LoadGood, Integer.MinValue, Integer.MinValue)
                End If
                ' The stored credentials are kept only when decrypting the password with the
                ' address yields the name; otherwise all three are cleared together.
                If Decrypt(UserPassword, UserAddress) <> UserName Then
                    UserAddress = ""
                    UserName = ""
                    UserPassword = ""
                End If
                If Not String.IsNullOrEmpty(.ReadLine) Then LoadGood = False
            End If
            If (.ReadLine <> "[VKTV]") Then LoadGood = False '*** VK TV ***
            VKTV.FTPAlias = VRead(.ReadLine, "FTPAlias=", "", LoadGoodVKTV, Integer.MinValue, Integer.MinValue)
            ' A lowercase alias is normalised to the capitalised form.
            If VKTV.FTPAlias = "anonymous" Then VKTV.FTPAlias = "Anonymous"
            VKTV.FTPDestination = VRead(.ReadLine, "FTPDestination=", "ftp://ftp.kifu-archive.example/", LoadGoodVKTV, Integer.MinValue, Integer.MinValue)
            VKTV.FTPEnabled = VRead(.ReadLine, "FTPEnabled=", False, LoadGoodVKTV, Integer.MinValue, Integer.MinValue)
            ' The password is stored encrypted and decrypted on load.
            VKTV.FTPPassword = Decrypt(VRead(.ReadLine, "FTPPassword=", "<FTP_PASSWORD>", LoadGoodVKTV, Integer.MinValue, Integer.MinValue), "")
            VKTV.FTPUsername = VRead(.ReadLine, "FTPUsername=", "<FTP_USERNAME>", LoadGoodVKTV, Integer.MinValue, Integer.MinValue)
            OGSReset(True)
            ' This is assigned after OGSReset(True) runs, so the flag read from the file is the
            ' last value set.
            VKTV.OGSEnabled = VRead(.ReadLine, "OGSEnabled=", False, LoadGoodVKTV, Integer.MinValue, Integer.MinValue)
            If (VKTV.FTPDestination = "" Or VKTV.FTPDestination = "ftp://") And VKTV.FTPUsername = "" And VKTV.FTPPassword = "" Then
                VKTV.FTPDestination = "ftp://ftp.kifu-archive.example/"
                VKTV.FTPUsername = "<FTP_USERNAME>"
                VKTV.FTPPassword = "<FTP_PASSWORD>"
            End If
            DisegnaIconaBroadcast()
            .Close()
            ' Error trapping ends before CheckDimensioneKifu, so errors raised there are no longer
            ' skipped.
            On Error GoTo 0
            CheckDimensioneKifu()
            If Not LoadGood Then Beep()
            ' Rewriting also happens for a well-formed file of another version, bringing it to the
            ' current layout.
            If Not LoadGood Or VerS <> Versione Then SaveINI()
        End With
    End Sub

#End Region

End Class
