Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports VideoKifu.modVideoKifu
Imports Xunit

''' <summary>
''' Tests the OGS broadcast against a server started in this process by OGS.Main on a free loopback
''' port. Each test points frmMain's private OGSServer at that server or at a dead port. Trasmetti
''' fills the move list and runs one broadcast tick by hand, and MosseSulServer reads the moves back
''' from the game's SGF. The constructor sets a 19-line board and resets the broadcast. Dispose
''' restores the address and size saved by the field initializers, clears the list and resets again.
''' </summary>
Public Class OgsTests
    Implements IDisposable

    ' The OGS stand-in runs in the test process, on a port of its own.
    Private Shared ReadOnly Server As String = Avvia()
    ''' <summary>
    ''' Field initializers run before the constructor body, so this keeps the program's own address
    ''' before any test replaces it.
    ''' </summary>
    Private ReadOnly Indirizzo As Object = Host.Campo("OGSServer")
    ''' <summary>
    ''' The size is saved before New forces 19, for Dispose to put back.
    ''' </summary>
    Private ReadOnly DG As Integer = Host.Main.DG

    Private Shared Function Porta() As Integer
        ' Port 0 lets the system choose a free port; stopping the listener frees it for the
        ' server, or leaves nothing listening for the server-down test.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Porta = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    Private Shared Function Avvia() As String
        Dim p As Integer = Porta()
        ' A background thread, so the server never keeps the test process alive.
        Dim t As New Thread(Sub() OGS.Main({p.ToString()})) With {.IsBackground = True}
        t.Start()
        ' The pause gives the server time to listen before the first request.
        Thread.Sleep(500)
        Return "http://127.0.0.1:" & p
    End Function

    Public Sub New()
        Host.Main.DG = 19
        Host.Chiama("OGSReset", True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Imposta(Indirizzo)
        Host.Main.DG = DG
        Host.Run(Sub() Host.Main.lstMosse.Rows.Clear())
        Host.Chiama("OGSReset", True)
    End Sub

    Private Shared Sub Imposta(ByVal Indirizzo As Object)
        ' Host.Campo only reads fields, so writing the private field needs reflection here.
        GetType(VideoKifu.frmMain).GetField("OGSServer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Host.Main, Indirizzo)
    End Sub

    ''' <summary>Puts the moves in the list and runs one tick of the broadcast timer to its end.</summary>
    Private Shared Sub Trasmetti(ParamArray Mosse() As String)
        Host.Run(Sub()
                     Host.Main.lstMosse.Rows.Clear()
                     For Each m As String In Mosse
                         Host.Main.lstMosse.Rows.Add({"", m})
                     Next
                 End Sub)
        ' The timer callback is called directly with a Nothing state, then the test spins until
        ' OGSIsBusy clears, for at most 30 seconds.
        Host.Chiama("OGSTimerCallback", New Object() {Nothing})
        SpinWait.SpinUntil(Function() Not CBool(Host.Campo("OGSIsBusy")), 30000)
    End Sub

    ''' <summary>The moves of the stand-in's SGF of the program's game.</summary>
    Private Shared Function MosseSulServer() As String
        Dim SGF As String = New WebClient().DownloadString(Server & "/api/v1/games/" & VKTV.OGSGameID & "/sgf/")
        ' Keeps only the move nodes in order; on 19 lines D4 becomes dp, with column d and row 19
        ' - 4 = 15 counted from the top as p.
        Return String.Concat(Regex.Matches(SGF, ";[BW]\[..\]").Cast(Of Match)().Select(Function(m) m.Value))
    End Function

    <Fact>
    Public Sub RecognisedMovesArriveOnTheServer()
        Imposta(Server)
        Trasmetti(" B: D4", " W: Q16", " B: Q3")
        Assert.Equal(";B[dp];W[pd];B[pq]", MosseSulServer())
    End Sub

    <Fact>
    Public Sub ACorrectedMoveIsUndoneAndReplayed()
        Imposta(Server)
        Trasmetti(" B: D4", " W: Q16")
        ' The second list differs only in White's move, so the broadcast has to take Q16 back and
        ' send Q4 (pp) in its place.
        Trasmetti(" B: D4", " W: Q4")
        Assert.Equal(";B[dp];W[pp]", MosseSulServer())
    End Sub

    <Fact>
    Public Sub TheGameIsResignedWhenTheLastTickEndsLaterThanTheTimeout()
        Imposta(Server)
        Trasmetti(" B: D4")
        ' At the exit a tick of the broadcast timer still runs, for longer than OGSTimeout.
        Dim Campo = Sub(Nome As String, Valore As Object) GetType(VideoKifu.frmMain).GetField(Nome, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Host.Main, Valore)
        ' A timer that never fires stands in OGSTimer's place, so no real tick starts while the
        ' exit is tested.
        Campo("OGSTimer", New Timer(Sub(o) Return, Nothing, Timeout.Infinite, Timeout.Infinite))
        Campo("OGSIsBusy", True)
        ' A pool thread holds OGSIsBusy for one second longer than OGSTimeout, the same as a last
        ' tick that ends too late.
        ThreadPool.QueueUserWorkItem(Sub(o)
                                         Thread.Sleep(VKTV.OGSTimeout + 1000)
                                         Campo("OGSIsBusy", False)
                                     End Sub)
        Host.Chiama("OGSExitMessage")
        Dim Chiusura As Task = CType(Host.Chiama("OGSCloseGame"), Task)
        Assert.True(Chiusura.Wait(20000))
        ' RE[W+R] is the SGF result for a White win by resignation.
        Assert.Contains("RE[W+R]", New WebClient().DownloadString(Server & "/api/v1/games/" & VKTV.OGSGameID & "/sgf/"))
    End Sub

    <Fact>
    Public Sub AServerThatIsDownIsReportedInTheStatusBar()
        ' Porta stops its listener, so connections to this port are refused.
        Imposta("http://127.0.0.1:" & Porta())
        Trasmetti(" B: D4")
        Assert.EndsWith("Broadcast error: no game created on OGS.", CStr(Host.Main.lblStatus.Tag))
    End Sub

End Class
