Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.WebSockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json
Imports System.Threading
Imports Emgu.CV
Imports Emgu.CV.Aruco
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports DirectShowLib
Imports VideoKifu.modVideoKifu

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Async Function OGSChallenge() As Task(Of String)

        Dim strResult, strError As String
        Dim strPost As String
        Dim strJSON As String

        strError = Await OGSGetCredentials()
        If strError <> "OK" Then Return strError

        'Il PlayerID (OGSWhiteID) è stato recuperato all'avvio dall'ID del 1° WebSocket (Black)

        strPost = "{""initialized"":false,""min_ranking"":-1000,"
        strPost = strPost & """max_ranking"":1000,"
        strPost = strPost & """challenger_color"":""black"","
        strPost = strPost & """rengo_auto_start"":0,"
        ' GameID and OGSRules are inserted without escaping, so a quote in either breaks the JSON.
        strPost = strPost & """game"":{""name"":""VideoKifu " & VKTV.GameID & ""","
        strPost = strPost & """rules"":""" & VKTV.OGSRules & ""","
        strPost = strPost & """ranked"":false,"
        strPost = strPost & """width"":" & Format(DG) & ","
        strPost = strPost & """height"":" & Format(DG) & ","
        strPost = strPost & """handicap"":0,"
        strPost = strPost & """komi_auto"":""automatic"","
        strPost = strPost & """komi"":null,"
        strPost = strPost & """disable_analysis"":false,"
        strPost = strPost & """initial_state"":null,"
        strPost = strPost & """private"":false,"
        strPost = strPost & """rengo"":false,"
        strPost = strPost & """rengo_casual_mode"":true,"
        strPost = strPost & """time_control"":""none"","
        strPost = strPost & """time_control_parameters"":{""pause_on_weekends"":false,"
        strPost = strPost & """speed"":""correspondence"",""system"":""none"",""time_control"":""none""},"
        strPost = strPost & """pause_on_weekends"":false},"
        strPost = strPost & """aga_ranked"":false}"

        ' Black's token challenges White's player id, so Black is the challenger.
        strResult = Await OGSRESTasync(OGSServer & "/api/v1/players/" & VKTV.OGSWhiteID & "/challenge/", "POST", "application/json", strPost, VKTV.OGSBlackToken)
        If strResult.Contains(" error: ") Then Return strResult

        'OGS ritorna una sfida con il suo id e quello della partita

        VKTV.OGSChallengeID = OGSGetJsonField("challenge", strResult, "Integer")
        strJSON = OGSGetJsonField("game", strResult, "Integer")
        If strJSON.Contains("Error: ") Then Return strJSON
        VKTV.OGSGameID = strJSON
        'Attenzione: La stringa OGSGameID viene estratta due volte, il verso "game_id": non va qui
        strResult = Await OGSRESTasync(OGSServer & "/api/v1/me/challenges/" & VKTV.OGSChallengeID & "/accept/", "POST", "", "", VKTV.OGSWhiteToken)
        If strResult.Contains(" error: ") Then
            ' Cleared so later steps do not use a game that never started.
            VKTV.OGSGameID = ""
            Return strResult
        End If

        Return "OK"

    End Function

    Private Async Function OGSCloseGame() As Task

        Dim bEXIT As Boolean
        Dim strResponse As String
        Dim byDati() As Byte
        Dim byMessaggio() As Byte
        Dim bJSON As ArraySegment(Of Byte)
        Dim cancellationToken As Threading.CancellationTokenSource
        Dim timeSTART As DateTime
        Dim lngTimeLimit As Long
        Dim blnExitCondition As Boolean

        'La connessione al Giocatore Bianco credo sia ancora aperta e in ascolto
        'e il Giocatore Nero usa VKTV per giocare, 
        'quindi scegliamo di norma i WebSocket di Default nell'ordine indicato.

        ReDim byDati(1024 * 128)
        bEXIT = True
        bJSON = New ArraySegment(Of Byte)(byDati)
        blnExitCondition = False

        If Not (OGSTimer Is Nothing) Then
            OGSTimer.Dispose()
            OGSTimer = Nothing
            timeSTART = DateTime.Now
            'Se su OGS c'è stato il Resign il server smette di rispondere
            'quindi attendiamo poco e di molto meno del OGSTimeout
            lngTimeLimit = timeSTART.Ticks \ 10000 + 5 * VKTV.OGSTimeout
            ' Waits at most five times OGSTimeout from timeSTART, checked every 120 ms; Ticks \
            ' 10000 gives milliseconds, so an OGSTimeout of 2000 allows up to 10 s.
            Do While OGSIsBusy AndAlso DateTime.Now.Ticks \ 10000 < lngTimeLimit
                Application.DoEvents()
                Thread.Sleep(120)
            Loop
            ' If still busy, neither the chat message nor the resign is sent.
            If OGSIsBusy Then bEXIT = False
        End If

        If bEXIT AndAlso OGSBlackResigns Then
            ' With bEXIT True, this is True when the first connection succeeds; the second call
            ' runs only when the first returns False.
            bEXIT = Await OGSConnectGame(True) OrElse bEXIT = Await OGSConnectGame(False)
        End If

        If bEXIT AndAlso Not VKTV.OGSChat.Sent Then
            'Dopo Annulla OGSGameID è già stato svuotato automaticamente
            bEXIT = Await OGSSendChatMessage((Len(VKTV.OGSLastSGF) \ 6).ToString)
        End If

        If bEXIT Then
            'NON Mi disconnetto dal Server e dalla Partita, NON Annullo l'ID della partita
            Dim message As String = "[""game/resign"",{""game_id"":" & VKTV.OGSGameID & "}]"

            byMessaggio = System.Text.Encoding.UTF8.GetBytes(message)
            ' The countdown starts here, after the busy wait, the connection and the chat, and
            ' spans the resign send and the receive loop.
            cancellationToken = New Threading.CancellationTokenSource(VKTV.OGSTimeout)
            ' Any exception, including cancellation, ends the method without a return value.
            Try
                If OGSBlackResigns Then
                    Await WSClientBlack.SendAsync(New ArraySegment(Of Byte)(byMessaggio), WebSocketMessageType.Text, True, cancellationToken.Token)
                Else
                    Await WSClientWhite.SendAsync(New ArraySegment(Of Byte)(byMessaggio), WebSocketMessageType.Text, True, cancellationToken.Token)
                End If

                timeSTART = DateTime.Now
                lngTimeLimit = timeSTART.Ticks \ 10000 + VKTV.OGSTimeout
                ' ReceiveAsync blocks, so the time limit is only checked between messages; the
                ' token ends a wait that runs past OGSTimeout.
                Do While Not (blnExitCondition) AndAlso DateTime.Now.Ticks \ 10000 < lngTimeLimit
                    ' GetString decodes the whole buffer, so bytes left from a longer earlier
                    ' message would trail the new one unless zeroed first.
                    Array.Clear(byDati, 0, byDati.Length) 'svuiamo il buffer precedente con Zeri (se incompleto spesso lo era)
                    If OGSBlackResigns Then
                        Await WSClientBlack.ReceiveAsync(bJSON, cancellationToken.Token)
                    Else
                        Await WSClientWhite.ReceiveAsync(bJSON, cancellationToken.Token)
                    End If

                    'Con questi due WebSocket giocavo la partita assieme al mio avversario (Giocatore Bianco)
                    '[notification,{game_id: ..., type: gameEnded,   aggiuntaPartita: {...}
                    '                product: {...}, expires: null}]

                    strResponse = System.Text.Encoding.UTF8.GetString(bJSON.Array).Replace(vbNullChar, "")
                    If strResponse.Contains("notification") Then   '[notification,...
                        ' Mid ends one character before the end, dropping the closing bracket: for
                        ' length 100 it returns positions 17 through
                        ' 99.
                        strResponse = Mid(strResponse, 17, Len(strResponse) - 17)  '{type: gameEnded, ...
                        If OGSGetJsonField("type", strResponse, "String") = "gameEnded" Then 'purtroppo OGS lo manda 2 volte
                            ' The game_id match skips a gameEnded that belongs to a different
                            ' game.
                            If OGSGetJsonField("game_id", strResponse, "Integer") = VKTV.OGSGameID Then
                                blnExitCondition = True 'è giusto quello in gioco in questo momento
                            End If
                        End If
                    End If
                    Application.DoEvents()
                Loop

            Catch                         'l'eventuale errore da chiudere è quello del Server che è offline
            End Try
        End If

    End Function

End Class
