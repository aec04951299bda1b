Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Xunit

Public Class AnalysisTests

    ''' <summary>
    ''' Writes a DG×DG game seen at a slight angle: two seconds of empty board, one stone every 20
    ''' frames at 25 fps, then Coda frames of the last position. "C2-C3" plays C2 and takes C3 off
    ''' the board ten frames later. White stones are white discs ringed in grey, or plain discs of
    ''' the colour Bianca. Each frame gets noise of its own, up to Rumore levels either way, as a
    ''' camera's has.
    ''' </summary>
    Friend Shared Function Video(ByVal Cartella As String, ByVal Mosse As String(), Optional ByVal DG As Integer = 9, Optional ByVal Bianca As Brush = Nothing, Optional ByVal Rumore As Integer = 0, Optional ByVal Coda As Integer = 40) As String
        Dim Nome As String = Path.Combine(Cartella, "Test.avi")
        Dim Tavola(DG - 1, DG - 1) As Integer, Q As Single = 360 / (DG - 1), R As Single = Q * 7 / 15
        Dim M As Mat = CvInvoke.GetPerspectiveTransform({New PointF(0, 0), New PointF(420, 0), New PointF(420, 420), New PointF(0, 420)},
                                                        {New PointF(150, 50), New PointF(490, 50), New PointF(555, 430), New PointF(85, 430)})
        Dim Caso As New Random(1)
        Dim W As New VideoWriter(Nome, VideoWriter.Fourcc("M"c, "J"c, "P"c, "G"c), 25, New Size(640, 480), True)
        For f As Integer = 0 To 50 + 20 * Mosse.Length + Coda
            Dim k As Integer = (f - 50) \ 20
            If f >= 50 And (f - 50) Mod 20 < 11 And k < Mosse.Length Then
                ' Frame 0 of a move places its stone, frame 10 removes the stone it captures.
                Dim Punti As String() = Mosse(k).Split("-"c)
                Dim i As Integer = If((f - 50) Mod 20 = 0, 0, 1)
                If i < Punti.Length Then Tavola("ABCDEFGHJKLMNOPQRST".IndexOf(Punti(i)(0)), DG - CInt(Punti(i).Substring(1))) = If(i = 1, 0, If(k Mod 2 = 0, 1, -1))
            End If
            Dim Piana As New Bitmap(420, 420)
            Using g As Graphics = Graphics.FromImage(Piana), Linea As New Pen(Color.Black, 2)
                g.Clear(Color.FromArgb(222, 172, 104))
                For i As Integer = 0 To DG - 1
                    g.DrawLine(Linea, 30 + Q * i, 30, 30 + Q * i, 390)
                    g.DrawLine(Linea, 30, 30 + Q * i, 390, 30 + Q * i)
                Next
                For x As Integer = 0 To DG - 1
                    For y As Integer = 0 To DG - 1
                        If Tavola(x, y) <> 0 Then g.FillEllipse(If(Tavola(x, y) = 1, Brushes.Black, If(Bianca, Brushes.White)), 30 + Q * x - R, 30 + Q * y - R, 2 * R, 2 * R)
                        If Tavola(x, y) = -1 And Bianca Is Nothing Then g.DrawEllipse(Pens.Gray, 30 + Q * x - R, 30 + Q * y - R, 2 * R, 2 * R)
                    Next
                Next
            End Using
            Dim Fotogramma As New Image(Of Bgr, Byte)(640, 480)
            CvInvoke.WarpPerspective(New Image(Of Bgr, Byte)(Piana), Fotogramma, M, New Size(640, 480), Inter.Area, Warp.Default, BorderType.Constant, New MCvScalar(70, 100, 70))
            Dim Dati As Byte(,,) = Fotogramma.Data
            If Rumore > 0 Then
                For y As Integer = 0 To 479
                    For x As Integer = 0 To 639
                        For c As Integer = 0 To 2
                            Dati(y, x, c) = Math.Max(0, Math.Min(255, Dati(y, x, c) + Caso.Next(-Rumore, Rumore + 1)))
                        Next
                    Next
                Next
            End If
            W.Write(Fotogramma.Mat)
        Next
        W.Dispose()
        Return Nome
    End Function

    Friend Shared Sub Aspetta(ByVal Condizione As Func(Of Boolean), ByVal Secondi As Integer)
        Dim Fatto As Boolean
        For i As Integer = 1 To Secondi * 5
            Host.Run(Sub() Fatto = Condizione())
            If Fatto Then Exit For
            Thread.Sleep(200)
        Next
        Assert.True(Fatto)
    End Sub

    <Fact>
    Public Sub AVideoIsAnalysedIntoItsMoves()
        ' A 19×19 game with a capture, C2 takes the white stone at C3, and light grey white stones
        ' that look small, Q16 in the far half, or lie on the first line, A10; the frames have
        ' light noise.
        Dim Mosse As String() = {"C4", "C3", "B3", "Q16", "D3", "A10", "C2-C3", "E5"}
        Dim Main As VideoKifu.frmMain = Host.Main
        Dim Cartella As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName & "/"
        Dim Nome As String = Video(Cartella, Mosse, 19, Brushes.LightGray, 8, 400)
        Dim Destinazione As String = ""
        Host.Run(Sub()
                     Main.Show()
                     Destinazione = Main.txtDestinazione.Text
                     Main.txtDestinazione.Text = Cartella
                     Main.txtFile.Text = Nome
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        ' The grid is found and stable, then Start; the hold on Stop ends the analysis.
        Aspetta(Function() Main.cmdElabora.Enabled, 120)
        Host.Run(Sub() Main.cmdElabora.PerformClick())
        ' A pause (taken at the end of a tick) and the resume lose no move.
        Aspetta(Function() Main.lstMosse.Rows.Count > 3, 200)
        Host.Run(Sub() Main.cmdElabora.PerformClick())
        Aspetta(Function() Main.cmdElabora.ImageKey = "cmdPlay.png", 60)
        Host.Run(Sub() Main.cmdElabora.PerformClick())
        Aspetta(Function() Main.lstMosse.Rows.Count > Mosse.Length, 300)
        ' Over 30 seconds of a still board with three stones of each colour: no point looks in
        ' doubt, so no candidate ending is saved (as a .vk) for the End game dialog.
        Thread.Sleep(35000)
        Assert.Empty(Directory.GetFiles(Cartella, "*.vk"))
        Host.Run(Sub() Host.Chiama("cmdArresta_MouseDown", Main.cmdArresta, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)))
        Aspetta(Function() Main.lblStatus.Text = "Processing completed.", 60)
        Dim Lista As New List(Of String)
        Host.Run(Sub()
                     For r As Integer = 0 To Main.lstMosse.Rows.Count - 2
                         Lista.Add(CStr(Main.lstMosse.Rows(r).Cells(1).Value).Trim())
                     Next
                     ' Back to no game and no source.
                     Host.Chiama("ResetGlobale")
                     Main.txtDestinazione.Text = Destinazione
                     Main.txtFile.Text = ""
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        Directory.Delete(Cartella, True)
        Assert.Equal(Mosse.Select(Function(m, i) If(i Mod 2 = 0, "B: ", "W: ") & m.Split("-"c)(0)).ToArray(), Lista.ToArray())
    End Sub

    <Fact>
    Public Sub AFrameShownSeveralTimesIsRotatedOnce()
        ' At the lowest speed each frame of the file is shown eight times, here turned 90°.
        Dim Main As VideoKifu.frmMain = Host.Main
        Dim Cartella As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName & "/"
        Dim Nome As String = Video(Cartella, {"E5"})
        Dim Dimensioni As New List(Of Size)
        Dim Velocità As Integer = Main.cboFPS.SelectedIndex
        Host.Run(Sub()
                     Main.cboRotazione.SelectedIndex = 1
                     Main.cboFPS.SelectedIndex = 0
                     Main.txtFile.Text = Nome
                     Host.Chiama("SorgenteVideo", True)
                     For i As Integer = 1 To 3
                         Main.LoadFrame()
                         Dimensioni.Add(CType(Host.Campo("DimensioneFrameElaborato"), Size))
                     Next
                     Main.cboRotazione.SelectedIndex = 0
                     Main.cboFPS.SelectedIndex = Velocità
                     Main.txtFile.Text = ""
                     Host.Chiama("SorgenteVideo", True)
                 End Sub)
        Directory.Delete(Cartella, True)
        Assert.Equal({New Size(480, 640), New Size(480, 640), New Size(480, 640)}, Dimensioni.ToArray())
    End Sub

End Class
