Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports VideoKifu
Imports Xunit

''' <summary>"Create SGF file and kifu" (cmdCreate) after a 9x9 game whose moves the program added.</summary>
Public Class SgfTests
    Implements IDisposable

    Private ReadOnly Vecchie As Regolamento = Regole
    Private Shared ReadOnly Cartella As String = Path.Combine(Path.GetTempPath(), "vk-sgf") & Path.DirectorySeparatorChar
    ''' <summary>Caption and text of the message box that cmdCreate showed.</summary>
    Private Riquadro, Messaggio As String
    Private Lato As Size

    ''' <summary>Adds the moves through MossaOK to an analysed frame of its own, then presses Create
    ''' as Premi does.</summary>
    Private Function Crea(ByVal Freccia As Keys, ByVal Prima As Action, ParamArray Mosse() As String) As String
        Dim M As frmMain = Host.Main
        Nuova()
        Host.Run(Sub()
                     Host.Chiama("ResetGlobale")
                     M.DG = 9 : M.DG1 = 8
                     Host.Chiama("InizializzaMiniMediGoban")
                     For Each s As String In Mosse
                         Host.Chiama("MossaOK", M.Go2XY(s), 0, False, 0, False, False, False)
                     Next
                     M.txtDestinazione.Text = Cartella
                     Prima?.Invoke()
                     GetType(frmMain).GetField("FileAttuale", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(M, New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(400, 400))
                     Status = 2
                 End Sub)
        Return Premi(Freccia)
    End Function

    ''' <summary>An empty destination folder.</summary>
    Private Shared Sub Nuova()
        If Directory.Exists(Cartella) Then Directory.Delete(Cartella, True)
        Directory.CreateDirectory(Cartella)
    End Sub

    ''' <summary>Presses cmdCreate, picks Black's side with the arrow key Freccia and the side button on
    ''' the frame shown (Lato keeps its size), closes the message box, and returns the SGF written.</summary>
    Private Function Premi(ByVal Freccia As Keys) As String
        Dim M As frmMain = Host.Main
        Host.Run(Sub()
                     ' The form must show for the choice.
                     M.Show()
                     Dim T As New Timer With {.Interval = 200}
                     AddHandler T.Tick, Sub()
                                            If M.cmdPosizioneNero.Visible Then
                                                Lato = M.picFrame.Image.Size
                                                Host.Chiama("frmMain_KeyUp", M, New KeyEventArgs(Freccia))
                                                M.cmdPosizioneNero.PerformClick()
                                            End If
                                            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                If f IsNot M Then
                                                    Riquadro = f.Text
                                                    Messaggio = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                                    f.Close()
                                                End If
                                            Next
                                        End Sub
                     T.Start()
                     Host.Chiama("cmdCreate_Click", M.cmdCreate, EventArgs.Empty)
                     T.Dispose()
                 End Sub)
        Dim Sgf As String = File.ReadAllText(Directory.GetFiles(Cartella, "*.sgf").Single())
        ' SGF syntax: one game tree of nodes, each a list of properties with escaped values.
        Assert.Matches("^\s*\((\s*;(\s*[A-Z]+(\s*\[(\\.|[^\]\\])*\])+)*)+\s*\)\s*$", Sgf)
        Return Sgf
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Run(Sub()
                     For Each c As Control In {Host.Main.txtDestinazione, Host.Main.txtBianco, Host.Main.txtNero, Host.Main.cboRankNero, Host.Main.cboKomi, Host.Main.txtEvento, Host.Main.txtData, Host.Main.cboEsito}
                         c.Text = ""
                     Next
                     Host.Chiama("ResetGlobale")
                     Host.Main.txtFile.Text = ""
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        Regole = Vecchie
    End Sub

    <Fact>
    Public Sub CreateWritesTheMovesAndTheGameDetailsAsSgfAndTheKifu()
        ' A video analysed until the file ends, with grid tracking off (going back to the first
        ' move then takes the corners the start kept), then Create on the frame that the end left.
        Dim M As frmMain = Host.Main
        Nuova()
        Dim Video As String = AnalysisTests.Video(Cartella, {"C7", "G3", "C3", "G7"})
        Host.Run(Sub()
                     M.Show()
                     M.txtNero.Text = "Honinbo" : M.cboRankNero.Text = "9p" : M.txtBianco.Text = "Meijin"
                     M.cboKomi.Text = "6.5" : M.txtEvento.Text = "Cup" : M.txtData.Text = "2024-05-01" : M.cboEsito.Text = "B+R"
                     M.chkKifu.Checked = True
                     M.txtDestinazione.Text = Cartella
                     M.txtFile.Text = Video
                     Host.Chiama("SorgenteVideo", True)
                     M.chkDisableTracking.Checked = True
                 End Sub)
        AnalysisTests.Aspetta(Function() M.cmdElabora.Enabled, 120)
        Host.Run(Sub() M.cmdElabora.PerformClick())
        AnalysisTests.Aspetta(Function() M.lblStatus.Text = "Processing completed.", 300)
        Dim Sgf As String = Premi(Keys.Down)
        Assert.Equal(New Size(640, 480), Lato)
        For Each p As String In {"SZ[9]", "PW[Meijin]", "PB[Honinbo]BR[9p]", "RU[Japanese]KM[6.5]", "DT[2024-05-01]EV[Cup]", "RE[B+R]"}
            Assert.Contains(p, Sgf)
        Next
        Assert.Equal(";B[cc];W[gg];B[cg];W[gc])", Regex.Match(Sgf, ";B\[.*", RegexOptions.Singleline).Value.Replace(vbCrLf, "").Trim())
        ' The box lists both files; the kifu is as wide as the Kifu width says.
        Dim Kifu As String = Path.ChangeExtension(Directory.GetFiles(Cartella, "*.sgf").Single(), "png")
        Assert.Equal({"VideoKifu by Luca Bianchi & Paolo Verdi", "SGF file saved at the address:" & vbCrLf & Path.ChangeExtension(Kifu, "sgf") & vbCrLf & vbCrLf & "Kifu saved at the address:" & vbCrLf & Kifu}, {Riquadro, Messaggio})
        Using Img As Image = Image.FromFile(Kifu)
            Assert.Equal(CInt(M.cboLarghezza.Tag), Img.Width)
        End Using
    End Sub

    <Fact>
    Public Sub TheSgfIsSeenFromTheSideBlackWasChosenOn()
        ' B9 seen from each side in turn: north turns the board round, east and west a quarter; a pass stays one.
        Dim Visti As New List(Of String)
        For Each k As Keys In {Keys.Up, Keys.Right, Keys.Down, Keys.Left}
            Visti.Add(Regex.Match(Crea(k, Sub() Host.Main.chkKifu.Checked = False, "B9", "Pass", "E5"), ";B\[..\];W\[\]").Value)
        Next
        Assert.Equal({";B[hi];W[]", ";B[ib];W[]", ";B[ba];W[]", ";B[ah];W[]"}, Visti.ToArray())
    End Sub

    <Fact>
    Public Sub TheKifuWidthGoesBetweenCentimetresInchesAndPixels()
        Dim M As frmMain = Host.Main
        Dim Visti As New List(Of String)
        Host.Run(Sub()
                     M.cboLarghezza.SelectedIndex = 0
                     M.txtDPI.Text = "300" : M.txtLarghezza.Text = "10.16"
                     Host.Chiama("txtLarghezza_Leave", M.txtLarghezza, EventArgs.Empty)
                     M.cboLarghezza.SelectedIndex = 1
                     Visti.Add(M.cboLarghezza.Tag & " " & M.txtLarghezza.Text)
                     ' A new DPI keeps the width in inches and changes the pixels.
                     M.txtDPI.Text = "150"
                     Host.Chiama("txtDPI_Leave", M.txtDPI, EventArgs.Empty)
                     M.cboLarghezza.SelectedIndex = 2
                     Visti.Add(M.cboLarghezza.Tag & " " & M.txtLarghezza.Text)
                     M.cboLarghezza.SelectedIndex = 1 : M.txtDPI.Text = "300" : M.txtLarghezza.Text = "8"
                     Host.Chiama("CheckDimensioneKifu")
                 End Sub)
        Assert.Equal({"1200 4", "600 600"}, Visti.ToArray())
    End Sub

    <Fact>
    Public Sub AWarningLeftOnAMoveGoesIntoTheSgfAsAComment()
        ' White's A9 is suicide, which the Japanese rules forbid: the stone stays, flagged.
        Dim Sgf As String = Crea(Keys.Down, Sub()
                                                 Regole.Ko = K_Giapponese : Regole.SuicidioAmmesso = False
                                                 Host.Main.chkKifu.Checked = False
                                             End Sub, "B9", "E5", "A8", "A9")
        Assert.Contains("C[Warnings:" & vbCrLf & "  004. W: A9 (suicide move)]", Sgf)
        Assert.EndsWith("Warning!", Riquadro)
        Assert.EndsWith(vbCrLf & vbCrLf & "Warning list:" & vbCrLf & "  004. W: A9 (suicide move)", Messaggio)
    End Sub

End Class
