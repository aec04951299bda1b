' OGS.vb: a stand-in for the OGS Go server (online-go.com) that VideoKifu broadcasts a game to.
' One TcpListener on 127.0.0.1 speaks HTTP and the websocket handshake and framing itself (Mono's
' HttpListener can't accept a websocket). It answers the REST calls and socket messages VideoKifu
' sends, keeps each game's moves and serves them back as SGF. Any password is accepted; every
' request and socket message is printed. Start: mono OGS.exe [port] (8080 when left out).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Public Module OGS

    Private Class Partita
        Public Nome, Regole As String, Lato, Nero, Bianco, Annulla As Integer
        Public Esito As String = ""
        Public Mosse As New List(Of String)
        Public Socket As New List(Of Stream)
        ' With no handicap Black moves first.
        Public Function AlTratto() As Integer
            Return If(Mosse.Count Mod 2 = 0, Nero, Bianco)
        End Function
    End Class

    ' The server's accounts: the two VideoKifu plays with; any other name gets the next id.
    Private ReadOnly Utenti As New Dictionary(Of String, Integer) From {{"demoplayer1", 1000002}, {"demoplayer2", 1000001}}
    Private ReadOnly Partite As New Dictionary(Of Integer, Partita)

    Public Sub Main(ByVal Argomenti() As String)
        Dim Porta As Integer = If(Argomenti.Length > 0, CInt(Argomenti(0)), 8080)
        Dim Ascolto As New TcpListener(IPAddress.Loopback, Porta)
        Ascolto.Start()
        Console.WriteLine("OGS stand-in on http://127.0.0.1:" & Porta)
        Do
            Dim c As TcpClient = Ascolto.AcceptTcpClient()
            Dim t As New Thread(Sub() Servi(c)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>Answers the HTTP requests of one connection, or turns it into a websocket.</summary>
    Private Sub Servi(ByVal c As TcpClient)
        Dim s As Stream = c.GetStream()
        Try
            Do
                Dim Richiesta As String = Riga(s)
                If String.IsNullOrEmpty(Richiesta) Then Exit Do
                Dim h As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim l As String = Riga(s)
                Do While l <> ""
                    h(l.Substring(0, l.IndexOf(":"c))) = l.Substring(l.IndexOf(":"c) + 1).Trim()
                    l = Riga(s)
                Loop
                If h.ContainsKey("Sec-WebSocket-Key") Then
                    Dim Chiave As String = Convert.ToBase64String(SHA1.Create().ComputeHash(Encoding.ASCII.GetBytes(h("Sec-WebSocket-Key") & "258EAFA5-E914-47DA-95CA-C5AB0DC85B11")))
                    Scrivi(s, "HTTP/1.1 101 Switching Protocols" & vbCrLf & "Upgrade: websocket" & vbCrLf & "Connection: Upgrade" & vbCrLf & "Sec-WebSocket-Accept: " & Chiave & vbCrLf & vbCrLf)
                    WebSocket(s)
                    Exit Do
                End If
                If h.ContainsKey("Expect") Then Scrivi(s, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim Corpo As String = Encoding.UTF8.GetString(Leggi(s, If(h.ContainsKey("Content-Length"), CInt(h("Content-Length")), 0)))
                Dim Token As String = If(h.ContainsKey("Authorization"), h("Authorization").Replace("Bearer ", ""), "")
                Console.WriteLine(Richiesta)
                Dim Risposta As String = Rest(Richiesta.Split(" "c)(1), Token, Corpo)
                Dim b() As Byte = Encoding.UTF8.GetBytes(If(Risposta, "{""detail"":""Not found.""}"))
                Scrivi(s, "HTTP/1.1 " & If(Risposta Is Nothing, "404 Not Found", "200 OK") & vbCrLf & "Content-Type: application/json; charset=utf-8" & vbCrLf & "Content-Length: " & b.Length & vbCrLf & vbCrLf)
                s.Write(b, 0, b.Length)
            Loop
        Catch ex As IOException
        End Try
        c.Close()
    End Sub

    Private Function Rest(ByVal Percorso As String, ByVal Token As String, ByVal Corpo As String) As String
        Dim m As Match
        SyncLock Partite
            If Percorso = "/oauth2/token/" Then
                Dim Utente As String = Uri.UnescapeDataString(Regex.Match(Corpo, "username=([^&]*)").Groups(1).Value)
                ' An unknown name is registered on the spot with a new id, whereas the real server
                ' refuses to log in an account that does not exist.
                If Not Utenti.ContainsKey(Utente) Then Utenti(Utente) = 1000001 + Utenti.Count
                Return "{""access_token"":""" & Utenti(Utente) & """}"
            End If
            ' The token names the user, and so does the jwt the sockets authenticate with.
            If Percorso = "/api/v1/ui/config" Then Return "{""user_jwt"":""" & Token & """}"
            m = Regex.Match(Percorso, "^/api/v1/players/(\d+)/challenge/$")
            If m.Success Then
                ' The challenger plays Black. The challenge and its game share the number.
                Dim g As New Partita With {.Nome = Campo(Corpo, "name"), .Regole = Campo(Corpo, "rules"), .Lato = CInt(Val(Campo(Corpo, "width"))), .Nero = CInt(Val(Token)), .Bianco = CInt(m.Groups(1).Value)}
                Partite.Add(Partite.Count + 1, g)
                Return "{""challenge"":" & Partite.Count & ",""game"":" & Partite.Count & "}"
            End If
            m = Regex.Match(Percorso, "^/api/v1/me/challenges/(\d+)/accept/$")
            ' Any user may accept any existing challenge here; on the real server only the
            ' challenged player can accept it.
            If m.Success AndAlso Partite.ContainsKey(CInt(m.Groups(1).Value)) Then Return "{""game"":" & m.Groups(1).Value & "}"
            m = Regex.Match(Percorso, "^/api/v1/games/(\d+)/sgf/?$")
            If m.Success AndAlso Partite.ContainsKey(CInt(m.Groups(1).Value)) Then
                Dim g As Partita = Partite(CInt(m.Groups(1).Value))
                Dim SGF As New StringBuilder("(;FF[4]CA[UTF-8]GM[1]GN[" & g.Nome.Replace("]", "\]") & "]PC[OGS: https://online-go.com/game/" & m.Groups(1).Value & "]PB[" & Nome(g.Nero) & "]PW[" & Nome(g.Bianco) & "]SZ[" & g.Lato & "]RU[" & g.Regole & "]" & If(g.Esito = "", "", "RE[" & g.Esito & "]") & vbLf)
                For i As Integer = 0 To g.Mosse.Count - 1
                    SGF.Append(";" & If(i Mod 2 = 0, "B", "W") & "[" & g.Mosse(i) & "]" & vbLf)
                Next
                Return SGF.Append(")").ToString()
            End If
        End SyncLock
        ' Every other path gets a 404 here, while the real API answers many more endpoints.
        Return Nothing
    End Function

    ''' <summary>Reads the socket's frames (masked, as a client sends them) until it closes.</summary>
    Private Sub WebSocket(ByVal s As Stream)
        Dim Utente As Integer
        Do
            Dim t() As Byte = Leggi(s, 2)
            Dim Lunghezza As Long = t(1) And 127
            If Lunghezza >= 126 Then
                Dim e() As Byte = Leggi(s, If(Lunghezza = 126, 2, 8))
                Lunghezza = 0
                For Each b As Byte In e
                    Lunghezza = Lunghezza * 256 + b
                Next
            End If
            Dim Maschera() As Byte = If((t(1) And 128) <> 0, Leggi(s, 4), New Byte(3) {})
            Dim d() As Byte = Leggi(s, CInt(Lunghezza))
            For i As Integer = 0 To d.Length - 1
                d(i) = d(i) Xor Maschera(i Mod 4)
            Next
            Select Case t(0) And 15
                Case 1 : Messaggio(s, Utente, Encoding.UTF8.GetString(d))
                Case 8 : Invia(s, "", 8) : Exit Do
                Case 9 : Invia(s, Encoding.UTF8.GetString(d), 10)
            End Select
        Loop
    End Sub

    Private Sub Messaggio(ByVal s As Stream, ByRef Utente As Integer, ByVal m As String)
        Console.WriteLine(Utente & " > " & m)
        Dim Id As Integer = CInt(Val(Campo(m, "game_id")))
        Dim g As Partita = Nothing
        SyncLock Partite
            If Regex.IsMatch(m, "^\[""authenticate""") Then
                Utente = CInt(Val(Campo(m, "jwt")))
                For Each p As KeyValuePair(Of Integer, Partita) In Partite
                    If p.Value.Esito = "" AndAlso (p.Value.Nero = Utente OrElse p.Value.Bianco = Utente) Then Invia(s, Attiva(p.Key, p.Value))
                Next
            End If
            If Not Partite.TryGetValue(Id, g) OrElse g.Esito <> "" Then Exit Sub
            Dim Numero As Integer = CInt(Val(Campo(m, "move_number")))
            If m.StartsWith("[""game/connect""") Then
                g.Socket.Add(s)
                Invia(s, "[""game/" & Id & "/gamedata"",{""game_id"":" & Id & ",""black_player_id"":" & g.Nero & ",""white_player_id"":" & g.Bianco & ",""width"":" & g.Lato & ",""height"":" & g.Lato & ",""rules"":""" & g.Regole & """}]")
            ElseIf m.StartsWith("[""game/move""") AndAlso Utente = g.AlTratto Then
                ' A pass comes as two spaces and is kept as an empty move.
                g.Mosse.Add(Campo(m, "move").Trim())
                ' The move was stored with no legality check (occupied point, ko, suicide) and no
                ' captures are worked out, unlike the real server, which refuses an illegal move.
                Diffondi(g, Attiva(Id, g))
            ElseIf m.StartsWith("[""game/undo/request""") AndAlso Numero = g.Mosse.Count AndAlso Numero > 0 AndAlso Utente <> g.AlTratto Then
                ' Only the player who made the last move may ask to take it back.
                g.Annulla = Numero
                Diffondi(g, "[""game/" & Id & "/undo_requested""," & Numero & "]")
            ElseIf m.StartsWith("[""game/undo/accept""") AndAlso Numero = g.Annulla AndAlso Numero = g.Mosse.Count AndAlso Utente = g.AlTratto Then
                g.Mosse.RemoveAt(Numero - 1)
                g.Annulla = 0
                Diffondi(g, "[""game/" & Id & "/undo_accepted""," & Numero & "]")
            ElseIf m.StartsWith("[""game/resign""") AndAlso (Utente = g.Nero OrElse Utente = g.Bianco) Then
                ' Resignation is the only way a game ends in this stub; on the real server two
                ' passes also end play and lead to a scoring phase.
                g.Esito = If(Utente = g.Nero, "W+R", "B+R")
                Diffondi(g, "[""notification"",{""type"":""gameEnded"",""game_id"":" & Id & ",""outcome"":""Resignation""}]")
            End If
        End SyncLock
    End Sub

    Private Function Attiva(ByVal Id As Integer, ByVal g As Partita) As String
        Return "[""active_game"",{""id"":" & Id & ",""black"":" & g.Nero & ",""white"":" & g.Bianco & ",""player_to_move"":" & g.AlTratto & ",""move_number"":" & g.Mosse.Count & "}]"
    End Function

    ''' <summary>Sends a message to every socket connected to the game; a closed one is dropped.</summary>
    Private Sub Diffondi(ByVal g As Partita, ByVal Testo As String)
        For Each s As Stream In g.Socket.ToArray()
            Try
                Invia(s, Testo)
            Catch ex As IOException
                g.Socket.Remove(s)
            End Try
        Next
    End Sub

    ''' <summary>Sends one unmasked frame (text unless Codice says otherwise), shorter than 64 KB.</summary>
    Private Sub Invia(ByVal s As Stream, ByVal Testo As String, Optional ByVal Codice As Integer = 1)
        Dim d() As Byte = Encoding.UTF8.GetBytes(Testo)
        Dim t() As Byte = If(d.Length < 126, {CByte(128 Or Codice), CByte(d.Length)}, {CByte(128 Or Codice), CByte(126), CByte(d.Length >> 8), CByte(d.Length And 255)})
        SyncLock s
            s.Write(t, 0, t.Length)
            s.Write(d, 0, d.Length)
        End SyncLock
    End Sub

    ''' <summary>A JSON field's value, string or number, found by name anywhere in the text.</summary>
    Private Function Campo(ByVal Testo As String, ByVal Nome As String) As String
        Return Regex.Match(Testo, """" & Nome & """:""?([^"",}\]]*)").Groups(1).Value
    End Function

    Private Function Nome(ByVal Id As Integer) As String
        Return Utenti.FirstOrDefault(Function(u) u.Value = Id).Key
    End Function

    Private Function Riga(ByVal s As Stream) As String
        Dim r As New StringBuilder
        Dim c As Integer = s.ReadByte()
        Do While c >= 0 AndAlso c <> 10
            r.Append(ChrW(c))
            c = s.ReadByte()
        Loop
        Return r.ToString().TrimEnd(ChrW(13))
    End Function

    Private Function Leggi(ByVal s As Stream, ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim k As Integer
        Do While k < n
            Dim r As Integer = s.Read(b, k, n - k)
            If r <= 0 Then Throw New IOException()
            k += r
        Loop
        Return b
    End Function

    Private Sub Scrivi(ByVal s As Stream, ByVal Testo As String)
        Dim b() As Byte = Encoding.ASCII.GetBytes(Testo)
        s.Write(b, 0, b.Length)
    End Sub

End Module
