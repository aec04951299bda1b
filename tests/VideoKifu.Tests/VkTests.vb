Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports VideoKifu
Imports Xunit

''' <summary>An analysis saved to a .vk file and loaded back from it.</summary>
Public Class VkTests
    Implements IDisposable

    ''' <summary>
    ''' These flags reach private instance fields through reflection, here and in Risposte.
    ''' </summary>
    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Private ReadOnly M As frmMain = Host.Main
    Private ReadOnly Cartella As String = Application.StartupPath & "/vk/"
    Private ReadOnly Video As String = Cartella & "game.avi"
    Private ReadOnly Vecchie As Regolamento = Regole
    Private ReadOnly VecchioIndice As Integer = Host.Main.cboRegoleV.SelectedIndex

    ''' <summary>A 9x9 game of four moves on a 12-frame video whose frame n is grey 20n, moves at
    ''' frames 2, 4, 6, 8, saved by the button; its .vk file is returned.</summary>
    Private Function Salvata() As String
        Directory.CreateDirectory(Cartella)
        ' MJPG at 6 fps, 64x48, colour: frame n is a uniform grey of 20n (0 to 220), so any pixel
        ' tells which frame is shown.
        Using W As New Emgu.CV.VideoWriter(Video, Emgu.CV.VideoWriter.Fourcc("M"c, "J"c, "P"c, "G"c), 6, New Size(64, 48), True)
            For n As Integer = 0 To 11
                W.Write(New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(64, 48, New Emgu.CV.Structure.Bgr(20 * n, 20 * n, 20 * n)).Mat)
            Next
        End Using
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     M.txtFile.Text = Video
                     M.optFile.Checked = True
                     Host.Chiama("SorgenteVideo", True)
                     ' The playback timer is stopped so frames change only through LoadFrame.
                     M.tmrVideo.Enabled = False
                     M.DG = 9
                     M.DG1 = 8
                     Host.Chiama("InizializzaMiniMediGoban")
                     ' The board's corners, as the analysis finds them.
                     For i As Integer = 0 To 1
                         For j As Integer = 0 To 1
                             ' Worked values for (i, j): (0,0) is (10,6), (1,0) is (54,6), (0,1)
                             ' is (4,42) and (1,1) is (60,42); each also goes to the Goban grid at
                             ' (8i, 8j).
                             M.Partita.Vertici(i, j, 0) = New Point(10 - 6 * j + (44 + 12 * j) * i, 6 + 36 * j)
                             CType(Host.Campo("Goban"), Point(,))(8 * i, 8 * j) = M.Partita.Vertici(i, j, 0)
                         Next
                     Next
                     Regole.Nome = "Chinese"
                     Regole.ConteggioTerritorio = False
                     For Each s As String In {"C3", "G7", "C7", "G3"}
                         ' The list ends with one extra row (five rows after four moves, as
                         ' checked below), so Rows.Count runs 1 to 4 and the frames loaded are 1,
                         ' 3, 5 and 7.
                         M.LoadFrame(M.lstMosse.Rows.Count * 2 - 1)
                         Host.Chiama("MossaOK", M.Go2XY(s), 0, False, 0, False, False, False)
                     Next
                     M.txtBianco.Text = "Rossi"
                     M.txtNero.Text = "Verdi"
                     M.cboKomi.Text = "7.5"
                     ' The game ID names the saved file, vktest.vk.
                     VKTV.GameID = "vktest"
                     M.txtDestinazione.Text = Cartella
                 End Sub)
        Return Salva()
    End Function

    ''' <summary>Clicks "Save game analysis now"; the file named in its message is returned.</summary>
    Private Function Salva() As String
        ' Single requires exactly one message box, and the last LF-separated line of its text is
        ' the file's path.
        Return Risposte(Sub() Host.Chiama("cmdSaveVK_Click", M.cmdSaveVK, EventArgs.Empty)).Single().Split(ChrW(10)).Last()
    End Function

    ''' <summary>Runs a on the form's thread, answering its message boxes (their texts are returned)
    ''' and its file dialog with Scelta.</summary>
    Private Shared Function Risposte(ByVal a As Action, Optional ByVal Scelta As String = "") As List(Of String)
        Dim Testi As New List(Of String)
        ' BeginInvoke queues the action on the form's thread and returns, so this thread can keep
        ' polling and close the modal boxes that would otherwise block the action.
        Dim Fatto As IAsyncResult = Host.Main.BeginInvoke(a)
        While Not Fatto.IsCompleted
            Thread.Sleep(200)
            Host.Run(Sub()
                         ' A message box is recognised by its private msgbox_text field; any other
                         ' visible form is taken as the file dialog.
                         For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x IsNot Host.Main AndAlso x.Visible).ToArray()
                             Dim t As FieldInfo = f.GetType().GetField("msgbox_text", Tutti)
                             If t IsNot Nothing Then
                                 ' CRs are removed so the texts compare with LF-only strings.
                                 Testi.Add(CStr(t.GetValue(f)).Replace(vbCr, ""))
                                 f.Close()
                             Else
                                 Dim B As FileDialog = Host.Main.dlgBrowser
                                 ' The name is typed into the dialog's private file name box and
                                 ' its open/save button clicked, as a user would.
                                 CType(GetType(FileDialog).GetField("fileNameComboBox", Tutti).GetValue(B), ComboBox).Text = Scelta
                                 CType(GetType(FileDialog).GetField("openSaveButton", Tutti).GetValue(B), Button).PerformClick()
                             End If
                         Next
                     End Sub)
        End While
        ' EndInvoke rethrows any exception the action raised on the form's thread.
        Host.Main.EndInvoke(Fatto)
        Return Testi
    End Function

    Private Shared Function Carica(ByVal Vk As String, Optional ByVal Scelta As String = "") As List(Of String)
        Host.Run(Sub()
                     ' The reset ensures that moves and details afterwards can only come from the
                     ' file.
                     Host.Chiama("ResetGlobale")
                     Host.Main.txtFile.Text = Vk
                 End Sub)
        Return Risposte(Sub() Host.Main.LoadVK(), Scelta)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     Host.Main.txtFile.Text = ""
                     Host.Main.txtFile.Enabled = True
                     Host.Main.cmdFile.Enabled = True
                     Host.Main.txtDestinazione.Text = ""
                     Host.Main.txtBianco.Text = ""
                     Host.Main.txtNero.Text = ""
                     Host.Main.cboRegoleV.SelectedIndex = VecchioIndice
                 End Sub)
        Regole = Vecchie
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
    End Sub

    ''' <summary>The move list, each move's frame and the last board.</summary>
    Private Function Gioco() As String
        ' The last, extra row is left out; each move's text is joined with its frame, then layer 3
        ' of the position is appended for all 81 points, x first within each row.
        Return String.Join(";", Enumerable.Range(0, M.lstMosse.Rows.Count - 1).Select(Function(r) M.lstMosse(1, r).Value & M.Partita.Fotogramma(r))) &
            String.Concat(Enumerable.Range(0, 81).Select(Function(k) M.Partita.Posizione(k Mod 9, k \ 9, 3)))
    End Function

    <Fact>
    Public Sub AnAnalysisSavedByTheButtonIsLoadedBackWithItsMovesAndDetails()
        Dim Vk As String = Salvata()
        Assert.Equal(Cartella & "vktest.vk", Vk)
        ' Saved again unchanged, among other analyses (sorted in natural order), the file is reused.
        File.WriteAllText(Cartella & "vktest_10.vk", "")
        Assert.Equal(Vk, Salva())
        Dim Prima As String = Gioco()
        ' Loading shows no message box at all.
        Assert.Empty(Carica(Vk))
        Assert.Equal(Prima, Gioco())
        Assert.Equal({"Rossi", "Verdi", "7.5", "Chinese", "False"}, {M.txtBianco.Text, M.txtNero.Text, M.cboKomi.Text, Regole.Nome, CStr(Regole.ConteggioTerritorio)})
        ' Clicking the second move shows its frame (grey 20n in frame n, the recorded index read).
        Host.Chiama("lstMosse_CellClick", M.lstMosse, New DataGridViewCellEventArgs(0, 1))
        ' The pixel at row 24, column 32 is the frame's centre, channel 0; MJPEG is lossy, hence
        ' the tolerance of 8 either side.
        Dim Grigio As Integer = CType(Host.Campo("FileOriginale"), Emgu.CV.Mat).ToImage(Of Emgu.CV.Structure.Bgr, Byte)().Data(24, 32, 0)
        Assert.InRange(Grigio, 20 * M.Partita.Fotogramma(1) - 8, 20 * M.Partita.Fotogramma(1) + 8)
    End Sub

    <Fact>
    Public Sub AFileWithAnotherHeaderIsRefusedAsCorrupt()
        Directory.CreateDirectory(Cartella)
        ' Any header other than the one the program writes makes the load fail as corrupt.
        File.WriteAllText(Cartella & "old.vk", "[VideoKifu by Paolo Ferri & Luca Rinaldi]" & vbCrLf)
        Assert.StartsWith("Error: the file contents are corrupt.", Carica(Cartella & "old.vk").Single())
    End Sub

    <Fact>
    Public Sub AMovedVideoIsAskedForAndItsNewPlaceWrittenInTheFile()
        Dim Vk As String = Salvata()
        Dim Nuovo As String = Cartella & "moved.avi"
        File.Move(Video, Nuovo)
        ' The missing video is reported, then the file dialog is answered with the new path; five
        ' rows mean the four moves plus the extra row.
        Assert.StartsWith("It is impossible to load the file:" & vbLf & Video, Carica(Vk, Nuovo).Single())
        Assert.Equal(5, M.lstMosse.Rows.Count)
        ' The .vk file is rewritten with the video's new location.
        Assert.Contains("Video file: " & Nuovo & vbCrLf, File.ReadAllText(Vk))
    End Sub

End Class
