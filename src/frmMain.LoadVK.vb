' Restores a saved analysis from a VK text file into the main form. It checks a fixed header,
' reads labelled settings and game details, then reads one block per saved position: frame, move,
' corner vertices, warnings, spacing rows and a board diagram. It then reads the trailing state,
' reopens the video and rebuilds the grid and the controls. Labels are compared through D and
' every value is cut at PosizioneMetà, so all labels must share one length. Any mismatch raises
' error 666 and jumps to ErrorHandler, which resets the form and rejoins the normal exit at Fine.
Imports Emgu.CV
Imports System.IO

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Reads the path from txtFile and parses the file strictly line by line. Optional lines are
    ''' handled by keeping the next unread line in s, so each optional check either consumes s and
    ''' reads ahead, or leaves s for the following check.
    ''' </summary>
    Public Sub LoadVK()

        Dim Filename As String = txtFile.Text
        Dim VKFileReader As TextReader
        Dim NumMosse As Integer
        Dim counter As Integer
        Dim PosizioneMetà As Integer
        Dim Errore As String
        Dim Indice As Integer
        Dim Colonna As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim DefinitivoVirtuale As Boolean
        Dim Catturata As Point3D
        Dim APosition As Point
        Dim VKFileWriter As TextWriter
        Dim s As String
        Dim NewFileName As String = ""

        ' A missing file only beeps and returns, before any form state or control is touched.
        If File.Exists(Filename) = False Then
            Beep()
            Exit Sub
        End If

        CaricatoVK = True
        Cursor = Cursors.WaitCursor

        ' The box is cleared so that it can later be filled with the video path, not the VK path.
        txtFile.Text = ""

        lblHandicap.Enabled = False
        cboHandicap.Enabled = False
        lstMosse.Enabled = False

        Evidenzia = False

        ' From here on, any runtime error jumps to ErrorHandler, including the Error 666
        ' statements raised by the format checks. Failures that are not 666 are reported there
        ' with their own number and description.
        On Error GoTo ErrorHandler

        VKFileReader = File.OpenText(Filename)
        cmdElabora.Enabled = False
        Cursor = Cursors.WaitCursor

        'Verifica che sia un file VK

        If VKFileReader.ReadLine() <> "[VideoKifu by GardeVex & Mario Welnoria]" Then
            ' The first line must match the fixed header exactly, otherwise loading stops as
            ' corrupt.
            Error 666 'VK-ERR-1
        End If

        s = VKFileReader.ReadLine()

        ' The last three characters of the version line pick the interface language. That option
        ' is set before any later label is compared.
        Select Case Strings.Right(s, 3)
            Case "-EN"
                If L <> en Then
                    optEN.Checked = True
                End If
            Case "-IT"
                If L <> it Then
                    optIT.Checked = True
                End If
            Case Else
                Error 666 'VK-ERR-2
        End Select

        ' Every value is read from PosizioneMetà + 1, so every label is taken to be as long as
        ' this one. For a 12-character label, the value starts at character 13.
        PosizioneMetà = Len(D("VK version: ", -1))

        If Not s.StartsWith(D("VK version: ", -1)) Then
            Error 666 'VK-ERR-3
        End If

        'File del video
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Video file: ", -1)) Then
            Error 666 'VK-ERR-5
        End If

        s = Mid(s, PosizioneMetà + 1)

        ' When the saved video path no longer exists, the user is warned and asked to pick a
        ' replacement. The old path is kept in NewFileName so that the VK file can be rewritten
        ' after a successful load.
        If File.Exists(s) Then
            'Il file esiste in locale
            txtFile.Text = s
        Else
            'Il file non esiste localmente e viene richiesto
            NewFileName = s
            With dlgBrowser
                MsgBox(D("It is impossible to load the file:", -1) & vbCrLf & s & vbCrLf & vbCrLf & D("Please, load the correct video file for the selected analysis.", -1), vbExclamation, "VideoKifu by GardeVex & Mario Welnoria" & " - " & D("Warning!", -1))
                .Filter = D("Video files|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv|All files|*.*", -1)
                .FilterIndex = 0
                .FileName = ""
                ' The dialog opens in the old folder only if that folder still exists.
                If Directory.Exists(Path.GetDirectoryName(s)) Then
                    .InitialDirectory = Path.GetDirectoryName(s)
                End If
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    txtFile.Text = .FileName
                    txtFile.Select()
                Else
                    ' Cancelling the dialog is treated like a corrupt file, so loading aborts.
                    Error 666 'VK-ERR-5
                End If
            End With
        End If

        ' The chosen video path, local or picked, becomes the source before the remaining settings
        ' are read.
        NomeSorgenteVideo = txtFile.Text
        SorgenteVideo(True)

        'Tracking automatico/manuale
        s = VKFileReader.ReadLine()

        ' The tracking line is optional. When it is present its value sets the checkbox and the
        ' next line is read. When it is absent, s already holds the line that the spacing check
        ' expects.
        If s.StartsWith(D("Tracking .: ", -1)) Then
            Select Case Mid(s, PosizioneMetà + 1)
                Case D("Automatic", -1)
                    chkDisableTracking.Checked = False
                Case D("Manual", -1)
                    chkDisableTracking.Checked = True
                Case Else
                    Error 666 'VK-ERR-10
            End Select
            s = VKFileReader.ReadLine()
        End If

        'Spacing HT/Catturata
        Select Case s
            Case D("Spacing ..: ", -1) & D("Computed", -1)
                SpaziaturaHT = True
            Case D("Spacing ..: ", -1) & D("Projective", -1)
                SpaziaturaHT = False
            Case Else
                Error 666 'VK-ERR-9
        End Select

        'Numero di posizioni salvate
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Positions : ", -1)) Then
            Error 666 'VK-ERR-4
        End If

        ' Val gives 0 for text that is not numeric, which makes the per-position loop below run
        ' zero times.
        NumMosse = Val(Mid(s, PosizioneMetà + 1))

        'Dimensione goban
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Goban ....: ", -1)) Then
            Error 666 'VK-ERR-11
        End If

        ' Drops the label plus two more characters and then a leading ×. For a 12-character label
        ' and the value 19×19, the line has 17 characters, Right(s, 3) gives ×19, and stripping
        ' the × leaves 19. DG takes the number after the ×.
        s = Strings.Right(s, Len(s) - PosizioneMetà - 2)
        If Strings.Left(s, 1) = "×" Then s = Strings.Right(s, Len(s) - 1)
        DG = CInt(s)
        DG1 = DG - 1

        s = VKFileReader.ReadLine()

        ' The colour must be exactly 11 characters with dashes at positions 4 and 8 of the value,
        ' as in 200-160-080. Each three-digit group is then read with Val as red, green and blue.
        If Not s.StartsWith(D("Colour ...: ", -1)) Or Not Len(s) = PosizioneMetà + 11 Or Not Mid(s, PosizioneMetà + 4, 1) = "-" Or Not Mid(s, PosizioneMetà + 8, 1) = "-" Then
            Error 666 'VK-ERR-12
        End If

        'gobanRGB
        GobanRGB = Color.FromArgb(Val(Mid(s, PosizioneMetà + 1, 3)), Val(Mid(s, PosizioneMetà + 5, 3)), Val(Mid(s, PosizioneMetà + 9, 3)))

        ' InizializzaMiniMediGoban runs after DG and GobanRGB are set.
        InizializzaMiniMediGoban()

        s = VKFileReader.ReadLine()

        'Parametri / point grey
        If s.StartsWith(D("CamFocus .: ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamResH ..: ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamResV ..: ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamShiftH : ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamShiftV : ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamSizeH .: ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamSizeV .: ", -1)) Then s = VKFileReader.ReadLine()
        If s.StartsWith(D("CamZoom ..: ", -1)) Then s = VKFileReader.ReadLine()

        ' The rotation value is clamped to indexes 0 to 3. For example, 7 selects 3 and -2 selects
        ' 0.
        If s.StartsWith(D("Rotation .: ", -1)) Then cboRotazione.SelectedIndex = Math.Max(0, Math.Min(CInt(Val(Mid(s, PosizioneMetà + 1))), 3)) : s = VKFileReader.ReadLine()

        ' When the USM filter line is present, the amount, radius and threshold lines must follow
        ' in this exact order. The text-changed handler is then called directly so that the three
        ' values take effect.
        If s.StartsWith(D("USMFilter : ", -1)) Then
            Select Case Mid(s, PosizioneMetà + 1)
                Case D("Enabled", -1) : chkUSM.Checked = True
                Case D("Disabled", -1) : chkUSM.Checked = False
                Case Else
                    Error 666 'VK-ERR-13a
            End Select
            s = VKFileReader.ReadLine()
            If Not s.StartsWith(D("USMAmount : ", -1)) Then
                Error 666 'VK-ERR-13b
            Else
                txtFattore.Text = Mid(s, PosizioneMetà + 1)
            End If
            s = VKFileReader.ReadLine()
            If Not s.StartsWith(D("USMRadius : ", -1)) Then
                Error 666 'VK-ERR-13c
            Else
                txtRaggio.Text = Mid(s, PosizioneMetà + 1)
            End If
            s = VKFileReader.ReadLine()
            If Not s.StartsWith(D("USMThrshld: ", -1)) Then
                Error 666 'VK-ERR-13d
            Else
                txtSoglia.Text = Mid(s, PosizioneMetà + 1)
            End If

            txtUSM_TextChanged(Me, Nothing)

            s = VKFileReader.ReadLine()

        End If

        ' The virtual FPS line is optional and is skipped without being read.
        If s.StartsWith(D("VirtualFPS: ", -1)) Then s = VKFileReader.ReadLine()

        ' When an ID line is present, the line after it must be blank. When it is absent, the
        ' current s is taken as that blank line without being checked, and the next read must be
        ' the game details header.
        If s.StartsWith(D("VKTV ID ..: ", -1)) Then
            VKTV.GameID = Mid(s, PosizioneMetà + 1)
            If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
                Error 666 'VK-ERR-14
            End If
        End If

        '[Dettagli della partita]>
        If VKFileReader.ReadLine() <> "[" & D("Game details", -1) & "]" Then
            Error 666 'VK-ERR-15
        End If

        'Giocatore Bianco
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("White ....: ", -1)) Then
            Error 666 'VK-ERR-6
        Else
            txtBianco.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Rank Bianco
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("White rank: ", -1)) Then
            Error 666 'VK-ERR-7
        Else
            cboRankBianco.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Team Bianco
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("White team: ", -1)) Then
            Error 666 'VK-ERR-8
        Else
            txtTeamBianco.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Giocatore Nero
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Black ....: ", -1)) Then
            Error 666 'VK-ERR-6
        Else
            txtNero.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Rank Nero
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Black rank: ", -1)) Then
            Error 666 'VK-ERR-7
        Else
            cboRankNero.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Team Nero
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Black team: ", -1)) Then
            Error 666 'VK-ERR-8
        Else
            txtTeamNero.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Komi
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Komi .....: ", -1)) Then
            Error 666 'VK-ERR-37
        Else
            cboKomi.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Handicap
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Handicap .: ", -1)) Then
            Error 666 'VK-ERR-29
        Else
            ' counter is used here only as a temporary for the handicap stone count. The loop
            ' below reuses it.
            counter = Val(Mid(s, PosizioneMetà + 1))
            HandicapShow(counter)
            H.Pietre = counter
        End If

        'Regole nome
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Rules ....: ", -1)) Then
            Error 666 'VK-ERR-22
        Else
            ' The custom rule set is selected first. The named-rules match below may replace it
            ' once all the detail flags are known.
            cboRegoleV.SelectedIndex = R_Personalizzato
            Regole.Nome = Mid(s, PosizioneMetà + 1)
        End If

        'Regole dettagli
        s = VKFileReader.ReadLine()

        ' The details value must be exactly 6 characters: territory flag, suicide flag, a
        ' two-digit ko value, handicap-on-hoshi flag and illegal-move-loses flag. For example,
        ' 010210 gives area counting, suicide allowed, ko 2, hoshi handicap on and illegal moves
        ' not losing.
        If Not s.StartsWith(D("Details ..: ", -1)) Or Not Len(s) = PosizioneMetà + 6 Then
            Error 666 'VK-ERR-24
        ElseIf Mid(s, PosizioneMetà + 1, 1) = "0" Or Mid(s, PosizioneMetà + 1, 1) = "1" Then
            Regole.ConteggioTerritorio = (Mid(s, PosizioneMetà + 1, 1) = "1")
        Else
            Error 666 'VK-ERR-0a
        End If

        If Mid(s, PosizioneMetà + 2, 1) = "0" Or Mid(s, PosizioneMetà + 2, 1) = "1" Then
            Regole.SuicidioAmmesso = (Mid(s, PosizioneMetà + 2, 1) = "1")
        Else
            Error 666 'VK-ERR-0b
        End If

        ' The ko field is accepted when it reads 00 or when it parses to a positive number. Any
        ' other text raises the error.
        If Mid(s, PosizioneMetà + 3, 2) = "00" Or CInt(Val(Mid(s, PosizioneMetà + 3, 2))) > 0 Then
            Regole.Ko = Val(Mid(s, PosizioneMetà + 3, 2))
        Else
            Error 666 'VK-ERR-0c
        End If

        If Mid(s, PosizioneMetà + 5, 1) = "0" Or Mid(s, PosizioneMetà + 5, 1) = "1" Then
            Regole.HandicapInHoshi = (Mid(s, PosizioneMetà + 5, 1) = "1")
        Else
            Error 666 'VK-ERR-0d
        End If
        ' Copies the hoshi flag into the handicap settings so that both follow the file.
        H.InHoshi = Regole.HandicapInHoshi

        If Mid(s, PosizioneMetà + 6, 1) = "0" Or Mid(s, PosizioneMetà + 6, 1) = "1" Then
            Regole.IllecitoSconfitta = (Mid(s, PosizioneMetà + 6, 1) = "1")
        Else
            Error 666 'VK-ERR-0e
        End If

        ' A rules name that matches a predefined set selects that set. Any other name stores the
        ' flags just read as the custom rules.
        Select Case Regole.Nome
            Case D("AGA", -1)
                cboRegoleV.SelectedIndex = R_AGA
            Case D("Chinese", -1)
                cboRegoleV.SelectedIndex = R_Cinese
            Case D("Japanese", -1)
                cboRegoleV.SelectedIndex = R_Giapponese
            Case D("GOE", -1)
                cboRegoleV.SelectedIndex = R_GOE
            Case D("NZ", -1)
                cboRegoleV.SelectedIndex = R_NZ
            Case Else
                RegolePersonalizzate = Regole
                cboRegoleV.SelectedIndex = R_Personalizzato
        End Select

        'Tempo base
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Main time : ", -1)) Then
            Error 666 'VK-ERR-16
        Else
            txtTempo.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Byoyomi
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Byo-yomi .: ", -1)) Then
            Error 666 'VK-ERR-18
        Else
            txtByoyomi.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Esito
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Result ...: ", -1)) Then
            Error 666 'VK-ERR-21
        Else
            cboEsito.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Luogo
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Place ....: ", -1)) Then
            Error 666 'VK-ERR-39
        Else
            txtLuogo.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Data
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Date .....: ", -1)) Then
            Error 666 'VK-ERR-31
        Else
            txtData.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Evento
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Event ....: ", -1)) Then
            Error 666 'VK-ERR-30
        Else
            txtEvento.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Turno
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Round ....: ", -1)) Then
            Error 666 'VK-ERR-32
        Else
            txtTurno.Text = Mid(s, PosizioneMetà + 1)
        End If

        'Titolo
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Game name : ", -1)) Then
            Error 666 'VK-ERR-33
        Else
            txtTitolo.Text = Mid(s, PosizioneMetà + 1)
        End If

        ' Each saved position is a fixed block. It starts with three blank lines and its index in
        ' brackets, which must equal counter, so the blocks must be numbered 0, 1, 2 and so on in
        ' order.
        For counter = 0 To NumMosse - 1

            'Cerca la prima riga vuota
            If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
                Error 666 'VK-ERR-34a
            End If

            'Cerca la seconda riga vuota
            If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
                Error 666 'VK-ERR-34b
            End If

            'Cerca la terza riga vuota
            If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
                Error 666 'VK-ERR-34c
            End If

            'Cerca il numero progressivo
            If VKFileReader.ReadLine() <> "[" & Format(counter) & "]" Then
                Error 666 'VK-ERR-35
            End If

            'Riga del fotogramma
            s = VKFileReader.ReadLine()

            If Not s.StartsWith(D("Frame ....: ", -1)) Then
                Error 666 'VK-ERR-36
            Else
                Partita.Fotogramma(counter) = Val(Mid(s, PosizioneMetà + 1))
                DefinitivoVirtuale = False
                If counter > 0 Then
                    ' A position counts as final-virtual when its frame number equals that of the
                    ' previous position. Position 0 is never final-virtual.
                    DefinitivoVirtuale = (Partita.Fotogramma(counter) = Partita.Fotogramma(counter - 1))
                End If
            End If

            'Riga della mossa
            s = VKFileReader.ReadLine()

            If Not s.StartsWith(D("Move .....: ", -1)) Then
                Error 666 'VK-ERR-37
            ElseIf Len(s) < PosizioneMetà + 12 Or s.EndsWith(")") = False Then
                Error 666 'VK-ERR-7a
            End If

            ' The coordinate token starts four characters into the value and is cut at the first
            ' space before being passed to Go2XY. The token length allows for the translated pass
            ' word or three characters, whichever is longer.
            s = Mid(s, PosizioneMetà + 5, Math.Max(Len(D("Pass", -1)), 3))
            Indice = InStr(s, " ")
            If Indice > 0 Then s = Strings.Left(s, Indice - 1)
            APosition = Go2XY(s)

            'Riga delle intersezioni
            s = VKFileReader.ReadLine()

            If Not s.StartsWith(D("Vertices .: ", -1)) Then
                Error 666 'VK-ERR-38
            Else
                s = Mid(s, PosizioneMetà + 1)
                Indice = 0
                For Y = 0 To 1
                    For X = 0 To 1
                        ' Each of the four corners, in order (0,0), (1,0), (0,1), (1,1), takes a
                        ' field of 10 characters: X in four characters at offset
                        ' 1, Y in four at offset 6.
                        Partita.Vertici(X, Y, counter).X = Val(Mid(s, Indice * 10 + 1, 4))
                        Partita.Vertici(X, Y, counter).Y = Val(Mid(s, Indice * 10 + 6, 4))
                        Indice += 1
                    Next X
                Next Y
            End If

            'Riga dei warning
            s = VKFileReader.ReadLine()

            If Not s.StartsWith(D("Warnings .: ", -1)) Then
                Error 666 'VK-ERR-39
            Else
                ' The warnings value is passed to MossaOK as its fourth argument.
                Numero = counter 'Serve al tool MossaOK()
                'Mossa
                MossaOK(APosition, 0, DefinitivoVirtuale, Val(Mid(s, PosizioneMetà + 1)), False, False, False)
            End If

            'Spacing
            Select Case VKFileReader.ReadLine()
                ' Unchanged copies the previous position's four spacing rows. It cannot appear on
                ' position 0, because there is no earlier row to copy.
                Case D("Spacings .: ", -1) & D("Unchanged", -1)
                    If counter = 0 Then
                        Error 666 'VK-ERR-40
                    Else
                        For Y = 0 To 3
                            For X = 0 To DG1
                                Partita.SpaziHT(X, Y, counter) = Partita.SpaziHT(X, Y, counter - 1)
                            Next X
                        Next Y
                    End If
                Case D("Spacings .: ", -1)
                    For Y = 0 To 3
                        'Carica una riga
                        s = VKFileReader.ReadLine()
                        ' Each of the four rows starts with three spaces and holds DG - 1 fields
                        ' of 7 characters. Field X is read as 6 characters from X * 7 - 3, and a
                        ' space must follow it except after the last field. When DG is 19, a row
                        ' has 128 characters, field 1 covers characters 4 to 9, and field 18
                        ' covers characters 123 to 128.
                        If Not s.StartsWith("   ") Or Not Len(s) = 7 * (DG - 1) + 2 Then
                            Error 666 'VK-ERR-41a
                        Else
                            ' Entry 0 is always zero. Entries past DG1 up to 18 are also zeroed,
                            ' so stale values from a larger board do not remain.
                            Partita.SpaziHT(0, Y, counter) = 0
                            For X = 1 To DG1
                                If X < DG1 Then If Mid(s, X * 7 + 3, 1) <> " " Then Error 666 'VK-ERR-41c
                                Partita.SpaziHT(X, Y, counter) = Val(Mid(s, X * 7 - 3, 6))
                            Next X
                            For X = DG1 + 1 To 18
                                Partita.SpaziHT(X, Y, counter) = 0
                            Next X
                        End If
                    Next Y
                Case Else
                    Error 666 'VK-ERR-42
            End Select

            'Riga vuota >
            If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
                Error 666 'VK-ERR-43
            End If

            'Cerca il bordo della matrice
            If Not VKFileReader.ReadLine() = Strings.Left("   A B C D E F G H J K L M N O P Q R S T", 2 * (DG + 1)) Then
                Error 666 'VK-ERR-43b
            End If

            'Carica la matrice
            For Indice = 0 To DG1
                s = VKFileReader.ReadLine()
                ' Rows run from the top down, so row Indice is labelled DG - Indice with two
                ' digits on both ends, and each row must have 2 * DG + 5 characters. When DG is
                ' 19, the first row starts and ends with 19 and has 43 characters.
                If Strings.Left(s, 2) <> Format(DG - Indice, "00") Or Not Strings.Right(s, 2) = Format(DG - Indice, "00") Or Not Len(s) = 2 * DG + 5 Then
                    Error 666 'VK-ERR-44
                Else
                    ' After the three-character row label, each cell takes two characters. A
                    ' filled dot stores 1, o stores -1, and anything else stores 0.
                    s = Strings.Right(s, Len(s) - 3)
                    For Colonna = 0 To DG1
                        Select Case Strings.Left(s, 1)
                            Case "●"
                                Partita.Posizione(Colonna, Indice, counter) = 1
                            Case "o"
                                Partita.Posizione(Colonna, Indice, counter) = -1
                            Case Else
                                Partita.Posizione(Colonna, Indice, counter) = 0
                        End Select
                        s = Strings.Right(s, Len(s) - 2)
                    Next Colonna
                End If
            Next Indice

            'Cerca il bordo della matrice
            If Not VKFileReader.ReadLine() = Strings.Left("   A B C D E F G H J K L M N O P Q R S T", 2 * (DG + 1)) Then
                Error 666 'VK-ERR-45
            End If

        Next counter

        'terza riga vuota
        If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
            Error 666 'VK-ERR-46a
        End If

        'seconda riga vuota
        If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
            Error 666 'VK-ERR-46b
        End If

        'prima riga vuota
        If Not String.IsNullOrEmpty(VKFileReader.ReadLine()) Then
            Error 666 'VK-ERR-46c
        End If

        'Numero progressivo successivo
        If VKFileReader.ReadLine() <> "[" & Format(NumMosse) & "]" Then
            Error 666 'VK-ERR-47
        End If

        'Catture
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Captured .: ", -1)) Then
            Error 666 'VK-ERR-48
        Else
            Catturate.Clear()
            ' Each capture is written as XX;YY followed by a separator. A separator is appended so
            ' that the final entry is also 6 characters long. For example, 03;15|10;04 becomes 12
            ' characters, which gives two captures. A line holding only the label leaves the list
            ' empty.
            If Len(s) > PosizioneMetà Then
                s = Mid(s, PosizioneMetà + 1) & "|"
                If Not Len(s) Mod 6 = 0 Then
                    Error 666 'VK-ERR-48a
                Else
                    For counter = 0 To Len(s) \ 6 - 1
                        Catturata.P.X = Val(Mid(s, 1 + counter * 6, 2))
                        If Not Mid(s, 3 + counter * 6, 1) = ";" Then
                            Error 666 'VK-ERR-48b
                        End If
                        Catturata.P.Y = Val(Mid(s, 4 + counter * 6, 2))
                        If Not Mid(s, 6 + counter * 6, 1) = "|" Then
                            Error 666 'VK-ERR-48c
                        End If
                        ' N is set to 0 for every capture read from the file.
                        Catturata.N = 0
                        Catturate.Add(Catturata)
                    Next counter
                End If
            End If
        End If

        'Conteggio
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Counting .: ", -1)) Then
            Error 666 'VK-ERR-49
        Else
            Conteggio = Val(Mid(s, PosizioneMetà + 1))
        End If

        'Frame precedenti
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Frame ....: ", -1)) Then
            Error 666 'VK-ERR-50
        Else
            ' OldFrame and FramePrecedenti both take the frame value saved in this line.
            OldFrame = Val(Mid(s, PosizioneMetà + 1))
            FramePrecedenti = OldFrame
        End If

        'Fase
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("Phase ....: ", -1)) Then
            Error 666 'VK-ERR-51
        Else
            UltimaFase = Val(Mid(s, PosizioneMetà + 1))
        End If

        'MoveStatus
        s = VKFileReader.ReadLine()

        If Not s.StartsWith(D("MoveStatus: ", -1)) Then
            Error 666 'VK-ERR-51a
        Else
            StatoMosse = Mid(s, PosizioneMetà + 1)
        End If

        'Salta il TotalTime
        s = VKFileReader.ReadLine()
        ' The total-time line is optional. If it is skipped, s holds the final vertices line.
        If s.StartsWith(D("TotalTime : ", -1)) Then s = VKFileReader.ReadLine()


        'Ultimi vertici
        If Not s.StartsWith(D("Vertices .: ", -1)) Then
            Error 666 'VK-ERR-52
        Else
            s = Mid(s, PosizioneMetà + 1)
            Indice = 0
            For Y = 0 To 1
                For X = 0 To 1
                    ' The final vertices are stored one slot past the last saved position, at
                    ' index NumMosse.
                    Partita.Vertici(X, Y, NumMosse).X = Val(Mid(s, Indice * 10 + 1, 4))
                    Partita.Vertici(X, Y, NumMosse).Y = Val(Mid(s, Indice * 10 + 6, 4))
                    Indice += 1
                Next X
            Next Y
        End If

        'Generazione automatica da qui alla fine della partita
        For counter = NumMosse To 999
            For Y = 0 To 3
                For X = 0 To DG1
                    Partita.SpaziHT(X, Y, counter) = Partita.SpaziHT(X, Y, counter - 1)
                Next X
            Next Y
        Next counter

        ' Numero points at the last saved position. Its four vertices become the board corners at
        ' grid points (0,0), (DG1,0), (0,DG1) and (DG1,DG1).
        Numero = NumMosse - 1
        EvitareAMR = True
        For counter = 0 To 1
            For Indice = 0 To 1
                Goban(counter * DG1, Indice * DG1) = Partita.Vertici(counter, Indice, Numero)
            Next Indice
        Next counter
        ' The last position is copied into the next slot, which serves as the starting point for
        ' any further analysis.
        CopiaPosizione(NumMosse - 1, NumMosse)
        H = HandicapDaLista(True)

        ' The video capture is reopened on the chosen source. If the saved frame cannot be loaded,
        ' the code only beeps and continues.
        CaptureZ = New VideoCapture(NomeSorgenteVideo)

        If LoadFrame(Partita.Fotogramma(Numero)) = False Then Beep()

        ' The grid is rebuilt from the corners just set, before Goban is copied to GobanAsync and
        ' the cross-ratio values are confirmed.
        CalcolaGrigliaDaVertici(Goban, True, True)

        CopiaGoban(Goban, GobanAsync)
        InizializzaBirapporti()
        BirapportoVerticiConfermato = BirapportoVertici
        PdV7D = PdV()
        FrameRettRosso = FileAttuale.Clone
        FrameBNOld = Nothing

        EffettuataCalibrazioneManuale = True

        InizializzaSliderMosse()

        lblToolTip.Tag = "Show"

        ' If the last saved position is earlier than the last analysed frame, analysis is left
        ' paused and can be resumed. The tooltip then shows OldFrame + 1. Otherwise the analysis
        ' is marked complete.
        If Partita.Fotogramma(Numero) < OldFrame Then
            Status = S_Pause
            BarraDiStato(D("Looking for player's moves.", -1), False, False)
            tipInfo.SetToolTip(cmd0, D("Latest analysed frame (###)", -1).Replace("###", Format(OldFrame + 1)))
            cmdElabora.Enabled = True
        Else
            Status = S_End
            BarraDiStato(D("Processing completed.", -1), False, False)
        End If

        Enabler(True, False, False)
        cmdElabora.ImageKey = "cmdPlay.png"
        If cmdElabora.Enabled Then cmdElabora.Select()
        cmdMiniGoban_Click(cmd0, EventArgs.Empty)

        ' The reader is closed here so that the VK file can be reopened for rewriting below.
        VKFileReader.Close()

        'Se la collisione fra percorsi dei file video è stata rilevata
        'esegue la correzione automatica del file VK
        If String.IsNullOrEmpty(NewFileName) = False Then
            ' Errors are ignored during the rewrite, so a failure to update the file does not undo
            ' a load that has already succeeded.
            On Error Resume Next
            VKFileReader = File.OpenText(Filename)
            s = VKFileReader.ReadToEnd
            VKFileReader.Close()
            ' The old path is replaced only when its line ends with CR LF exactly as built here.
            s = s.Replace(D("Video file: ", -1) & NewFileName & vbCrLf, D("Video file: ", -1) & NomeSorgenteVideo & vbCrLf)
            VKFileWriter = File.CreateText(Filename)
            VKFileWriter.Write(s)
            VKFileWriter.Flush()
            VKFileWriter.Close()
            On Error GoTo 0
        End If

        txtFile.Enabled = False
        cmdFile.Enabled = False

' Both the normal path and the error handler, through Resume Fine, end here. Closing again under
' Resume Next covers a reader that is already closed.
Fine:
        On Error Resume Next
        VKFileReader.Close()
        On Error GoTo 0
        lstMosse.Enabled = True
        cmdRegole.Enabled = True
        ' The create button is enabled only when the saved phase is past the one that waits for
        ' the first white stone.
        cmdCreate.Enabled = UltimaFase > F_AttesaPrimaBianca
        If IndicePrimaBianca() >= 0 Then
            Fase = F_RicercaPietre
        Else
            Fase = F_AttesaPrimaBianca
        End If
        ' Selects column 1 of the last row in the move list.
        lstMosse.CurrentCell = lstMosse(1, lstMosse.Rows.Count - 1)
        Analisi = A_File
        Evidenzia = True

        Cursor = Cursors.Default
        EnablerPostBianca()

        Exit Sub

        'Gestione errore
ErrorHandler:
        Cursor = Cursors.Default
        If Err.Number = 666 Then
            Errore = D("Error: the file contents are corrupt.", -1)
        Else
            Errore = D("Error", -1) & " " & Err.Number & ":" & vbCrLf & Err.Description
        End If

        Errore &= vbCrLf & vbCrLf & D("It is impossible to load the file:", -1) & vbCrLf & """" & Filename & """"
        MsgBox(Errore, vbExclamation, "VideoKifu by GardeVex & Mario Welnoria" & " - " & D("Error", -1) & "!")
        On Error GoTo 0
        txtFile.Text = ""
        ResetGlobale()
        lblHandicap.Enabled = True
        cboHandicap.Enabled = True
        tabVideo.Enabled = True
        lstMosse.Enabled = True
        Resume Fine

    End Sub

End Class
