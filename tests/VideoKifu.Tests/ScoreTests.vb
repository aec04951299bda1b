Imports System.Drawing
Imports VideoKifu.modVideoKifu
Imports Xunit

Public Class ScoreTests

    ''' <summary>
    ''' Plays a finished 9x9 game into lstMosse and Partita.Posizione as MossaOK records them: White
    ''' walls column D, Black column E (or F9 for E9 when Dame), then Black fills J1 in its own area.
    ''' Presses Pulsante with the given rules and returns the text it shows; then undoes it all.
    ''' </summary>
    Private Function Punteggio(ByVal Territorio As Boolean, ByVal Komi As String, Optional ByVal Dame As Boolean = False, Optional ByVal Pulsante As String = "cmdPunteggio_Click") As String
        Dim M As VideoKifu.frmMain = Host.Main, Testo As String = ""
        Host.Run(Sub()
                     Dim Righe As Integer = M.lstMosse.Rows.Count, P As Integer(,,) = M.Partita.Posizione
                     Dim Mosse As New List(Of Point)
                     For y As Integer = 0 To 8
                         Mosse.Add(New Point(If(Dame And y = 0, 5, 4), y)) : Mosse.Add(New Point(3, y))
                     Next
                     Mosse.Add(New Point(8, 8))
                     M.DG = 9 : M.DG1 = 8
                     ' The side Black sits on, which the analysis sets; the moves are read through it.
                     Dim PosN As Reflection.FieldInfo = GetType(VideoKifu.frmMain).GetField("PosN", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                     Dim Prima As Regolamento = Regole, PrimaN As Object = PosN.GetValue(M)
                     PosN.SetValue(M, "S")
                     Regole.ConteggioTerritorio = Territorio : M.cboKomi.Text = Komi
                     For n As Integer = 0 To Mosse.Count - 1
                         Dim c As Integer = If(n Mod 2 = 0, 1, -1)
                         P(Mosse(n).X, Mosse(n).Y, 18) = c
                         M.lstMosse.Rows.Add(Format(n + 1, "  000") & ".", If(c = 1, " B: ", " W: ") & "ABCDEFGHJ"(Mosse(n).X) & (9 - Mosse(n).Y))
                     Next
                     Host.Chiama(Pulsante, Nothing, EventArgs.Empty)
                     Testo = M.cmdScoreOK.Text
                     For Each p0 As Point In Mosse
                         P(p0.X, p0.Y, 18) = 0
                     Next
                     Do While M.lstMosse.Rows.Count > Righe
                         M.lstMosse.Rows.RemoveAt(0)
                     Loop
                     M.cboEsito.Text = "" : M.cboKomi.Text = "" : M.cmdScoreOK.Visible = False
                     M.DG = -1 : M.DG1 = -1 : Regole = Prima : PosN.SetValue(M, PrimaN)
                 End Sub)
        Return Testo
    End Function

    <Fact>
    Public Sub EvaluateScoreShowsTheResultOfAFinishedGame()
        ' Black 35 points of territory, White 27, komi 0.5.
        Assert.Equal("The estimated result of the game is: Black wins by 7.5 points" & vbCrLf & "(territory scoring; komi: 0.5)", Punteggio(True, "0.5"))
    End Sub

    <Fact>
    Public Sub AreaScoringCountsTheStonesToo()
        ' Black's 10 stones against White's 9 add a point that territory scoring leaves out; the
        ' result's own button counts again.
        Assert.StartsWith("The estimated result of the game is: Black wins by 8.5 points", Punteggio(False, "0.5", False, "cmdScoreOK_Click"))
    End Sub

    <Fact>
    Public Sub KomiEqualToTheMarginIsADraw()
        Assert.StartsWith("The estimated result of the game is: draw" & vbCrLf, Punteggio(True, "8"))
    End Sub

    <Fact>
    Public Sub APointBetweenBothColoursIsNobodys()
        ' E9, between White's D9 and Black's F9 and E8, counts for neither side.
        Assert.StartsWith("The estimated result of the game is: Black wins by 6.5 points", Punteggio(True, "0.5", True))
    End Sub

End Class
