' Keeps a game broadcast on OGS in step with the locally recognised moves, driven by a timer
' callback that runs one pass at a time. Each pass makes sure a game exists and fetches the SGF
' last posted. It compares that SGF with the current local move list and brings the server level
' by undoing moves that differ, over the black and white WebSocket clients, then playing the new
' ones. OGSUndo sends one undo command and waits for its echo until a timeout. Failures end the
' pass with a status-bar message.
Imports System.Threading

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' An Async Sub returns to the timer at its first Await, so OGSIsBusy is what stops a later
    ''' tick from starting a second pass while this one still waits on the server; both exits below
    ''' reset it.
    ''' </summary>
    Private Async Sub OGSTimerCallback(state As Object)
        If OGSIsBusy Then Return

        OGSIsBusy = True

        Dim EsitoSfida As String = ""

        ' A game is only challenged for when no game id is stored, and the id is checked again
        ' afterwards to see whether the challenge produced one.
        If VKTV.OGSGameID = "" Then
            EsitoSfida = Await OGSChallenge()
        End If

        If VKTV.OGSGameID = "" Then
            Dim TempoTrascorso As String
            ' Elapsed time is the video position in seconds when analysing a file, otherwise
            ' wall-clock seconds since analysis began.
            If Analisi = A_File Then
                TempoTrascorso = FormattaTempo(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.PosMsec) / 1000, False, False)
            Else
                TempoTrascorso = FormattaTempo(Now.Subtract(InizioAnalisi).TotalSeconds, False, False)
            End If
            BarraDiStato("[" & TempoTrascorso & "] " & D("Broadcast error: no game created on OGS.", -1), False, False)
            OGSIsBusy = False
            Exit Sub
        End If

        Dim SGF2 As String = Await OGSGetSGF()
        Dim LastSGF As String
        ' An empty download keeps the cached SGF, so a failed fetch is compared against the last
        ' known server state instead of an empty game.
        If SGF2 = "" Then
            LastSGF = VKTV.OGSLastSGF
        Else
            LastSGF = SGF2
            VKTV.OGSLastSGF = LastSGF
        End If
        Dim CurrentSGF As String = OGSConvertSGF(OGSList2SGF())
        ' At the end of analysis an empty local list is replaced by the server's SGF, so the
        ' comparison below finds no difference and nothing is taken back.
        If Status = S_End And CurrentSGF = "" Then CurrentSGF = LastSGF

        Dim i As Integer
        Dim Finito As Boolean = True

        Dim PopupBlack As Boolean = False
        Dim PopupWhite As Boolean = False

        ' Each SGF move takes six characters, such as ;B[pd], so integer division by six gives the
        ' move count: 30 characters are 5 moves.
        Dim CurrentMoveNumber As Integer = Len(LastSGF) \ 6
        Dim EqualMoves As Integer

        If LastSGF <> CurrentSGF Then

            EqualMoves = OGSEqualMoves(LastSGF, CurrentSGF)

            ' Any posted move to take back, or more than one new move, needs both players'
            ' connections; exactly one new move needs only its own colour. With 5 posted, 6 local
            ' and 5 equal, the tests give 0 and 1, so only the new move's colour connects.
            If Len(LastSGF) \ 6 - EqualMoves > 0 Or Len(CurrentSGF) \ 6 - EqualMoves > 1 Then
                PopupBlack = True
                PopupWhite = True
            ElseIf Len(CurrentSGF) \ 6 - EqualMoves = 1 Then
                ' The last five characters begin with the colour letter of the final move.
                If Strings.Right(CurrentSGF, 5).StartsWith("B") Then
                    PopupBlack = True
                Else
                    PopupWhite = True
                End If
            End If

            Finito = True

            If PopupBlack Then
                Finito = Finito And Await OGSConnectGame(True)
            End If

            If PopupWhite Then
                Finito = Finito And Await OGSConnectGame(False)
            End If

            ' Undo walks from the last posted move back to the first differing one; that move's
            ' player requests and the opponent accepts. With 5 posted and 4 equal, only index 4 is
            ' undone and the move number drops from 5 to 4.
            If Finito Then
                For i = (Len(LastSGF) \ 6) - 1 To EqualMoves Step -1
                    Finito = Await OGSUndo("request", CurrentMoveNumber.ToString, Mid(LastSGF, (i * 6) + 2, 1).ToUpperInvariant = "B")
                    If Not Finito Then Exit For
                    Finito = Await OGSUndo("accept", CurrentMoveNumber.ToString, Mid(LastSGF, (i * 6) + 2, 1).ToUpperInvariant <> "B")
                    If Not Finito Then Exit For
                    CurrentMoveNumber -= 1
                Next
            End If

            If Finito Then
                ' Each local move from the first difference onward is then played by its own
                ' colour using its two coordinate letters, raising the move number each time.
                For i = EqualMoves To Len(CurrentSGF) \ 6 - 1
                    Finito = Await OGSMove(Mid(CurrentSGF, (i * 6) + 4, 2).ToLowerInvariant, Mid(CurrentSGF, (i * 6) + 2, 1).ToUpperInvariant = "B")
                    If Not Finito Then Exit For
                    CurrentMoveNumber += 1
                Next
            End If
        End If

        ' The current move number is sent as chat once while the chat is not marked sent; white's
        ' connection is opened first unless it was already opened above.
        If Finito = True AndAlso Not VKTV.OGSChat.Sent Then
            If Not PopupWhite Then
                Finito = Await OGSConnectGame(False)
            End If

            If Finito Then
                Finito = Await OGSSendChatMessage(CurrentMoveNumber.ToString)
            End If
        End If

        If Not Finito Then
            Dim TempoTrascorso As String
            If Analisi = A_File Then
                TempoTrascorso = FormattaTempo(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.PosMsec) / 1000, False, False)
            Else
                TempoTrascorso = FormattaTempo(Now.Subtract(InizioAnalisi).TotalSeconds, False, False)
            End If
            BarraDiStato("[" & TempoTrascorso & "] " & D("Broadcast error: OGS is currently unavailable.", -1), False, False)
        End If

        OGSIsBusy = False
    End Sub

    Private Async Function OGSUndo(Command As String, move_number As String, IsBlack As Boolean) As Task(Of Boolean)
        ' The buffer is reused for every receive and cleared before each read, so the null padding
        ' can be stripped from the decoded text.
        Dim receiveBuffer As Byte() = New Byte(0 To 131072) {}
        ' The server is expected to echo game/<id>/undo_<command>ed with the same move number,
        ' which the loop below matches exactly.
        Dim undoStr As String = "[""game/undo/" & Command & """,{""game_id"":" & VKTV.OGSGameID & ",""move_number"":" & move_number & "}]"
        Dim undoBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(undoStr)

        ' The token cancels the send and any pending receive after OGSTimeout milliseconds; the
        ' loop also stops at that deadline, counted in milliseconds from ticks.
        Dim TokenT As New CancellationTokenSource(VKTV.OGSTimeout)
        Dim Response As New ArraySegment(Of Byte)(receiveBuffer)
        Dim FineT As Long

        Dim Undo As Boolean = False

        ' Any socket error or cancellation is swallowed, so the function returns False unless the
        ' echo had already matched.
        Try
            If IsBlack Then
                Await WSClientBlack.SendAsync(New ArraySegment(Of Byte)(undoBytes),
                                    Net.WebSockets.WebSocketMessageType.Text,
                                    True, TokenT.Token)
            Else
                Await WSClientWhite.SendAsync(New ArraySegment(Of Byte)(undoBytes),
                                    Net.WebSockets.WebSocketMessageType.Text,
                                    True, TokenT.Token)
            End If
            FineT = DateTime.Now.Ticks \ 10000 + VKTV.OGSTimeout

            ' Other messages on the socket are read and discarded until the exact echo arrives,
            ' and DoEvents keeps the form responsive between reads.
            Do Until Undo OrElse DateTime.Now.Ticks \ 10000 >= FineT

                Array.Clear(receiveBuffer, 0, receiveBuffer.Length)
                If IsBlack Then
                    Await WSClientBlack.ReceiveAsync(Response, TokenT.Token)
                Else
                    Await WSClientWhite.ReceiveAsync(Response, TokenT.Token)
                End If

                Dim WSMessage As String = System.Text.Encoding.UTF8.GetString(Response.Array).Replace(vbNullChar, "")
                If WSMessage = "[""game/" & VKTV.OGSGameID & "/undo_" & Command & "ed""," & move_number & "]" Then
                    Undo = True
                End If
                Application.DoEvents()

            Loop

        Catch ex As Exception
            'Non faccio nulla
        End Try

        Return Undo
    End Function

    ''' <summary>
    ''' The values are the numeric attribute identifiers of the Desktop Window Manager API, so they
    ''' must not be renumbered.
    ''' </summary>
    Public Enum DWMWINDOWATTRIBUTE As UInteger
        DWMWA_NCRENDERING_ENABLED = 1UI
        DWMWA_NCRENDERING_POLICY = 2UI
        DWMWA_TRANSITIONS_FORCEDISABLED = 3UI
        DWMWA_ALLOW_NCPAINT = 4UI
        DWMWA_CAPTION_BUTTON_BOUNDS = 5UI
        DWMWA_NONCLIENT_RTL_LAYOUT = 6UI
        DWMWA_FORCE_ICONIC_REPRESENTATION = 7UI
        DWMWA_FLIP3D_POLICY = 8UI
        DWMWA_EXTENDED_FRAME_BOUNDS = 9UI
        DWMWA_HAS_ICONIC_BITMAP = 10UI
        DWMWA_DISALLOW_PEEK = 11UI
        DWMWA_EXCLUDED_FROM_PEEK = 12UI
        DWMWA_CLOAK = 13UI
        DWMWA_CLOAKED = 14UI
        DWMWA_FREEZE_REPRESENTATION = 15UI
        DWMWA_LAST = 16UI
    End Enum

    ''' <summary>
    ''' Shaped as the callback of the Win32 EnumWindows function, where returning True continues the
    ''' enumeration.
    ''' </summary>
    Private Delegate Function EnumWindowsCallback(hWnd As Integer, lParam As Integer) As Boolean

    Private Structure IndiceValore
        Public Indice As Integer
        Public Valore As Double
    End Structure

    Private Structure Point3D
        Public P As Point
        Public N As Integer
    End Structure

    Private Structure Point7D
        Public C As PointF
        Public r As Double
        Public Skew As Double
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Public Structure PopupEdit
        Public AttesoSecondoClick As Boolean
        Public CoordinatePietra As Point
        Public IndicePrimaMossa As Integer
        Public RipartireDaPausa As Boolean
        Public TipoSecondoClick As Integer
    End Structure

    Private Structure PuntoValore
        Public Punto As Size
        Public Valore As Double
    End Structure

    ''' <summary>
    ''' The field order follows the Win32 RECT layout; reordering it would change how it marshals to
    ''' native calls.
    ''' </summary>
    Public Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Private Structure RettaHS
        Public E As Double
        Public Pn As Double
        Public RH As PointF
    End Structure

    Private Structure RettaPerDuePunti
        Public P1 As PointF
        Public P2 As PointF
    End Structure

    Private Structure StileCella
        Public Sfondo As Color
        Public Testo As Color
    End Structure

    Public Structure Struttura
        Public Avvisi() As Integer
        Public Fotogramma() As Integer
        Public Mossa() As Point
        Public Posizione(,,) As Integer
        Public SpaziHT(,,) As Integer
        Public Vertici(,,) As Point
    End Structure

    Private Structure TracciamentoGriglia
        Public Dimensione As Integer
        Public OK As Integer
        Public Vertice() As Point
    End Structure

    Public Structure WindowCaptureData
        Public Clipping As Size
        Public Offset As Point
        Public WindowName As String
    End Structure

End Class
