Imports System.Drawing
Imports System.Linq
Imports VideoKifu
Imports Xunit

''' <summary>Corrections made during a pause: move text typed into the list, rows inserted and removed.</summary>
Public Class EditTests
    Implements IDisposable

    Private ReadOnly M As frmMain = Host.Main

    ''' <summary>A 9x9 game played through MossaOK as the analysis adds moves, then paused on a frame
    ''' as a pause leaves it.</summary>
    Public Sub New()
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     M.DG = 9 : M.DG1 = 8
                     Host.Chiama("InizializzaMiniMediGoban")
                     For Each s As String In {"A8", "A9", "B8", "B9", "E5"}
                         Host.Chiama("MossaOK", M.Go2XY(s), 0, False, 0, False, False, False)
                     Next
                     GetType(frmMain).GetField("FileAttuale", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(M, New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(200, 200))
                     Status = 2
                 End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Chiama("ResetGlobale")
    End Sub

    ''' <summary>Types t over the move text of row r as a user does: a click on the text, then Enter.</summary>
    Private Sub Scrivi(ByVal r As Integer, ByVal t As String)
        Host.Run(Sub()
                     M.lstMosse.CurrentCell = M.lstMosse(1, r)
                     Host.Chiama("lstMosse_CellContentClick", M.lstMosse, New Windows.Forms.DataGridViewCellEventArgs(1, r))
                     M.lstMosse.EditingControl.Text = t
                     M.lstMosse.EndEdit()
                 End Sub)
    End Sub

    <Fact>
    Public Sub AMoveTypedIntoTheListChangesThePositionAndItsCaptures()
        ' Black's last move becomes C9, which takes the two white stones on the edge.
        Scrivi(4, "c9")
        Dim P As frmMain.Struttura = M.Partita
        Assert.Equal(" B: C9", CStr(M.lstMosse(1, 4).Value))
        ' No row is added: the new-row line stays empty.
        Assert.Equal({0, 0, 1, 0, 6}, {P.Posizione(0, 0, 4), P.Posizione(1, 0, 4), P.Posizione(2, 0, 4), P.Posizione(4, 4, 4), M.lstMosse.Rows.Count})
    End Sub

    <Fact>
    Public Sub ASyntaxErrorIsRefused()
        ' A beep, and the move that stood comes back, its stone still on the board.
        Scrivi(4, "Z9")
        Assert.Equal(" B: E5", CStr(M.lstMosse(1, 4).Value))
        Assert.Equal(1, M.Partita.Posizione(4, 4, 4))
    End Sub

    <Fact>
    Public Sub AStoneAddedWithAMoveNumberThatIsNoNumberIsAHandicapStone()
        ' The board's menu adds a stone on D5, and "x" is typed as its move number: as 0, the
        ' stone goes first.
        Host.Run(Sub()
                     Dim T As New Windows.Forms.Timer With {.Interval = 300}
                     AddHandler T.Tick, Sub()
                                            For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray()
                                                If f IsNot M AndAlso f.Visible Then
                                                    f.Controls.OfType(Of Windows.Forms.TextBox)().First().Text = "x"
                                                    f.AcceptButton.PerformClick()
                                                End If
                                            Next
                                        End Sub
                     T.Start()
                     Host.Chiama("PopupAggiungi", New Windows.Forms.ToolStripMenuItem With {.Tag = New Point(3, 4)}, EventArgs.Empty)
                     T.Dispose()
                 End Sub)
        Dim Righe As String = String.Join(",", Enumerable.Range(0, M.lstMosse.Rows.Count - 1).Select(Function(r) CStr(M.lstMosse(0, r).Value) & CStr(M.lstMosse(1, r).Value)))
        Assert.Equal("  001. B: D5,  002. B: A8,  003. W: A9,  004. B: B8,  005. W: B9,  006. B: E5", Righe)
    End Sub

    <Fact>
    Public Sub ARowIsInsertedAndRemoved()
        Dim Testi = Function() String.Join(",", Enumerable.Range(0, 6).Select(Function(r) CStr(M.lstMosse(1, r).Value) & M.Partita.Avvisi(r)))
        M.Partita.Avvisi(3) = 512
        Host.Run(Sub()
                     M.lstMosse.CurrentCell = M.lstMosse(1, 3)
                     Host.Chiama("cmdAggiungi_Click", M.cmdAggiungi, EventArgs.Empty)
                 End Sub)
        ' A pass goes in before B9: the later rows move down with their warnings, and change colour.
        Assert.Equal(" B: A80, W: A90, B: B80, W: Pass8, B: B9512, W: E50", Testi())
        Host.Run(Sub() Host.Chiama("cmdTogli_Click", M, EventArgs.Empty))
        Assert.Equal(" B: A80, W: A90, B: B80, W: B9512, B: E50,0", Testi())
    End Sub

End Class
