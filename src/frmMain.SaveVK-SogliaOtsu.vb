' Builds and saves the text record of an analysed game, passes game details on to VKTVstarter, and
' supplies scoring and geometry routines used elsewhere in the form. SaveVK writes a header of
' capture settings and game details, then one block per position built by SaveVKNuovoFrame, then a
' trailer with captures, counting, phase, elapsed time and the current grid corners. Before
' writing, it scans the .vk files in the target folder and reuses the first one whose leading part
' matches. SaveVKTV copies ranks, result, komi, handicap and rules into VKTVstrings, then either
' calls VKTVstarter at once or enables tmrVKTV. ScoreCompute counts territory by flood fill,
' Semipiano and ShiftLocale do plane geometry, and SogliaOtsu returns an Otsu grey level for a
' colour frame.
Imports VideoKifu.modVideoKifu

Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Drawing.Imaging

Imports DirectShowLib
Imports Emgu.CV
Imports Emgu.Util
Imports Emgu.CV.Util
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the path of the saved or matched .vk file on success, a single space when there is
    ''' no GameID, and an error text beginning with a space otherwise. Esistente becomes True only
    ''' when an existing file with the same leading content was reused.
    ''' </summary>
    Private Function SaveVK(ByRef Esistente As Boolean) As String
        Dim S, TestoVK, NomeFile, Testa As String
        Dim Valore As Double
        Dim SD As String()
        Dim I, j As Integer
        Dim PT As Point3D
        Dim NuovoFileVK As TextWriter
        Dim FS As TextReader

        TestoVK = "[VideoKifu by GardeVex & Mario Welnoria]" & vbCrLf

        ' The last grid row does not count as a position (the header writes Rows.Count - 1), so at
        ' least two rows are needed for one saved position.
        If (DG < 0) Or (lstMosse.Rows.Count < 2) Then
            Return " " & D("Error", -1) & ":" & vbCrLf & D("It is impossible to save the analysis of the game.", -1)
        End If

        ' porta avanti o indietro alla posizione corrente tutte le pedine rilevate
        If cmd0.Enabled Then cmdMiniGoban_Click(cmd0, EventArgs.Empty)
        ' This return comes before Esistente is reset, so in this case the caller's value of
        ' Esistente is left as it was.
        If Not String.IsNullOrEmpty(VKTV.GameID) Then
            NomeFile = NomeFileCompleto(".vk", True)
        Else
            Return " "
        End If

        ' versione
        Esistente = False

        TestoVK &= D("VK version: ", -1) & Versione
        ' The language suffix goes on the same line as the version, for example a version followed
        ' by "-IT".
        If optIT.Checked Then
            TestoVK &= "-IT" & vbCrLf
        Else
            TestoVK &= "-EN" & vbCrLf
        End If
        ' A file source records the source name; otherwise the name derived for the .mp4.
        If Analisi = A_File Then
            TestoVK &= D("Video file: ", -1) & NomeSorgenteVideo & vbCrLf
        Else
            TestoVK &= D("Video file: ", -1) & NomeFileCompleto(".mp4", False) & vbCrLf
        End If
        TestoVK &= D("Tracking .: ", -1)
        If chkDisableTracking.Checked Then
            TestoVK &= D("Manual", -1) & vbCrLf
        Else
            TestoVK &= D("Automatic", -1) & vbCrLf
        End If
        TestoVK &= D("Spacing ..: ", -1)
        If SpaziaturaHT Then
            TestoVK = TestoVK & D("Computed", -1) & vbCrLf
        Else
            TestoVK = TestoVK & D("Projective", -1) & vbCrLf
        End If
        TestoVK = TestoVK & D("Positions : ", -1) & Format(lstMosse.Rows.Count - 1) & vbCrLf
        TestoVK = TestoVK & D("Goban ....: ", -1) & Format(DG) & "×" & Format(DG) & vbCrLf

        TestoVK = TestoVK & D("Colour ...: ", -1) & Format(GobanRGB.R, "000") & "-" & Format(GobanRGB.G, "000") & "-" & Format(GobanRGB.B, "000") & vbCrLf
        ' A screenshot source, or no capture object, has no camera focus or zoom, so -1 is
        ' written; the window rectangle gives the width and height instead.
        If (SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1)) Or IsNothing(CaptureZ) Then
            Valore = -1
        Else
            Valore = CaptureZ.GetCaptureProperty(CapProp.Focus)
        End If
        TestoVK = TestoVK & D("CamFocus .: ", -1) & Format(Valore) & vbCrLf
        If (SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1)) Or IsNothing(CaptureZ) Then
            Valore = WinRect.Right - WinRect.Left
        Else
            Valore = CaptureZ.GetCaptureProperty(CapProp.FrameWidth)
        End If
        TestoVK = TestoVK & D("CamResH ..: ", -1) & Format(Valore) & vbCrLf
        If (SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1)) Or IsNothing(CaptureZ) Then
            Valore = WinRect.Bottom - WinRect.Top
        Else
            Valore = CaptureZ.GetCaptureProperty(CapProp.FrameHeight)
        End If
        TestoVK = TestoVK & D("CamResV ..: ", -1) & Format(Valore) & vbCrLf
        TestoVK = TestoVK & D("CamShiftH : ", -1) & Format(Offset.X) & vbCrLf
        TestoVK = TestoVK & D("CamShiftV : ", -1) & Format(Offset.Y) & vbCrLf
        TestoVK = TestoVK & D("CamSizeH .: ", -1) & Format(Ritaglio.Width) & vbCrLf
        TestoVK = TestoVK & D("CamSizeV .: ", -1) & Format(Ritaglio.Height) & vbCrLf
        If (SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1)) Or IsNothing(CaptureZ) Then
            Valore = -1
        Else
            Valore = CaptureZ.GetCaptureProperty(CapProp.Zoom)
        End If
        TestoVK = TestoVK & D("CamZoom ..: ", -1) & Format(Valore) & vbCrLf
        TestoVK = TestoVK & D("Rotation .: ", -1) & Format(cboRotazione.SelectedIndex) & vbCrLf
        If chkUSM.Checked Then
            TestoVK = TestoVK & D("USMFilter : ", -1) & D("Enabled", -1) & vbCrLf
        Else
            TestoVK = TestoVK & D("USMFilter : ", -1) & D("Disabled", -1) & vbCrLf
        End If
        TestoVK = TestoVK & D("USMAmount : ", -1) & Trim(txtFattore.Text) & vbCrLf
        TestoVK = TestoVK & D("USMRadius : ", -1) & Trim(txtRaggio.Text) & vbCrLf
        TestoVK = TestoVK & D("USMThrshld: ", -1) & Trim(txtSoglia.Text) & vbCrLf
        ' Always written as FPSE, not read from the source.
        TestoVK = TestoVK & D("VirtualFPS: ", -1) & Format(FPSE) & vbCrLf
        TestoVK = TestoVK & D("VKTV ID ..: ", -1) & VKTV.GameID & vbCrLf & vbCrLf
        TestoVK = TestoVK & "[" & D("Game details", -1) & "]" & vbCrLf
        TestoVK = TestoVK & D("White ....: ", -1) & txtBianco.Text & vbCrLf
        TestoVK = TestoVK & D("White rank: ", -1) & cboRankBianco.Text & vbCrLf
        TestoVK = TestoVK & D("White team: ", -1) & txtTeamBianco.Text & vbCrLf
        TestoVK = TestoVK & D("Black ....: ", -1) & txtNero.Text & vbCrLf
        TestoVK = TestoVK & D("Black rank: ", -1) & cboRankNero.Text & vbCrLf
        TestoVK = TestoVK & D("Black team: ", -1) & txtTeamNero.Text & vbCrLf
        TestoVK = TestoVK & D("Komi .....: ", -1) & cboKomi.Text & vbCrLf
        TestoVK = TestoVK & D("Handicap .: ", -1) & cboHandicap.Text & vbCrLf
        TestoVK = TestoVK & D("Rules ....: ", -1) & Regole.Nome & vbCrLf
        ' Packs the rule flags and the Ko value, as two digits, into one field with no separators,
        ' so a reader must rely on exactly this order.
        TestoVK = TestoVK & D("Details ..: ", -1) & Bool01(Regole.ConteggioTerritorio) & Bool01(Regole.SuicidioAmmesso) & Format(Regole.Ko, "00") & Bool01(Regole.HandicapInHoshi) & Bool01(Regole.IllecitoSconfitta) & vbCrLf
        TestoVK = TestoVK & D("Main time : ", -1) & txtTempo.Text & vbCrLf
        TestoVK = TestoVK & D("Byo-yomi .: ", -1) & txtByoyomi.Text & vbCrLf
        TestoVK = TestoVK & D("Result ...: ", -1) & cboEsito.Text & vbCrLf
        TestoVK = TestoVK & D("Place ....: ", -1) & txtLuogo.Text & vbCrLf
        TestoVK = TestoVK & D("Date .....: ", -1) & txtData.Text & vbCrLf
        TestoVK = TestoVK & D("Event ....: ", -1) & txtEvento.Text & vbCrLf
        TestoVK = TestoVK & D("Round ....: ", -1) & txtTurno.Text & vbCrLf
        TestoVK = TestoVK & D("Game name : ", -1) & txtTitolo.Text & vbCrLf

        ' Indexes 0 to Rows.Count - 2 give Rows.Count - 1 blocks, which matches the "Positions"
        ' count written above.
        For I = 0 To lstMosse.Rows.Count - 2
            TestoVK = TestoVK & SaveVKNuovoFrame(I) & vbCrLf
        Next
        TestoVK = TestoVK & vbCrLf & vbCrLf & vbCrLf

        ' pezzi catturati
        TestoVK = TestoVK & "[" & Format(lstMosse.Rows.Count - 1) & "]" & vbCrLf
        ' Each capture is written as two-digit X and Y joined by ";" and followed by "|". The
        ' trailing bar is then removed, but only when at least one capture added one.
        TestoVK = TestoVK & D("Captured .: ", -1)
        For Each PT In Catturate
            TestoVK = TestoVK & Format(PT.P.X, "00") & ";" & Format(PT.P.Y, "00") & "|"
        Next
        If TestoVK.EndsWith("|") Then TestoVK = Strings.Left(TestoVK, Len(TestoVK) - 1)
        TestoVK = TestoVK & vbCrLf
        TestoVK = TestoVK & D("Counting .: ", -1) & Format(Conteggio) & vbCrLf

        ' indice fotogrammi
        TestoVK = TestoVK & D("Frame ....: ", -1) & Format(Math.Max(OldFrame, IndiceFotogramma())) & vbCrLf

        ' stato partita
        TestoVK = TestoVK & D("Phase ....: ", -1) & Format(Fase) & vbCrLf
        TestoVK = TestoVK & D("MoveStatus: ", -1) & StatoMosse & vbCrLf

        ' tempo di Inizio analisi
        TestoVK = TestoVK & D("TotalTime : ", -1) & Format(InizioAnalisi.ToUniversalTime.Year, "0000") & "-" & Format(InizioAnalisi.ToUniversalTime.Month, "00") & "-" &
                    Format(InizioAnalisi.ToUniversalTime.Day, "00") & "T" & Format(InizioAnalisi.ToUniversalTime.Hour, "00") & ":" &
                    Format(InizioAnalisi.ToUniversalTime.Minute, "00") & ":" & Format(InizioAnalisi.ToUniversalTime.Second, "00") & "Z/" &
                    "PT" & FormattaTempo(Now.Subtract(InizioAnalisi).TotalSeconds, False, True) & vbCrLf

        ' riferimento degli ultimi 4 vertici della griglia
        S = ""
        For j = 0 To 1
            For i = 0 To 1
                S = S & Format(Goban(i * (DG1), j * (DG1)).X, "0000") & ";" & Format(Goban(i * (DG1), j * (DG1)).Y, "0000") & "|"
            Next
        Next
        TestoVK = TestoVK & D("Vertices .: ", -1) & Strings.Left(S, Len(S) - 1) & vbCrLf

        ' verifica copia esistente
        On Error GoTo 40

        ' Testa runs up to and including the "[" of the "[N]" tag, N being the position count;
        ' InStr is 1-based, so Left keeps that bracket. TestoVK covers settings, game details and every
        ' frame block, but not captures, counting, frame, phase, time or vertices, so a file
        ' differing only there still counts as the same game.
        Testa = Strings.Left(TestoVK, InStr(TestoVK, "[" & Format(lstMosse.Rows.Count - 1) & "]"))
        ' Only .vk files in the folder given by NomeFileCompleto(".vk", False) are candidates for
        ' reuse.
        SD = Directory.GetFiles(Path.GetDirectoryName(NomeFileCompleto(".vk", False)), "*.vk")
        ' This exchange sort uses the Windows shell's natural comparison, where digit runs compare
        ' by value, so "game2" comes before "game10". When several files match, the first match in
        ' that order is taken.
        For I = 0 To UBound(SD) - 1
            For j = I + 1 To UBound(SD)
                ' StrCmpLogicalW returns 1 when the first string sorts after the second, so the
                ' pair is swapped into ascending order.
                If StrCmpLogicalW(SD(I), SD(j)) = 1 Then
                    S = SD(I)
                    SD(I) = SD(j)
                    SD(j) = S
                End If
            Next
        Next
        ' Each file's text up to and including the "[" of its own "[N]" tag is compared with
        ' Testa. Files without the tag, or with a different position count N, can never match.
        For I = 0 To UBound(SD)
            FS = File.OpenText(SD(I))
            S = FS.ReadToEnd
            j = InStr(S, "[" & Format(lstMosse.Rows.Count - 1) & "]")
            If j > 0 Then
                If Strings.Left(S, j) = Testa Then
                    Esistente = True
                    ' On a match, the caller gets the matching file's path instead of the name
                    ' built earlier, and nothing is written.
                    NomeFile = SD(I)
                    FS.Close()
                    Exit For
                End If
            End If
            FS.Close()
        Next

        ' crea file su FS
        If Esistente = False Then
            ' CreateText replaces any file already at NomeFile, so this is reached only when no
            ' folder file matched.
            NuovoFileVK = File.CreateText(NomeFile)
            NuovoFileVK.Write(TestoVK)
            NuovoFileVK.Flush()
            NuovoFileVK.Close()
        End If

        ' torna al chiamante
        On Error GoTo 0
        Return NomeFile

        ' gestione errori
40:     S = " " & D("Error", -1) & " " & Err.Number & ":" & vbCrLf & Err.Description & vbCrLf & vbCrLf &
               D("It is impossible to save the analysis of the game.", -1)
        ' The error path closes whatever reader or writer is open, then deletes any file found at
        ' NomeFile at that moment, so no half-written .vk is left.
        If Not IsNothing(FS) Then FS.Dispose()
        If Not IsNothing(NuovoFileVK) Then NuovoFileVK.Dispose()
        If File.Exists(NomeFile) Then Kill(NomeFile)
        On Error GoTo 0

        Return S
    End Function

    ''' <summary>
    ''' Builds the block for position n: the "[n]" tag, frame number, move, four corner vertices,
    ''' warnings, a spacing table or "Unchanged", and a text drawing of the board with the last move
    ''' bracketed. It also changes Partita.Vertici as a side effect.
    ''' </summary>
    Private Function SaveVKNuovoFrame(ByVal n As Integer) As String
        Dim l, S, TestoFrame As String
        Dim SH As Boolean = False
        Dim I, j As Integer

        S = ""
        ' Three leading line breaks separate the blocks in the file, and the "[n]" tag follows
        ' them.
        TestoFrame = "" & vbCrLf & vbCrLf & vbCrLf

        ' numero e informazioni sulla mossa corrente
        TestoFrame = TestoFrame & "[" & Format(n) & "]" & vbCrLf
        TestoFrame = TestoFrame & D("Frame ....: ", -1) & Format(Partita.Fotogramma(n)) & vbCrLf
        TestoFrame = TestoFrame & D("Move .....: ", -1) & Format(NumeroMossa(n), "000") & ":" & XY2Go(Partita.Mossa(n).X, Partita.Mossa(n).Y, -1) & " (" & Format(Partita.Mossa(n).X) & ";" & Format(Partita.Mossa(n).Y) & ")" & vbCrLf

        ' riferimento degli ultimi 4 vertici della griglia
        For j = 0 To 1
            For i = 0 To 1
                ' A (0,0) corner for positions 1 to Numero is replaced in memory by the previous
                ' position's corner. Because SaveVK goes in ascending order, a run of zero corners
                ' all take the last non-zero value; for example, if position 4 has (120,80) and
                ' position 5 has (0,0), position 5 becomes (120,80).
                If (n > 0) And (n <= Numero) AndAlso (Partita.Vertici(i, j, n) = New Point(0, 0)) Then
                    Partita.Vertici(i, j, n) = Partita.Vertici(i, j, n - 1)
                End If
                S = S & Format(Partita.Vertici(i, j, n).X, "0000") & ";" & Format(Partita.Vertici(i, j, n).Y, "0000") & "|"
            Next
        Next
        TestoFrame = TestoFrame & D("Vertices .: ", -1) & Strings.Left(S, Len(S) - 1) & vbCrLf
        TestoFrame = TestoFrame & D("Warnings .: ", -1) & Format(Partita.Avvisi(n)) & vbCrLf

        ' spaziatura solo in caso di tracking automatico
        TestoFrame = TestoFrame & D("Spacings .: ", -1)

        ' Any difference in the four spacing rows marks the position as changed. Exit For leaves
        ' only the inner loop, but SH stays True. Position 0 always writes its table.
        If n > 0 Then
            For j = 0 To 3
                For i = 0 To (DG1)
                    If Partita.SpaziHT(i, j, n) <> Partita.SpaziHT(i, j, n - 1) Then
                        SH = True
                        Exit For
                    End If
                Next
            Next
        Else
            SH = True
        End If

        If SH Then
            ' scrive su file solo se il frame possiede spaziatura diversa da quello precedente
            TestoFrame = TestoFrame & vbCrLf
            ' Writes four lines of six-digit spacings for indexes 1 to DG1. The comparison above
            ' also looks at index 0, which is not written.
            For j = 0 To 3
                S = "  "
                For i = 1 To DG1
                    S = S & " " & Format(Partita.SpaziHT(i, j, n), "000000")
                Next
                TestoFrame = TestoFrame & S & vbCrLf
            Next
        Else
            TestoFrame = TestoFrame & D("Unchanged", -1) & vbCrLf
        End If

        ' scrive su file la goKifu
        l = vbCrLf & "  "
        ' The column header uses the first DG characters of Coordinate, each preceded by a space.
        For i = 1 To DG
            l = l & " " & Mid(Coordinate, i, 1)
        Next
        TestoFrame = TestoFrame & l & vbCrLf
        For j = 0 To DG1
            l = Format(DG - j, "00") & " "
            For i = 0 To DG1
                Select Case Partita.Posizione(i, j, n)
                    Case 0
                        ' An empty point is shown as "+" when its two-letter code occurs in
                        ' CoordinateHoshi(). The code is built from the column then the row,
                        ' counting from 'a'; for example, i = 3, j = 3 gives "dd".
                        If InStr(CoordinateHoshi(), ChrW(i + 97) & ChrW(j + 97)) > 0 Then
                            l = l & "+ "
                        Else
                            l = l & "∙ "
                        End If
                    Case 1
                        ' puntino per le nere
                        If i = Partita.Mossa(n).X And j = Partita.Mossa(n).Y Then
                            If Strings.Right(l, 1) = "]" Then
                                l = Strings.Left(l, Len(l) - 1) & "|"
                            Else
                                l = Strings.Left(l, Len(l) - 1) & "["
                            End If
                            l = l & "●]"
                        Else
                            l = l & "● "
                        End If
                    ' White stones use "o" with the same last-move bracketing as Black.
                    Case -1
                        ' puntino per le bianche
                        If i = Partita.Mossa(n).X And j = Partita.Mossa(n).Y Then
                            If Strings.Right(l, 1) = "]" Then
                                l = Strings.Left(l, Len(l) - 1) & "|"
                            Else
                                l = Strings.Left(l, Len(l) - 1) & "["
                            End If
                            l = l & "o]"
                        Else
                            l = l & "o "
                        End If
                End Select
            Next i
            TestoFrame = TestoFrame & l & Format(DG - j, "00") & vbCrLf
        Next j
        l = "  "
        For i = 1 To DG
            l = l & " " & Mid(Coordinate, i, 1)
        Next
        ' The footer line has no trailing line break; SaveVK adds one after each block.
        TestoFrame = TestoFrame & l
        Return TestoFrame
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing is sent or when sending is left to the timer; otherwise
    ''' it returns VKTVstarter's result.
    ''' </summary>
    Public Function SaveVKTV(ByVal Terminare As Boolean, ByVal Async As Boolean) As String
        Dim Esito As String
        Esito = ""

        ' Finishing, a loaded .vk or the end of the analysis bypass the minimum-positions check below; Terminare
        ' serves nothing else.
        Terminare = Terminare Or CaricatoVK Or (Status = S_End)
        If (lstMosse.Rows.Count < 2) And (Terminare = False) Then
            Return Esito
        End If

        If String.IsNullOrEmpty(VKTV.GameID) Then
            Return Esito

        Else

            ' VKTVstrings 0 to 5 hold White rank, Black rank, result, komi, handicap and rules, in
            ' that order.
            VKTVstrings(0) = cboRankBianco.Text

            VKTVstrings(1) = cboRankNero.Text
            VKTVstrings(2) = cboEsito.Text
            VKTVstrings(3) = cboKomi.Text

            ' A handicap index k > 0 is stored as k + 1, so index 1 gives "2". Index 0 leaves the
            ' field empty.
            If cboHandicap.SelectedIndex > 0 Then
                VKTVstrings(4) = Format(cboHandicap.SelectedIndex + 1)
            Else
                VKTVstrings(4) = ""
            End If

            ' Custom rules send Regole.Nome; any other choice maps cboRegoleV.Text through DKey
            ' and D with en. In both cases a closing "]" is appended.
            If cboRegoleV.SelectedIndex <> R_Personalizzato Then
                VKTVstrings(5) = D(DKey(cboRegoleV.Text, L), en) & "]"
            Else
                VKTVstrings(5) = Regole.Nome & "]"
            End If
        End If

        ' With Async, VKTVstrings is already filled when tmrVKTV is enabled, and the call returns
        ' at once.
        If Async Then
            tmrVKTV.Enabled = True
            Return Esito

        Else
            Cursor = Cursors.WaitCursor
            Esito = VKTVstarter()
            Cursor = Cursors.Default
            Return Esito
        End If

    End Function

    ''' <summary>
    ''' Shows cmdPosizioneNero and then blocks the caller, while still pumping window messages every
    ''' Pausa milliseconds, until other code hides the button.
    ''' </summary>
    Private Sub SceltaPosizioneNero()
        cmdPosizioneNero.Visible = True
        DisegnaPosN(Status = S_End)

        Do While cmdPosizioneNero.Visible
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(Pausa)
        Loop
    End Sub

    ''' <summary>
    ''' Returns Black's margin over White after komi, positive when Black leads, or ±1000 for a game
    ''' judged unfinished. It reads board and Regole from the form; its DG1 parameter hides the
    ''' form's field of that name.
    ''' </summary>
    Private Function ScoreCompute(ByVal DG1 As Integer, ByVal Territorio As Boolean, ByVal Komi As Double, ByVal Handicap As Integer, ByVal Bianche As Integer, ByVal Nere As Integer) As Double
        ' Each empty region of board(,) (1 Black, -1 White) bordered by one colour only is that
        ' colour's territory; one touching both colours, or none, is neutral. Index 0 is White, 1 Black.
        Dim Visto(DG1, DG1) As Boolean, Pila As New Stack(Of Point)
        Dim Pietre(1), Territori(1), Neutri, Area, Confini As Integer
        Dim Punti As Double
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                If board(x, y) <> 0 Then
                    ' Integer division maps colour to index: (1 + 1) \ 2 = 1 for Black and (-1 +
                    ' 1) \ 2 = 0 for White.
                    Pietre((board(x, y) + 1) \ 2) += 1
                ElseIf Not Visto(x, y) Then
                    Area = 0 : Confini = 0
                    ' An explicit stack replaces recursion, and each point is marked when pushed,
                    ' so every empty point is counted in exactly one region.
                    Visto(x, y) = True : Pila.Push(New Point(x, y))
                    Do While Pila.Count > 0
                        Dim p As Point = Pila.Pop()
                        Area += 1
                        For Each v As Point In {New Point(p.X - 1, p.Y), New Point(p.X + 1, p.Y), New Point(p.X, p.Y - 1), New Point(p.X, p.Y + 1)}
                            ' Neighbours off the board are skipped, so the edge borders neither
                            ' colour.
                            If v.X < 0 Or v.Y < 0 Or v.X > DG1 Or v.Y > DG1 Then Continue For
                            If board(v.X, v.Y) <> 0 Then
                                ' 2 marks a black border, 1 a white one.
                                Confini = Confini Or (3 + board(v.X, v.Y)) \ 2
                            ElseIf Not Visto(v.X, v.Y) Then
                                Visto(v.X, v.Y) = True : Pila.Push(v)
                            End If
                        Next
                    Loop
                    ' Confini is the OR of the border marks: 3 means both colours touch the region
                    ' and 0 means no stone does; Case Else makes both of these neutral.
                    Select Case Confini
                        Case 2 : Territori(1) += Area
                        Case 1 : Territori(0) += Area
                        Case Else : Neutri += Area
                    End Select
                End If
            Next
        Next
        If Territorio Then
            ' Prisoners are the stones each side played less those still on the board; handicap
            ' stones set on hoshi are not among Black's moves.
            If Regole.HandicapInHoshi And H.InHoshi Then Nere += Handicap
            ' Example: Black territory 20, White 15; White played 50 and has 48 on the board,
            ' Black played 51 and has 47 on it. The result is 20 - 15 + 2 - 4 = 3.
            Punti = Territori(1) - Territori(0) + (Bianche - Pietre(0)) - (Nere - Pietre(1))
        Else
            ' Area scoring gives White a point for each handicap stone.
            Punti = Pietre(1) + Territori(1) - Pietre(0) - Territori(0) - Handicap
        End If
        ' Example: a margin of 3 with komi 6.5 gives -3.5, a White win. With DG1 = 18, more than
        ' 19 neutral points and that margin returns -1000.
        Punti -= Komi
        ' More neutral points than one line of the board means an unfinished game, which the side
        ' ahead has likely won by resignation.
        If Neutri > DG1 + 1 And Punti <> 0 Then Return 1000 * Math.Sign(Punti)
        Return Punti
    End Function

    ''' <summary>
    ''' Gives the sign of the cross product of P1→P2 and P1→P: 0 when P lies on the line, and
    ''' opposite signs on opposite sides. For example, P1 = (0,0), P2 = (1,0), P = (0,1) gives 1·1 −
    ''' 0·0 = 1.
    ''' </summary>
    Private Function Semipiano(ByVal P1 As Drawing.PointF, ByVal P2 As Drawing.PointF, ByVal P As Drawing.PointF) As Integer
        Return Math.Sign((P2.X - P1.X) * (P.Y - P1.Y) - (P2.Y - P1.Y) * (P.X - P1.X))
    End Function

    ''' <summary>
    ''' Projects board point (x, y) at height 0 and at height 2·z/DG1 through PV, and returns the
    ''' pixel offset between the two, rounded by CInt. With DG1 = 18, z = 9 means a height of 1.
    ''' </summary>
    Private Function ShiftLocale(ByVal PV As Point7D, ByVal x As Integer, ByVal y As Integer, ByVal z As Double) As Size
        Dim P0, P1, P As PointF

        P = PdVPiantaDaGoban(New PointF(x, y), LatoOrtogonale)
        P0 = PdVFrameDaPianta(P.X, P.Y, 0, PV)
        P1 = PdVFrameDaPianta(P.X, P.Y, 2 * z / DG1, PV)
        Return New Size(CInt(P1.X - P0.X), CInt(P1.Y - P0.Y))
    End Function

    ''' <summary>
    ''' With the Otsu flag, CvInvoke.Threshold chooses the level from the grey histogram and ignores
    ''' the 255 passed in, returning the chosen level. The thresholded image is discarded, and only
    ''' that level is returned, rounded. img is not modified.
    ''' </summary>
    Private Function SogliaOtsu(ByRef img As Image(Of Bgr, Byte)) As Integer
        Dim GraySrc As Image(Of Gray, Byte)
        Dim New_Threshold As Image(Of Gray, Byte)
        Dim Soglia As Double

        GraySrc = img.Convert(Of Gray, Byte)()
        New_Threshold = img.Convert(Of Gray, Byte)()
        Soglia = CvInvoke.Threshold(GraySrc, New_Threshold, 255, 0, ThresholdType.Otsu)
        GraySrc.Dispose()
        New_Threshold.Dispose()
        Return CInt(Soglia)
    End Function

End Class
