' Records played moves into the shared game state and the move list, builds file names, converts
' the move list to and from the OGS move-string form, and models the board's perspective from the
' camera frame. MossaOK writes everything at index Numero of the Partita arrays, then copies that
' position to Numero+1 and advances Numero, so each call leaves the next slot ready for the
' following move. The perspective routines read the four corner intersections in Goban. PdV picks
' a viewpoint and fills the per-intersection shift table SG. PdVGobanDaFrame maps a frame pixel to
' grid coordinates through cross-ratios and PdVGobanDaPianta.
Imports System.IO
Imports System.Threading
Imports System.Net.Dns
Imports System.Math
Imports System.Text.Json
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.UI
Imports System.Runtime.InteropServices
Imports Emgu.CV.Util

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Single-bit flag inside the Avvisi bitmask, so it can be tested with And, set with Or and
    ''' cleared with a mask without touching other flags.
    ''' </summary>
    Const I_PietraInserita As Integer = &H100

#Region "Midi"
    ''' <summary>
    ''' Stores the window state and bounds in FormStatus(0..4) before any change, so the
    ''' pre-maximize values are kept. DoEvents lets the form finish its resize layout before the
    ''' caller continues.
    ''' </summary>
    Private Sub MassimizzaForm()
        FormStatus(0) = WindowState
        FormStatus(1) = Left
        FormStatus(2) = Top
        FormStatus(3) = Width
        FormStatus(4) = Height
        If chkMassimizza.Checked Then
            If WindowState <> FormWindowState.Maximized Then WindowState = FormWindowState.Maximized
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Euclidean distance between two points. P0 defaults to (0,0), so a single argument gives the
    ''' vector length: (3,4) gives 5.
    ''' </summary>
    Private Function Modulo(ByVal P1 As PointF, Optional ByVal P0 As PointF = Nothing) As Double
        Return Sqrt((P1.X - P0.X) * (P1.X - P0.X) + (P1.Y - P0.Y) * (P1.Y - P0.Y))
    End Function
    ''' <summary>
    ''' Colore 0 means the colour is derived from the move numbering, -1 forces White and 1 forces
    ''' Black. The method must write everything at index Numero before the copy-and-advance at its
    ''' end.
    ''' </summary>
    Private Sub MossaOK(ByVal mossa As Point,
                        Optional ByVal Colore As Integer = 0,
                        Optional ByVal Accoda As Boolean = False,
                        Optional ByVal AvvisiDaInserire As Integer = 0,
                        Optional ByVal AggiornaBarraDiStato As Boolean = True,
                        Optional ByVal PermettiBeep As Boolean = True,
                        Optional ByVal PermettiVKTV As Boolean = True)
        Dim Freq As Integer = 880 * 2 'Corrisponde alla nota A5, quindi un'ottava sopra A4=440Hz
        Dim k As Integer
        Dim NumMossa As Integer
        Dim Segno As String = ""

        ' The frame index is stored unless the game came from a loaded file (CaricatoVK).
        Catturate.Clear()
        If Not CaricatoVK Then Partita.Fotogramma(Numero) = IndiceFotogramma()
        Partita.Mossa(Numero) = mossa
        'Tracciatura dell'eventuale cattura
        'Preavvisi: 1 = mossa prevista sostituita, 2 = pietra inserita in sostituzione
        'Avvisi: 256 = I_PietraInserita + 16 = previsione

        For k = 0 To lstMosse.Rows.Count - 3
            ' Clears pending pre-warnings except those on the last two rows, which the insertion
            ' logic below still reads.
            Preavvisi(k) = 0
        Next k

        ' A stone insertion is not flagged at once. If the previous row has neither flag nor
        ' pending pre-warning, the flag is removed from this move and a pre-warning is parked on
        ' the new row. If the previous row already carried that pre-warning, the previous move is
        ' flagged, and this one keeps its flag.
        If (AvvisiDaInserire And I_PietraInserita) = I_PietraInserita AndAlso lstMosse.Rows.Count > 1 Then 'se è inserimento di pietra
            If (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_SequenzaDaVerificare + I_PietraInserita) = 0 And Preavvisi(lstMosse.Rows.Count - 2) = 0 Then
                ' Integer.MaxValue minus the flag is a mask of every non-sign bit except that one.
                ' For example, &H110 becomes &H010.
                AvvisiDaInserire = AvvisiDaInserire And (Integer.MaxValue - I_PietraInserita)
                Preavvisi(lstMosse.Rows.Count - 1) = 1
            ElseIf Preavvisi(lstMosse.Rows.Count - 2) = 1 Then
                Partita.Avvisi(lstMosse.Rows.Count - 2) = Partita.Avvisi(lstMosse.Rows.Count - 2) Or I_PietraInserita
            End If
        End If

        If mossa <> Passo Then
            ' White maps to -1 and any other colour to 1 on the board.
            If Colore = 0 Then
                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                    Partita.Posizione(mossa.X, mossa.Y, Numero) = -1
                Else
                    Partita.Posizione(mossa.X, mossa.Y, Numero) = 1
                End If
            Else
                Partita.Posizione(mossa.X, mossa.Y, Numero) = Colore
            End If
            If Not CaricatoVK Then
                If Catturate.Contains(New Point3D With {.P = mossa, .N = Numero}) Then Catturate.Remove(New Point3D With {.P = mossa, .N = Numero})
                k = CheckCatture(mossa.X, mossa.Y, Numero)
            Else
                k = CheckCatture(mossa.X, mossa.Y, Numero)
            End If
            ' CheckCatture returns capture flags, which are OR-ed into the warnings only when
            ' positive.
            If k > 0 Then AvvisiDaInserire = AvvisiDaInserire Or k
        End If

        If mossa <> Passo Then AvvisiDaInserire = AvvisiDaInserire Or CheckKo(Numero)
        If chkBeep.Checked Then
            If PermettiBeep AndAlso Not Accoda Then
                ' Black, stored as 1, beeps at half the base frequency (880 Hz). White beeps at
                ' 1760 Hz.
                If Partita.Posizione(mossa.X, mossa.Y, Numero) = 1 Then Freq = Freq \ 2
                Console.Beep(Freq, 200)
            End If
        End If
        If Not Manuale Then
            ' While waiting for White's first move, the row count is used directly. Otherwise
            ' NumeroMossa discounts handicap stones placed on the star points.
            If Fase = F_AttesaPrimaBianca Then
                NumMossa = lstMosse.Rows.Count 'Numerazione diretta nella fase 2
            Else
                NumMossa = NumeroMossa(Numero) 'Determinazione del progressivo attendibile, SINO A Numero 
            End If
            ' Format "  000" pads with zeros, so move 7 becomes "  007.". A number of 0 leaves the
            ' label empty.
            If NumMossa > 0 Then Segno = Format(NumMossa, "  000") & "."
            Select Case Colore
                Case -1
                    lstMosse.Rows.Add(New Object() {Segno, " " & D("W", -1) & ": " & XY2Go(mossa.X, mossa.Y, -1)})
                Case 1
                    lstMosse.Rows.Add(New Object() {Segno, " " & D("B", -1) & ": " & XY2Go(mossa.X, mossa.Y, -1)})
                Case Else
                    lstMosse.Rows.Add(New Object() {Segno, " " & XY2Go(mossa.X, mossa.Y, NumMossa)})
            End Select
            ' The warnings are stored only when a list row was added. In manual mode, Avvisi at
            ' this index is left untouched.
            Partita.Avvisi(Numero) = AvvisiDaInserire
            ' Selects the row just added, which is the second-to-last, clamped to 0 for a one-row
            ' grid.
            If Not CaricatoVK Then lstMosse.CurrentCell = lstMosse.Rows(Max(0, lstMosse.Rows.Count - 2)).Cells(1)
        End If

        RicoloraLista(True)
        Consecut = 0 'Azzeramento totale e non automatico
        If Not Manuale And Not CaricatoVK And AggiornaBarraDiStato Then
            If Accoda Then
                BarraDiStato(", ", True, False)
            ElseIf Analisi = A_File Then
                ' During file analysis, the timestamp is the video position (PosMsec divided by
                ' 1000, in seconds), not the wall clock.
                BarraDiStato("[" & FormattaTempo(CaptureZ.GetCaptureProperty(CapProp.PosMsec) / 1000, False, False) & "] ", False, False)
            Else
                BarraDiStato(Format(Now, "[HH:mm:ss] "), False, False)
            End If
            If Colore = 0 Then
                If ColoreMossa(NumeroMossa()) = D("W", -1) Then
                    BarraDiStato(D("### played ", -1).Replace("###", D("White", -1)), True, False)
                Else
                    BarraDiStato(D("### played ", -1).Replace("###", D("Black", -1)), True, False)
                End If
            ElseIf Colore = -1 Then
                BarraDiStato(D("### played ", -1).Replace("###", D("White", -1)), True, False)
            Else
                BarraDiStato(D("### played ", -1).Replace("###", D("Black", -1)), True, False)
            End If
            BarraDiStato(XY2Go(mossa.X, mossa.Y, -1), True, False)
            ' Any non-zero warning mask is turned into text and appended in parentheses.
            If AvvisiDaInserire Then BarraDiStato(AvvisiTestuali(AvvisiDaInserire, " (", ")"), True, False)
        End If
        If VKTV.FTPEnabled Then
            If PermettiVKTV Then SaveVKTV(False, True)
        End If
        ' Copies the board, the 2x2 Vertici block and the frame index into the next slot before
        ' advancing Numero, so the next move starts from this position.
        CopiaPosizione(Numero, Numero + 1)
        For k = 0 To 1
            For NumMossa = 0 To 1
                Partita.Vertici(k, NumMossa, Numero + 1) = Partita.Vertici(k, NumMossa, Numero)
            Next NumMossa
        Next k
        Partita.Fotogramma(Numero + 1) = Partita.Fotogramma(Numero)
        Numero += 1
        ' ReDim discards the old contents and leaves a fresh (DG1+1) by (DG1+1) array of zeros.
        ReDim PrimoTime(DG1, DG1)
    End Sub
    Private Sub MostraCella(ByVal i As Integer)
        ' Negative indexes count from the end: -1 selects the last row. The current cell is
        ' clamped to the row range. Any exception thrown by the grid is ignored.
        If i < 0 Then i += lstMosse.Rows.Count
        Try
            lstMosse.CurrentCell = lstMosse.Rows(Max(0, Min(i, lstMosse.Rows.Count - 1))).Cells(1)
            If Not lstMosse.CurrentCell.Displayed Then lstMosse.FirstDisplayedScrollingRowIndex = i
        Catch ex As Exception

        End Try
    End Sub
    Private Sub MostraRisultati() 'Da non confondere con chkMostraRisultati 
        ' Compares the top margin (smallest Y of the two corners with second index 0) with the
        ' bottom margin (image height minus the other corners' Y). The button goes on the wider
        ' side, anchored to that edge.
        If Min(Goban(0, 0).Y, Goban(DG1, 0).Y) > Min(picFrame.Image.Height - Goban(0, DG1).Y, picFrame.Image.Height - Goban(DG1, DG1).Y) Then
            cmdScoreOK.Top = picFrame.Top - 1
            cmdScoreOK.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        Else
            cmdScoreOK.Top = picFrame.Top + picFrame.Height - cmdScoreOK.Height + 2
            cmdScoreOK.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        End If
        cmdScoreOK.Text = D("The estimated result of the game is: ", -1) & vbCrLf &
                          D("evaluation in progress... please, wait!", -1)
        cmdScoreOK.Enabled = False
        cmdScoreOK.Visible = True
        Cursor = Cursors.WaitCursor
        ' Lets the waiting text and cursor paint before CalcolaEsito blocks the UI thread.
        Application.DoEvents()
        cmdScoreOK.Text = CalcolaEsito(True)
        cmdScoreOK.Enabled = True
        Cursor = Cursors.Default
    End Sub
    Public Function NoCaratteriVietati(ByVal a As Char, Optional ByVal EliminaGraffe As Boolean = False) As Char
        ' Assigning "" to a Char yields character code 0. NoCaratteriVietatiDaStringa relies on
        ' this to detect a removed character.
        If (a = Chr(34)) Or (InStr("\/:*?<>|[]", a) > 0) Then a = "" 'Carattere proibito in Windows
        If EliminaGraffe Then If (a = "{") Or (a = "}") Then a = ""
        Return a
    End Function
    Private Function NoCaratteriVietatiDaStringa(ByVal Testo As String, Optional ByVal Sostituto As String = "") As String
        Dim i As Integer
        Dim Pulito As String = ""
        Dim t As Integer

        ' Each character is checked one at a time. A removed character (code 0) is replaced by
        ' Sostituto, which defaults to nothing.
        For i = 1 To Len(Testo)
            t = AscW(NoCaratteriVietati(GetChar(Testo, i)))
            If t > 0 Then
                Pulito += ChrW(t)
            Else
                Pulito += Sostituto
            End If
        Next i
        Return Pulito
    End Function
    Public Function NomeFileCompleto(ByVal EstensioneConPunto As String, ByVal Nuovo As Boolean) As String
        Dim k As Integer = 1
        Dim Nome As String

        ' The folder text and the game ID are concatenated as they stand, with no separator added.
        If Not String.IsNullOrEmpty(txtDestinazione.Text) Then
            Nome = txtDestinazione.Text
        Else
            Nome = HomePath
        End If
        Nome &= VKTV.GameID & EstensioneConPunto
        ' Finds the first free suffix k starting at 1. If g.sgf and g_01.sgf exist, k becomes 2.
        ' Nuovo then returns g_02.sgf, otherwise it returns the newest existing file, g_01.sgf.
        ' When no suffixed file exists, the plain name is returned.
        If File.Exists(Nome) Then
            While File.Exists(NomeFileConSuffisso(Nome, k))
                k += 1
            End While
            If Nuovo Then
                Return NomeFileConSuffisso(Nome, k)
            ElseIf k = 1 Then
                Return Nome
            Else
                Return NomeFileConSuffisso(Nome, k - 1)
            End If
        Else
            Return Nome
        End If
    End Function
    Private Function NomeFileConSuffisso(ByVal Nome As String, ByVal Suffisso As Integer) As String
        ' Inserts "_NN" before the last dot: ("g.sgf", 3) gives "g_03.sgf". A name without a dot
        ' comes back unchanged.
        Dim i As Integer = InStrRev(Nome, ".")
        If i > 0 Then
            Return Strings.Left(Nome, i - 1) & "_" & Format(Suffisso, "00") & Strings.Right(Nome, Len(Nome) - i + 1)
        End If
        Return Nome
    End Function
    Private Function NumeroMossa(Optional ByVal IndiceLista As Integer = -1) As Integer
        'Restituisce il numero effettivo sintetico della mossa identificata in lista nella linea IndiceLista
        Dim HEff As Integer = 0 'Handicap effettivo

        ' The default index points to the second-to-last grid row.
        If IndiceLista < 0 Then IndiceLista = lstMosse.Rows.Count - 2
        If Regole.HandicapInHoshi And H.InHoshi Then HEff = H.Pietre
        ' Handicap stones on the star points are not counted: row index 10 with 4 such stones
        ' gives 7. The result never goes below 0.
        Return Max(IndiceLista + 1 - HEff, 0)
    End Function
    Private Function OGSConvertSGF(ByVal OriginalSGF As String) As String
        Dim i As Integer, k As Integer
        Dim Giocatori() As String = {"B", "W"}
        Dim NuovaSGF As String = ""

        ' Drops the header up to the first ";" after the rules property. Then brackets and line
        ' breaks are removed and empty "[]" passes are widened, so every move is exactly 6
        ' characters, like ";B[dd]".
        i = InStr(OriginalSGF, "RU[")
        If i > 0 Then
            i = InStr(i, OriginalSGF, ";")
            If i > 0 Then OriginalSGF = Mid(OriginalSGF, i)
        End If
        OriginalSGF = OriginalSGF.Replace("(", "").Replace(")", "").Replace(vbCr, "").Replace(vbLf, "").Replace("[]", "[  ]")
        ' A length that is not a multiple of 6 cannot be split into moves, so an empty string is
        ' returned.
        If Len(OriginalSGF) / 6 <> Len(OriginalSGF) \ 6 Then
            OGSConvertSGF = ""
            Exit Function
        End If
        For i = 0 To Len(OriginalSGF) \ 6 - 1
            k = Len(NuovaSGF) \ 6
            ' Enforces alternation. If the move's colour differs from the one expected at this
            ' point, a pass for the expected colour is inserted first. For example, ";B[dd];B[pp]"
            ' becomes ";B[dd];W[  ];B[pp]".
            If Mid(OriginalSGF, i * 6 + 2, 1) <> Giocatori(k Mod 2) Then NuovaSGF &= ";" & Giocatori(k Mod 2) & "[  ]"
            NuovaSGF &= Mid(OriginalSGF, i * 6 + 1, 6)
        Next i
        OGSConvertSGF = NuovaSGF
    End Function
    Private Function OGSEqualMoves(ByVal SGF1 As String, ByVal SGF2 As String) As Integer
        ' Returns the count of leading 6-character moves the two strings share, trying the longest
        ' prefix first. ";B[dd];W[pp]" and ";B[dd];W[pq]" give 1.
        For k As Integer = Min(Len(SGF1), Len(SGF2)) \ 6 To 1 Step -1
            If Strings.Left(SGF1, k * 6) = Strings.Left(SGF2, k * 6) Then Return k
        Next k
        Return 0
    End Function
    Private Function OGSExitMessage() As String
        Dim msg As String

        ' Sets the shared OGSBlackResigns flag even when no message is returned: Black resigns
        ' unless the result starts with "B+".
        OGSBlackResigns = Not cboEsito.Text.StartsWith(D("B+", -1))
        If OGSBlackResigns Then
            msg = D("W+Resign", -1)
        Else
            msg = D("B+Resign", -1)
        End If
        ' The warning is returned only when an OGS game exists and no result has been entered.
        If VKTV.OGSGameID <> "" AndAlso cboEsito.Text = "" Then Return D("The game on OGS will be ended with ""$$$"". If that is not the real outcome, please fill in the ""Game details / Result:"" field before closing VideoKifu, so that the correct outcome is saved in the game chat.", -1).Replace("$$$", msg) & vbCrLf & vbCrLf
        Return ""
    End Function
    Private Function OGSGetJsonField(ByVal FieldName As String, ByVal JsonString As String, Optional ByVal FieldType As String = "String") As String
        Dim s As String = ""

        Try
            Dim Doc As JsonDocument = JsonDocument.Parse(JsonString)
            Dim rootElement As JsonElement = Doc.RootElement

            ' An unrecognised FieldType returns "". Parse or lookup failures return "Error: " plus
            ' the message instead of throwing, so callers must check for that prefix.
            Select Case FieldType
                Case "ArrayLength"
                    s = CStr(rootElement.GetProperty(FieldName).GetArrayLength)
                Case "Integer"
                    s = CStr(rootElement.GetProperty(FieldName).GetInt32)
                Case "String"
                    s = rootElement.GetProperty(FieldName).GetString
            End Select
        Catch ex As Exception
            s = "Error: " & ex.Message
        End Try
        Return s
    End Function
    Private Function OGSList2SGF() As String
        Dim i As Integer
        Dim Segno As String, Giocatore As String, StrX As String
        Dim SGF As String = ""

        Try
            ' Each row's text is read as "W: <letter><number>" for White and as Black otherwise.
            ' The last grid row is skipped.
            For i = 0 To lstMosse.Rows.Count - 2
                Segno = UCase(Trim(lstMosse(1, i).Value))
                If Strings.Left(Segno, 2) = D("W", -1) & ":" Then
                    Giocatore = "W"
                Else
                    Giocatore = "B"
                End If
                Segno = Trim(Strings.Right(Segno, Len(Segno) - 2))
                If Segno = UCase(D("Pass", -1)) Or String.IsNullOrEmpty(Segno) Then ' Segno è il contenuto effettivo dopo la parte del giocatore: pareva ovvio che fosse un passo, se è vuoto...
                    StrX = "  "
                Else
                    ' The column letter's 1-based position in Coordinate becomes 'a', 'b', and so
                    ' on. Row number N becomes character 97+DG-N, so N = DG maps to 'a'.
                    StrX = ChrW(InStr(Coordinate, Strings.Left(Segno, 1)) + 96) & ChrW(97 + DG - CInt(Val(Strings.Right(Segno, Len(Segno) - 1))))
                End If
                SGF &= ";" & Giocatore & "[" & StrX & "]"
            Next i
            ' Trailing passes are stripped so they are not sent as moves. Any exception in the
            ' conversion yields "".
            While SGF.EndsWith(";B[  ]") Or SGF.EndsWith(";W[  ]")
                SGF = Strings.Left(SGF, Len(SGF) - 6) 'Rimozione degli ultimi passi
            End While
        Catch ex As Exception
            SGF = ""
        End Try
        Return SGF
    End Function
    Private Sub OGSReset(ByVal ResetAll As Boolean)
        ' Restores the per-player OGS credentials and chat state. ResetAll also clears the game
        ' and challenge identifiers and disables OGS.
        VKTV.OGSBlackID = "1000002"
        VKTV.OGSBlackJWT = ""
        VKTV.OGSBlackPassword = "OGS_BLACK_PASSWORD"
        VKTV.OGSBlackToken = ""
        VKTV.OGSBlackUsername = "demoplayer1"
        VKTV.OGSChat.Message = ""
        VKTV.OGSChat.Sent = True
        VKTV.OGSTimeout = 2001
        VKTV.OGSWhiteID = "1000001"
        VKTV.OGSWhiteJWT = ""
        VKTV.OGSWhitePassword = "OGS_WHITE_PASSWORD"
        VKTV.OGSWhiteToken = ""
        VKTV.OGSWhiteUsername = "demoplayer2"
        If ResetAll Then
            VKTV.OGSChallengeID = ""
            VKTV.OGSEnabled = False
            VKTV.OGSGameID = ""
            VKTV.OGSLastSGF = ""
            VKTV.OGSRules = ""
        End If
    End Sub
    Public Sub OGSTimersManagement()
        If Status <= S_Start Then Exit Sub
        If VKTV.OGSEnabled Then
            If OGSTimer Is Nothing Then
                ' The six rule names are indexed by the rules combo's SelectedIndex, which must
                ' therefore lie between 0 and 5.
                Dim OGSRules As String() = {"aga", "chinese", "japanese", "ing", "nz", "japanese"}
                VKTV.OGSRules = OGSRules(cboRegoleV.SelectedIndex)
                ' The callback first fires after 6 s and then every 12 s on a thread-pool thread,
                ' not on the UI thread.
                OGSTimer = New Threading.Timer(AddressOf OGSTimerCallback, Nothing, 6000, 12000)
            End If
            If Not (tmrOGSChat.Enabled) Then tmrOGSChat.Enabled = True
        Else
            If OGSTimer IsNot Nothing Then
                ' Disposing and clearing the reference lets a later enable create a fresh timer.
                OGSTimer.Dispose()
                OGSTimer = Nothing
            End If
        End If
    End Sub
    Private Sub OutlinedPrint(ByRef gr As Graphics, ByRef f As Font, ByVal Testo As String, ByVal Punto As Point, Optional ByVal Nero As Boolean = True)
        ' Draws the text four times in white at the diagonal offsets (±1, ±1) to form a halo. The
        ' black text on top is optional.
        For i As Integer = -1 To 1 Step +2
            For k As Integer = -1 To 1 Step +2
                gr.DrawString(Testo, f, Brushes.White, Punto.X + i, Punto.Y + k)
            Next k
        Next i
        If Nero Then
            gr.DrawString(Testo, f, Brushes.Black, Punto.X + 0, Punto.Y + 0)
        End If
    End Sub
#End Region
#Region "Prospettiva"
    Private Function PdV() As Point7D 'Se individua l'angolatura, restituisce Z=10. Se individua la prospettiva, cerca al primo giro la skewness migliore, e al secondo giro corregge r
        Dim i As Integer
        Dim k As Integer
        Dim Migliore As Integer = 0
        Dim Qualità() As Double = {
            1.0771349862258954,
            0.928388746803069,
            1.0381483069009858,
            0.9632535094962841,
            1, 23 / 21, 21 / 23
        }
        Dim Qua() As String = {
            "JA-",
            "JA|",
            "ZH-",
            "ZH|",
            "[Q]",
            "UJ-",
            "UJ|"
        }
        Dim Norma(UBound(Qualità)) As Double
        Dim NormaMigliore As Double = Double.PositiveInfinity
        Dim vPdV7D(UBound(Qualità)) As Point7D
        Dim PdVFine As Boolean = False
        Dim DataOra As DateTime = Now

        ' When both pairs of opposite edges differ in angle by less than PI/90 (2 degrees), the
        ' view is treated as orthogonal. Z = 10 marks this case.
        If Abs(PdVAngolo(Goban(0, DG1), Goban(0, 0), Goban(DG1, DG1), Goban(DG1, 0))) < PI / 90 _
           And Abs(PdVAngolo(Goban(DG1, 0), Goban(0, 0), Goban(DG1, DG1), Goban(0, DG1))) < PI / 90 Then
            ' The aspect ratio is the length across the middle row divided by the length across
            ' the middle column.
            LatoOrtogonale = Modulo(Goban(DG1, DG1 \ 2), Goban(0, DG1 \ 2)) / Modulo(Goban(DG1 \ 2, 0), Goban(DG1 \ 2, DG1)) 'É possibile superare il limite DG1
            Qua(Migliore) = Format(LatoOrtogonale, "0.000")
            vPdV7D(Migliore).C = DuRette(Goban(0, 0), Goban(DG1, DG1), Goban(DG1, 0), Goban(0, DG1))
            ' The diagonal divided by sqrt(4+4L²) equals half of the column-side length. With
            ' sides 12 and 10 (L = 1.2), the diagonal is 15.62, sqrt(9.76) is 3.124, and r = 5.
            vPdV7D(Migliore).r = Modulo(Goban(DG1, DG1), Goban(0, 0)) / Sqrt(4 + 4 * LatoOrtogonale * LatoOrtogonale)
            ' The skew is the middle row's angle against the horizontal axis.
            vPdV7D(Migliore).Skew = PdVAngolo(Goban(DG1, DG1 \ 2), Goban(0, DG1 \ 2), New PointF(100, 0), New PointF(0, 0))
            vPdV7D(Migliore).X = vPdV7D(Migliore).C.X
            vPdV7D(Migliore).Y = vPdV7D(Migliore).C.Y
            vPdV7D(Migliore).Z = 10
        Else
            ' Otherwise PdVMain is run for every candidate aspect ratio, and the one with the
            ' smallest PdVNorma wins. On a tie, the earlier candidate is kept.
            For k = 0 To UBound(Qualità)
                vPdV7D(k) = PdVMain(Qualità(k))
                Norma(k) = PdVNorma(vPdV7D(k), Qualità(k))
            Next k
            For k = 0 To UBound(Qualità)
                If Norma(k) < NormaMigliore Then
                    NormaMigliore = Norma(k)
                    Migliore = k
                End If
            Next k
            ' A winner with negative X is replaced by the stored PdV7D, provided that one has a
            ' nonzero r.
            If vPdV7D(Migliore).X < 0 And PdV7D.r <> 0 Then
                vPdV7D(Migliore) = PdV7D
            Else
                LatoOrtogonale = Qualità(Migliore)
            End If
        End If
        PdV = vPdV7D(Migliore)

        'Individuazione dei limiti di Goban

        For i = 0 To DG1
            For k = 0 To DG1
                ' Fills the per-intersection shift table. If any shift exceeds the largest stone
                ' size at the centre, or the view is orthogonal, every shift is reset to zero.
                SG(i, k) = ShiftLocale(vPdV7D(Migliore), i, k, 1 / 6)
                If Modulo(CType(SG(i, k), Point)) > DimensionePietra(DG1 \ 2, DG1 \ 2, D_DimensioneMaxSuGriglia) Then PdVFine = True
            Next k
        Next i
        If Abs(PdVAngolo(Goban(0, DG1), Goban(0, 0), Goban(DG1, DG1), Goban(DG1, 0))) < PI / 90 _
           And Abs(PdVAngolo(Goban(DG1, 0), Goban(0, 0), Goban(DG1, DG1), Goban(0, DG1))) < PI / 90 Then PdVFine = True
        If PdVFine Then
            For i = 0 To DG1
                For k = 0 To DG1
                    SG(i, k) = New Size(0, 0)
                Next k
            Next i
        End If
    End Function
    ''' <summary>
    ''' Returns the direction angle of S2-S1 minus that of E2-E1. Atan is corrected by ±PI for
    ''' negative X, as with Atan2. S=(1,1) and E=(1,0) give PI/4. The difference is not wrapped, so
    ''' it can exceed PI in size.
    ''' </summary>
    Private Function PdVAngolo(ByVal S2 As PointF, ByVal S1 As PointF, ByVal E2 As PointF, ByVal E1 As PointF) As Double
        Dim S As New PointF(S2.X - S1.X, S2.Y - S1.Y)
        Dim ThetaS As Double = 0
        Dim E As New PointF(E2.X - E1.X, E2.Y - E1.Y)
        Dim ThetaE As Double = 0

        Try
            If S.X > 0 Then
                ThetaS = Atan(S.Y / S.X)
            ElseIf S.X < 0 Then
                ThetaS = Atan(S.Y / S.X) + If(S.Y < 0, -PI, PI)
            Else
                ThetaS = Sign(S.Y) * PiQuarti(2)
            End If
            If E.X > 0 Then
                ThetaE = Atan(E.Y / E.X)
            ElseIf E.X < 0 Then
                ThetaE = Atan(E.Y / E.X) + If(E.Y < 0, -PI, PI)
            Else
                ThetaE = Sign(E.Y) * PiQuarti(2)
            End If
        Catch ex As Exception

        End Try
        Return ThetaS - ThetaE
    End Function
    Private Function PdVBirapporto(ByVal P As Double, ByVal Uno As Double, ByVal Zero As Double, ByVal Infinito As Double) As Double
        'Restituisce il valore del punto P nell'asse in cui Uno risulta entro lo spazio Infinito-Picco, essendo l'ascissa "zero" un'ascissa fittizia che passa tra Zero e l'ordinata Infinito
        Try
            ' Cross-ratio: P = Zero gives 0, P = Uno gives 1, and P approaching Infinito grows
            ' without bound. P=3, Uno=2, Zero=0, Infinito=10 gives -24/-14 ≈ 1.714.
            Return ((P - Zero) * (Uno - Infinito)) / ((P - Infinito) * (Uno - Zero))
        Catch ex As Exception
            Return Infinito
        End Try
    End Function
    Private Function PdVFrameDaPianta(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef P As Point7D) As PointF
        Dim Pt = PdVProiezione(x, y, z, P)

        ' Moves the origin to the frame centre and flips Y, because image rows grow downward. In a
        ' 640x480 frame, (10,20) maps to (330,220).
        Return New PointF(FrameBN.Width / 2 + Pt.X, FrameBN.Height / 2 - Pt.Y) 'Map della prospettiva
    End Function
    Private Function PdVGobanDaFrame(ByVal Frame As PointF, ByVal LO As Double) As PointF
        Dim Save As Point
        Dim y As Double
        Dim x As Double
        Dim NOrtoSopra As PointF 'Nodo iniziale ortogonale in NodoGeometrico(0)
        Dim NOrtoSinistra As PointF 'Nodo iniziale ortogonale in NodoGeometrico(0)

        Save = Goban(0, 0)
        ' The intersections of the lines through opposite edges act as the vanishing points of the
        ' two grid directions.
        NOrtoSopra = DuRette(Goban(DG1, DG1), Goban(DG1, 0), Goban(0, DG1), Goban(0, 0))
        NOrtoSinistra = DuRette(Goban(DG1, DG1), Goban(0, DG1), Goban(DG1, 0), Goban(0, 0))
        ' If both points lie beyond 1e10, the edges are parallel both ways. Nudging one corner by
        ' a pixel keeps the cross-ratios finite. The corner is restored before returning.
        If Modulo(NOrtoSopra) > 1.0E+10 And Modulo(NOrtoSinistra) > 1.0E+10 Then
            Goban(0, 0) = New Point(Goban(0, 0).X + 1, Goban(0, 0).Y + 1)
            NOrtoSopra = DuRette(Goban(DG1, DG1), Goban(DG1, 0), Goban(0, DG1), Goban(0, 0))
            NOrtoSinistra = DuRette(Goban(DG1, DG1), Goban(0, DG1), Goban(DG1, 0), Goban(0, 0))
        End If
        ' Each axis uses the cross-ratio of the frame point's projection, with NodoGeometrico(0)
        ' as zero, a second node as unit and the vanishing point as infinity. Only the X axis is
        ' scaled by the aspect ratio LO.
        x = LO * PdVBirapporto(DuRette(NOrtoSopra, Frame, NodoGeometrico(0), NOrtoSinistra).X, NodoGeometrico(2).X, NodoGeometrico(0).X, NOrtoSinistra.X)
        y = PdVBirapporto(DuRette(NOrtoSinistra, Frame, NodoGeometrico(0), NOrtoSopra).Y, NodoGeometrico(3).Y, NodoGeometrico(0).Y, NOrtoSopra.Y)
        Goban(0, 0) = Save
        Return PdVGobanDaPianta(New PointF(y, x), LO) 'Map della pianta
    End Function
    Private Function PdVGobanDaPianta(ByVal Pianta As PointF, ByVal LO As Double) As PointF
        ' Maps Pianta.Y from [-LO, LO] and Pianta.X from [-1, 1] onto 0..DG1. With DG1 = 18 and LO
        ' = 1.2, (0, 0.6) gives (13.5, 9).
        Return New PointF(((LO + Pianta.Y) * DG1 / (2 * LO)), ((1 + Pianta.X) * DG1 / 2))
    End Function
#End Region
End Class
