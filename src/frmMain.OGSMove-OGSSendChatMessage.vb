' Sends game moves and chat lines as JSON-array text frames over the black or white WebSocket, and
' runs plain GET and POST requests on the shared HTTP client. A move counts as accepted only when
' a later active_game message for the same game id names the other player as next to move. Game
' id, player ids, timeout and chat text all come from VKTV. Failures are swallowed and come back
' as False or as an error string.
Imports System.Net.WebSockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json
Imports System.Threading
Imports DirectShowLib
Imports Emgu.CV.Structure
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Async Function OGSMove(Move As String, IsBlack As Boolean) As Task(Of Boolean)
        Dim WSRcvBuffer = New Byte(131072) {}
        ' The token expires after OGSTimeout milliseconds and cancels a pending send or receive;
        ' the resulting exception is caught, so the function returns False.
        Dim CancellationTokenSource = New System.Threading.CancellationTokenSource(VKTV.OGSTimeout)
        Dim Found = False
        Dim WSRcvSegment = New System.ArraySegment(Of Byte)(WSRcvBuffer)
        Dim WSMessage As String
        Dim Deadline As Long

        Dim CommandString = "[""game/move"",{""game_id"":" & VKTV.OGSGameID & ",""move"":""" & Move.ToLowerInvariant & """}]"
        Dim CommandBuffer = CType(System.Text.Encoding.UTF8.GetBytes(CommandString), System.Byte())
        Try
            If IsBlack Then
                Await WSClientBlack.SendAsync(New System.ArraySegment(Of Byte)(CommandBuffer), System.Net.WebSockets.WebSocketMessageType.Text, True, CancellationTokenSource.Token)
            Else
                Await WSClientWhite.SendAsync(New System.ArraySegment(Of Byte)(CommandBuffer), System.Net.WebSockets.WebSocketMessageType.Text, True, CancellationTokenSource.Token)
            End If
            ' The deadline is in milliseconds, so the loop also ends when only unrelated messages
            ' keep arriving.
            Deadline = DateTime.Now.Ticks \ TimeSpan.TicksPerMillisecond + VKTV.OGSTimeout
            While Not Found AndAlso (DateTime.Now.Ticks \ TimeSpan.TicksPerMillisecond < Deadline)
                ' The whole buffer is decoded below, so it is zeroed first; otherwise bytes left
                ' over from a longer earlier message would trail the new one.
                Array.Clear(WSRcvBuffer, 0, WSRcvBuffer.Length)
                If IsBlack Then
                    Await WSClientBlack.ReceiveAsync(WSRcvSegment, CancellationTokenSource.Token)
                Else
                    Await WSClientWhite.ReceiveAsync(WSRcvSegment, CancellationTokenSource.Token)
                End If
                WSMessage = System.Text.Encoding.UTF8.GetString(WSRcvSegment.Array).Replace(ChrW(0), "")
                If WSMessage.Contains("active_game") Then
                    ' Drops the 15-character prefix ["active_game", and the closing bracket,
                    ' leaving the JSON object; a 50-character message keeps characters 16 to 49.
                    WSMessage = Mid(WSMessage, 16, Len(WSMessage) - 16)
                    ' After black moves, white's id must be the one to move, and the reverse.
                    Dim MovePlayerID = If(IsBlack, VKTV.OGSWhiteID, VKTV.OGSBlackID)
                    If OGSGetJsonField("id", WSMessage, "Integer") = VKTV.OGSGameID AndAlso OGSGetJsonField("player_to_move", WSMessage, "Integer") = MovePlayerID Then
                        Found = True
                    End If
                End If
                ' Lets the form process events while waiting.
                Application.DoEvents()
            End While
        Catch ex As Exception
        End Try
        Return Found
    End Function
    Private Async Function OGSRESTasync(URI As String, Method As String, Optional Type As String = "", Optional Data As String = "", Optional AccessToken As String = "") As Task(Of String)
        Dim ResponseMessage As New Net.Http.HttpResponseMessage
        Dim ResultString As String

        Try
            If AccessToken <> "" Then
                ' The header is set on the shared client, so it stays in force for every later
                ' request until changed.
                HTTPclient.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", AccessToken)
            Else
                HTTPclient.DefaultRequestHeaders.Authorization = Nothing
            End If

            Select Case Method
                Case "POST"
                    ' If either the content type or the data is empty, the POST goes out with no
                    ' body.
                    If (Type = "" Or Data = "") Then
                        ResponseMessage = Await HTTPclient.PostAsync(URI, Nothing)
                    Else
                        Dim JsonInputContent = (New Net.Http.StringContent(Data, Encoding.UTF8, Type))
                        ResponseMessage = Await HTTPclient.PostAsync(URI, JsonInputContent)
                    End If

                Case "GET"
                    ResponseMessage = Await HTTPclient.GetAsync(URI)
            End Select
            ' The body is read whatever the status code.
            ResultString = Await ResponseMessage.Content.ReadAsStringAsync
        Catch ex As Exception
            ' Callers get this text in place of a response body.
            ResultString = Method & " error: " & ex.Message
        End Try
        Return ResultString
    End Function
    Private Async Function OGSSendChatMessage(MoveNumber As String) As Task(Of Boolean)
        Dim CancellationTokenSource = New System.Threading.CancellationTokenSource(VKTV.OGSTimeout)

        ' Only the chat text is JSON-escaped; MoveNumber is inserted raw, so it must already be
        ' numeric text.
        Dim CommandString = "[""game/chat"",{""body"":""" & JsonEncodedText.Encode(If(VKTV.OGSChat.Message, "")).ToString() & """,""game_id"":" & VKTV.OGSGameID & ",""move_number"":" & MoveNumber & ",""type"":""main""}]"
        Dim CommandBuffer = CType(System.Text.Encoding.UTF8.GetBytes(CommandString), System.Byte())
        Try
            If VKTV.OGSChat.Message <> "" Then
                Await WSClientWhite.SendAsync(New System.ArraySegment(Of Byte)(CommandBuffer), System.Net.WebSockets.WebSocketMessageType.Text, True, CancellationTokenSource.Token)
            End If
            ' An empty message sends nothing but is still marked as sent.
            VKTV.OGSChat.Sent = True
        Catch ex As Exception
        End Try
        ' If sending failed, the earlier Sent value is returned unchanged.
        Return VKTV.OGSChat.Sent
    End Function
End Class
