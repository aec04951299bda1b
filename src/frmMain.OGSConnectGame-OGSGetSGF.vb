' Joins an OGS game for the black or the white player over a WebSocket, and fetches the game
' record over REST. OGSGetCredentials logs both players in with a password grant, then trades each
' access token for a user JWT, and stores the tokens and JWTs in VKTV. OGSConnectGame reads the
' JWT for the chosen colour and authenticates the socket. It then waits for an active_game notice,
' sends game/connect and waits for gamedata, leaving the open socket in WSClientBlack or
' WSClientWhite. OGSGetSGF downloads the SGF for VKTV.OGSGameID and passes it to OGSConvertSGF
' only when its PC tag names that game.
Imports System.Net.WebSockets
Imports System.Text
Imports System.Threading

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Returns True only once a gamedata message arrives. A failed connect returns False, and a
    ''' failure while waiting for active_game returns whether that notice had been seen.
    ''' </summary>
    Private Async Function OGSConnectGame(ByVal IsBlack As Boolean) As Task(Of Boolean)
        Dim GetMessage As Boolean = False
        ' One receive buffer is reused for every message, and the segment below wraps the whole
        ' array. Each read clears it first, so leftover bytes from a longer earlier message cannot
        ' match a keyword.
        Dim buffer(1024 * 128) As Byte
        ' The token source cancels OGSTimeout milliseconds after this point. It covers the
        ' connect, the sends and the receives across both phases, not each phase separately.
        Dim CancelToken As New CancellationTokenSource(VKTV.OGSTimeout)
        Dim GetGameData As Boolean = False
        Dim bufferSegment As New ArraySegment(Of Byte)(buffer)
        Dim CounterMaxTimeout As Long
        Dim JsonMessage As String
        Dim JsonBytes As Byte()

        Try
            If IsBlack Then
                WSClientBlack = New ClientWebSocket()
                Await WSClientBlack.ConnectAsync(New Uri("ws" & OGSServer.Substring(4)), CancelToken.Token)
            Else
                WSClientWhite = New ClientWebSocket()
                Await WSClientWhite.ConnectAsync(New Uri("ws" & OGSServer.Substring(4)), CancelToken.Token)
            End If
        Catch ex As Exception
            Return False
        End Try

        'Authenticate.
        '------------------------------
        If IsBlack Then
            ' The authenticate message is a JSON array of event name and payload built by
            ' concatenation, so the JWT is inserted verbatim.
            JsonMessage = "[""authenticate"",{""jwt"":""" + VKTV.OGSBlackJWT + """}]"
        Else
            JsonMessage = "[""authenticate"",{""jwt"":""" + VKTV.OGSWhiteJWT + """}]"
        End If

        JsonBytes = Encoding.UTF8.GetBytes(JsonMessage)
        'Supplied information on https://github.com/online-go/OGS-api/blob/master/docs/SOCKET_API.md

        Try
            If IsBlack Then
                Await WSClientBlack.SendAsync(New ArraySegment(Of Byte)(JsonBytes), WebSocketMessageType.Text, True, CancelToken.Token)
            Else
                Await WSClientWhite.SendAsync(New ArraySegment(Of Byte)(JsonBytes), WebSocketMessageType.Text, True, CancelToken.Token)
            End If

            'Wait for the game to start.
            '------------------------------
            CounterMaxTimeout = DateTime.Now.Ticks \ 10000 + VKTV.OGSTimeout

            ' Ticks are 100 ns, so Ticks \ 10000 is milliseconds. With OGSTimeout 5000 and the
            ' clock at 1,000,000 ms, the loop stops at 1,005,000 ms even if no message matched.
            Do Until GetMessage OrElse DateTime.Now.Ticks \ 10000 >= CounterMaxTimeout
                Array.Clear(buffer, 0, buffer.Length)

                If IsBlack Then
                    Await WSClientBlack.ReceiveAsync(bufferSegment, CancelToken.Token)
                Else
                    Await WSClientWhite.ReceiveAsync(bufferSegment, CancelToken.Token)
                End If

                ' Trailing zero bytes from the cleared buffer are stripped before a plain
                ' substring search, so any message containing active_game ends the wait.
                If Encoding.UTF8.GetString(bufferSegment.Array).Replace(Chr(0), "").Contains("active_game") = True Then GetMessage = True
                ' Lets the form process its message queue between reads.
                Application.DoEvents()
            Loop
        Catch ex As Exception
            Return GetMessage
        End Try

        'Connect to the game.
        '-------------------
        JsonMessage = "[""game/connect"",{""game_id"":" + VKTV.OGSGameID + "}]"
        ' game_id is inserted without quotes, so the JSON carries it as a number when OGSGameID is
        ' numeric text.
        JsonBytes = Encoding.UTF8.GetBytes(JsonMessage)

        Try
            If IsBlack Then
                Await WSClientBlack.SendAsync(New ArraySegment(Of Byte)(JsonBytes), WebSocketMessageType.Text, True, CancelToken.Token)
            Else
                Await WSClientWhite.SendAsync(New ArraySegment(Of Byte)(JsonBytes), WebSocketMessageType.Text, True, CancelToken.Token)
            End If

            '------------------------------
            CounterMaxTimeout = DateTime.Now.Ticks \ 10000 + VKTV.OGSTimeout

            Do Until GetGameData OrElse DateTime.Now.Ticks \ 10000 >= CounterMaxTimeout
                Array.Clear(buffer, 0, buffer.Length)

                If IsBlack Then
                    Await WSClientBlack.ReceiveAsync(bufferSegment, CancelToken.Token)
                Else
                    Await WSClientWhite.ReceiveAsync(bufferSegment, CancelToken.Token)
                End If

                ' Same check as the first loop, but for gamedata, the reply expected after
                ' game/connect.
                If Encoding.UTF8.GetString(bufferSegment.Array).Replace(Chr(0), "").Contains("gamedata") = True Then GetGameData = True
                Application.DoEvents()
            Loop
        Catch ex2 As Exception
        End Try
        '------------------------------

        Return GetGameData
    End Function

    ''' <summary>
    ''' Returns "OK" after both colours succeed. Otherwise it calls OGSReset(False) and returns the
    ''' first text starting with "Error: ". Black is handled first, so a black failure leaves the
    ''' white fields untouched.
    ''' </summary>
    Private Async Function OGSGetCredentials() As Task(Of String)
        Dim OGSSession As String
        Dim OGSKey As String

        'Black credentials retrieval.
        '-------------------------------
        OGSSession = Await OGSRESTasync(OGSServer & "/oauth2/token/", "POST", "application/x-www-form-urlencoded",
                                        "client_id=YOUR_CLIENT_ID" +
                                        "&client_secret=YOUR_CLIENT_SECRET" +
                                        "&grant_type=password" +
                                        "&username=" + Uri.EscapeDataString(If(VKTV.OGSBlackUsername, "")) +
                                        "&password=" + Uri.EscapeDataString(If(VKTV.OGSBlackPassword, "")), "")
        ' OGSGetJsonField signals failure only through the "Error: " prefix checked below.
        OGSKey = OGSGetJsonField("access_token", OGSSession, "String")

        If OGSKey.StartsWith("Error: ") = True Then
            OGSReset(False)
            Return OGSKey
        Else
            VKTV.OGSBlackToken = OGSKey
        End If

        ' The access token authorises the ui/config request, whose user_jwt is what the WebSocket
        ' authenticate message needs.
        OGSSession = Await OGSRESTasync(OGSServer & "/api/v1/ui/config", "GET", "", "", VKTV.OGSBlackToken)
        OGSKey = OGSGetJsonField("user_jwt", OGSSession, "String")

        If OGSKey.StartsWith("Error: ") = True Then
            OGSReset(False)
            Return OGSKey
        Else
            VKTV.OGSBlackJWT = OGSKey
        End If

        'White credentials retrieval.
        '-------------------------------
        OGSSession = Await OGSRESTasync(OGSServer & "/oauth2/token/", "POST", "application/x-www-form-urlencoded",
                                        "client_id=YOUR_CLIENT_ID" +
                                        "&client_secret=YOUR_CLIENT_SECRET" +
                                        "&grant_type=password" +
                                        "&username=" + Uri.EscapeDataString(If(VKTV.OGSWhiteUsername, "")) +
                                        "&password=" + Uri.EscapeDataString(If(VKTV.OGSWhitePassword, "")), "")
        ' White repeats the black steps with its own username, password and VKTV fields.
        OGSKey = OGSGetJsonField("access_token", OGSSession, "String")

        If OGSKey.StartsWith("Error: ") = True Then
            OGSReset(False)
            Return OGSKey
        Else
            VKTV.OGSWhiteToken = OGSKey
        End If

        OGSSession = Await OGSRESTasync(OGSServer & "/api/v1/ui/config", "GET", "", "", VKTV.OGSWhiteToken)
        OGSKey = OGSGetJsonField("user_jwt", OGSSession, "String")

        If OGSKey.StartsWith("Error: ") = True Then
            OGSReset(False)
            Return OGSKey
        Else
            VKTV.OGSWhiteJWT = OGSKey
        End If

        Return "OK"
    End Function

    Private Async Function OGSGetSGF() As Task(Of String)
        ' The request goes to the http form of the server address, with the other arguments passed
        ' empty.
        Dim OGSSession As String = Await OGSRESTasync(OGSServer.Replace("https:", "http:") & "/api/v1/games/" + VKTV.OGSGameID + "/sgf/", "POST", "", "", "")

        ' Only text whose PC tag holds this game's URL is converted; any other response yields an
        ' empty string.
        If OGSSession.Contains("PC[OGS: https://online-go.com/game/" + VKTV.OGSGameID + "]") Then
            OGSSession = OGSConvertSGF(OGSSession)
        Else
            OGSSession = ""
        End If

        Return OGSSession
    End Function
End Class
