Imports System.Drawing
Imports System.Linq
Imports VideoKifu
Imports Xunit

''' <summary>The rules that the analysis applies to each move it adds: captures, suicide, ko, coordinates.</summary>
Public Class RulesTests
    Implements IDisposable

    Private ReadOnly Vecchie As Regolamento = Regole

    ''' <summary>A new 9x9 game under the given ko and suicide rules, its moves added through MossaOK as
    ''' the analysis adds them ("Pass" passes).</summary>
    Private Shared Function Gioca(ByVal Ko As Integer, ByVal Suicidio As Boolean, ParamArray Mosse() As String) As frmMain.Struttura
        Dim M As frmMain = Host.Main
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     Regole.Ko = Ko
                     Regole.SuicidioAmmesso = Suicidio
                     M.DG = 9
                     M.DG1 = 8
                     Host.Chiama("InizializzaMiniMediGoban")
                     For Each s As String In Mosse
                         Host.Chiama("MossaOK", M.Go2XY(s), 0, False, 0, False, False, False)
                     Next
                 End Sub)
        Return M.Partita
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Chiama("ResetGlobale")
        Regole = Vecchie
    End Sub

    <Fact>
    Public Sub AGroupIsCapturedAndTheMiniBoardStepsThroughTheMoves()
        ' Black fills the last liberty of two white stones on the edge.
        Dim P As frmMain.Struttura = Gioca(K_Giapponese, False, "A8", "A9", "B8", "B9", "C9")
        Dim M As frmMain = Host.Main
        Assert.Equal({-1, -1, 0, 0}, {P.Posizione(0, 0, 3), P.Posizione(1, 0, 3), P.Posizione(0, 0, 4), P.Posizione(1, 0, 4)})
        Assert.Equal(2, CType(Host.Campo("Catturate"), ArrayList).Count)
        ' Paused on a live source, the steps go back and on, and cmd0 back to the latest move.
        Dim Passi As New List(Of Object)
        Status = 2
        Host.Run(Sub()
                     Assert.Equal({" W: B9", " B: C9"}, {M.lstMosse(1, 3).Value, M.lstMosse(1, 4).Value})
                     Host.Chiama("Enabler", False, False, True)
                     For Each b As Windows.Forms.Button In {M.cmd0, M.cmdSX, M.cmdSX, M.cmdDX, M.cmd0}
                         Host.Chiama("cmdMiniGoban_Click", b, EventArgs.Empty)
                         Passi.Add(M.picStones.Tag & "," & M.lstMosse.CurrentCell.RowIndex & "," & M.cmd0.Enabled)
                     Next
                 End Sub)
        Assert.Equal({"4,4,False", "3,3,True", "2,2,True", "3,3,True", "4,4,False"}, Passi.ToArray())
    End Sub

    <Fact>
    Public Sub SuicideIsFlaggedWhereTheRulesForbidItAndTakenOffWhereTheyAllowIt()
        ' White's A9 has no liberty and captures nothing.
        Dim Mosse() As String = {"B9", "E5", "A8", "A9"}
        Dim P As frmMain.Struttura = Gioca(K_Giapponese, False, Mosse)
        Assert.Equal({32, -1}, {P.Avvisi(3), P.Posizione(0, 0, 3)})
        P = Gioca(K_SuperSituazionale, True, Mosse)
        Assert.Equal({0, 0}, {P.Avvisi(3), P.Posizione(0, 0, 3)})
    End Sub

    <Fact>
    Public Sub AKoRetakeIsFlaggedAsTheRuleSays()
        ' Black takes the ko at C8; White takes back at B8.
        Dim Ko() As String = {"B9", "C9", "A8", "B8", "B7", "C7", "H2", "D8", "C8"}
        Assert.Equal(64, Gioca(K_Giapponese, False, Ko.Concat({"B8"}).ToArray()).Avvisi(9))
        ' After a pass each, the Japanese rule lets White take back; positional superko does not.
        Dim Dopo() As String = Ko.Concat({"Pass", "Pass", "B8"}).ToArray()
        Assert.Equal(0, Gioca(K_Giapponese, False, Dopo).Avvisi(11))
        Assert.Equal(64, Gioca(K_SuperPosizionale, False, Dopo).Avvisi(11))
    End Sub

    <Fact>
    Public Sub CoordinatesGoBackAndForthWithAPass()
        Dim M As frmMain = Host.Main
        Dim Errati As New List(Of String)
        Dim Passo As Point
        Host.Run(Sub()
                     M.DG = 19
                     M.DG1 = 18
                     For x As Integer = 0 To 18
                         For y As Integer = 0 To 18
                             Dim s As String = " " & CStr(Host.Chiama("XY2Go", x, y, x + y + 1))
                             If M.Go2XY(s) <> New Point(x, y) Then Errati.Add(s)
                         Next
                     Next
                     Errati.Add(CStr(Host.Chiama("XY2Go", 8, 0, -1)))
                     Passo = M.Go2XY(" " & CStr(Host.Chiama("XY2Go", -1, -1, 2)))
                 End Sub)
        Assert.Equal({"J19"}, Errati.ToArray())
        Assert.Equal(New Point(-1, -1), Passo)
    End Sub

End Class
