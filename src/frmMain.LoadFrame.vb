' LoadFrame obtains the next image, either by capturing a window (screenshot mode) or by reading
' the video source CaptureZ, and normalises it by padding, cropping and rotating. It then enhances
' the image and runs the per-frame grid and stone checks. FileOriginale (a Mat) and FileAttuale (a
' Bgr image) are rebuilt from each other after each step, so they describe the same picture.
' FileAttuale then feeds FileHLS, FrameBN and clones handed to bgwGrigliaAsynchrona. It returns
' False when no frame could be obtained or the acquisition block threw an exception, and True
' otherwise.
Option Explicit On
Imports System.Numerics

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Released to Nothing on every successfully loaded frame.
    ''' </summary>
    Private CannyQ As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
    Private FileAttuale As Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)
    ''' <summary>
    ''' Private copy handed to the background grid worker, so the worker never reads the FileAttuale
    ''' that the next frame replaces.
    ''' </summary>
    Private FileAttualeAsync As Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)
    Private FileAttualeQ As Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)
    Private FileHLS As Emgu.CV.Image(Of Emgu.CV.Structure.Hls, Byte)
    Private FrameBN As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
    Private FrameBNAsync As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
    ''' <summary>
    ''' Holds the previous frame's FrameBN, saved just before FrameBN is recomputed.
    ''' </summary>
    Private FrameBNOld As Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)
    Private FrameRettRosso As Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)

    ''' <summary>
    ''' A Fotogramma of 0 or more is a seek. In file analysis it repositions the capture, does not
    ''' set Salva or count the frame, and forces the frame to be redrawn.
    ''' </summary>
    Public Function LoadFrame(Optional ByVal Fotogramma As Integer = -1) As Boolean
        Dim i As Integer
        Dim IsScreenshot As Boolean = False
        ' Cleared first, so a failed load or a seek leaves Salva False.
        Salva = False
        ' An IP camera whose Tag is not yet True yields no frame.
        If optWebcam.Checked AndAlso SelectedWebcam = D("IP camera", -1) AndAlso Not CBool(txtWebcam.Tag) Then
            Return False
        End If
        Try
            If Fotogramma >= 0 AndAlso Analisi = A_File Then
                CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.PosFrames, Fotogramma)
            End If
            ' The loop compares SelectedWebcam with the screenshot entry for both indices 0 and 1,
            ' and either match selects screenshot mode.
            i = 0
            Do
                If SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", i) Then
                    IsScreenshot = True
                End If
                i += 1
            Loop While i <= 1
            If optWebcam.Checked AndAlso IsScreenshot Then
                ' With no window handle yet, the placeholder is shown and the handle is looked up
                ' from the title in cboFinestre. False is returned so a later call can capture.
                If hWnd = IntPtr.Zero Then
                    picFrame.Image = picFrame.InitialImage
                    If Not picEquazione.Visible Then
                        picEquazione.Visible = True
                    End If
                    If Not String.IsNullOrEmpty(cboFinestre.Text) Then
                        hWnd = FindWindow(Nothing, cboFinestre.Text)
                    End If
                    Return False
                End If
                Dim Cattura As Bitmap = FormCapture(hWnd)
                ' A failed capture clears the handle, or looks it up again by title, and yields no
                ' frame.
                If Cattura Is Nothing Then
                    If String.IsNullOrEmpty(cboFinestre.Text) Then
                        hWnd = IntPtr.Zero
                    Else
                        hWnd = FindWindow(Nothing, cboFinestre.Text)
                    End If
                    Return False
                End If
                FileAttuale = New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(Cattura)
                If Ritaglio = New Size(-1, -1) Then
                    CalcolaRitaglio()
                End If
                ' A capture smaller than the crop is padded at the bottom and right with a
                ' constant MCvScalar(0,0,255) border so the crop fits. For example, 800x600 with
                ' Ritaglio 1024x768 gets 168 rows and 224 columns, giving 1024x768.
                If FileAttuale.Width < Ritaglio.Width Or FileAttuale.Height < Ritaglio.Height Then
                    Dim Bordato As New Emgu.CV.Image(Of Emgu.CV.Structure.Bgr, Byte)(Math.Max(Ritaglio.Width, FileAttuale.Width), Math.Max(Ritaglio.Height, FileAttuale.Height))
                    Emgu.CV.CvInvoke.CopyMakeBorder(FileAttuale, Bordato, 0, Math.Max(0, Ritaglio.Height - FileAttuale.Height), 0, Math.Max(0, Ritaglio.Width - FileAttuale.Width), Emgu.CV.CvEnum.BorderType.Constant, New Emgu.CV.Structure.MCvScalar(0, 0, 255))
                    FileAttuale = Bordato.Clone()
                End If
                FileOriginale = FileAttuale.Mat.Clone()
                ' The first captured size becomes the baseline. Any later size change shows the
                ' warning only once, guarded by AvvisoScreenshot.
                If ScreenshotSize = New Size(0, 0) Then
                    ScreenshotSize = FileAttuale.Size
                ElseIf ScreenshotSize <> FileAttuale.Size AndAlso Not AvvisoScreenshot Then
                    cmdAvviso.Text = D("Warning: throughout the analysis do not minimise or change the size of the captured window (""???"").", -1).Replace("???", LiveForm)
                    cmdAvviso.Visible = True
                    AvvisoScreenshot = True
                End If
                Cattura.Dispose()
            Else
                ' VFPindex selects a Moltiplicatori entry from one end or the other. Below the
                ' last index, a frame is read only when DuplicationCounter is 0 and is reused
                ' Moltiplicatori(Count-1-VFPindex) times; a value of 3 gives one read and two
                ' repeats. Otherwise Moltiplicatori(VFPindex-Count+1) frames are read and only the
                ' last is kept; with Count 5 and VFPindex 6 that is Moltiplicatori(2).
                If VFPindex < Moltiplicatori.Count() - 1 Then
                    ' The frame read is kept as read, since FileOriginale becomes the cropped and
                    ' rotated copy below.
                    If DuplicationCounter = 0 Then
                        FileLetto = CaptureZ.QueryFrame()
                    End If
                    FileOriginale = FileLetto
                    DuplicationCounter += 1
                    If DuplicationCounter >= Moltiplicatori(Moltiplicatori.Count() - 1 - VFPindex) Then
                        DuplicationCounter = 0
                    End If
                Else
                    For i = 1 To Moltiplicatori(VFPindex - Moltiplicatori.Count() + 1)
                        FileOriginale = CaptureZ.QueryFrame()
                    Next
                End If
                ' If the read gives Nothing, FileAttuale keeps the previous image.
                If FileOriginale IsNot Nothing Then
                    FileAttuale = FileOriginale.ToImage(Of Emgu.CV.Structure.Bgr, Byte)(False)
                End If
                ' Reset so a later screenshot session sets a new baseline size.
                ScreenshotSize = New Size(0, 0)
            End If
            If Analisi = A_Stream AndAlso Status = S_Run Then
                If IsNothing(FileOld) OrElse IsNothing(FileOriginale) OrElse FileOriginale.Equals(FileOld) Then
                    ' FileOldN stops at 13, so it cannot grow
                    ' without bound. The status bar is flagged only after more than 12 unchanged
                    ' frames in a row.
                    If FileOldN <= 12 Then
                        FileOldN += 1
                    End If
                    If FileOldN > 12 AndAlso lblStatus.BackColor <> Color.Red Then
                        BarraDiStato("", False, True)
                    End If
                Else
                    ' Any changed frame restarts the count and restores the last status text, or
                    ' the default text.
                    FileOldN = 0
                    If lblStatus.BackColor <> SystemColors.Control Then
                        If String.IsNullOrEmpty(UltimoStato) Then
                            BarraDiStato(D("Looking for player's moves.", -1), False, False)
                        Else
                            BarraDiStato(UltimoStato, False, False)
                        End If
                    End If
                End If
                ' The clone is the baseline that the next stream frame is compared with.
                If Not IsNothing(FileOriginale) Then FileOld = FileOriginale.Clone()
            End If
            ' Ritaglio of (-1,-1) means the crop is not yet known, so it is computed lazily here.
            If Ritaglio = New Size(-1, -1) Then
                CalcolaRitaglio()
            End If
            ' Only streams are cropped, to Ritaglio at Offset. Copy turns the ROI into a
            ' standalone image.
            If Ritaglio <> New Size(-1, -1) AndAlso Analisi = A_Stream AndAlso FileAttuale.Size <> Ritaglio Then
                FileAttuale.ROI = New Rectangle(Offset.X, Offset.Y, Ritaglio.Width, Ritaglio.Height)
                FileAttuale = FileAttuale.Copy()
            End If
            ' FileOriginale is rebuilt from the cropped image so that rotation acts on the crop.
            If Not IsNothing(FileAttuale) Then
                FileOriginale = FileAttuale.Mat.Clone()
            End If
            ' Index 0 leaves the frame unrotated. Indexes 1 to 3 rotate the Mat in place, and
            ' FileAttuale is then rebuilt from it.
            Select Case cboRotazione.SelectedIndex
                Case 1
                    Emgu.CV.CvInvoke.Rotate(FileOriginale, FileOriginale, Emgu.CV.CvEnum.RotateFlags.Rotate90CounterClockwise)
                Case 2
                    Emgu.CV.CvInvoke.Rotate(FileOriginale, FileOriginale, Emgu.CV.CvEnum.RotateFlags.Rotate180)
                Case 3
                    Emgu.CV.CvInvoke.Rotate(FileOriginale, FileOriginale, Emgu.CV.CvEnum.RotateFlags.Rotate90Clockwise)
            End Select
            If cboRotazione.SelectedIndex > 0 Then
                FileAttuale = FileOriginale.ToImage(Of Emgu.CV.Structure.Bgr, Byte)(False)
            End If
            DimensioneFrameElaborato = FileAttuale.Size
            If Status = S_Start AndAlso optWebcam.Checked Then
                ' TimeMachine is a ring buffer. With UBound 9 there are 10 slots and TMindex 9
                ' wraps to 0.
                TimeMachine(TMindex) = FileOriginale.Clone()
                TMindex = (TMindex + 1) Mod (UBound(TimeMachine, 1) + 1)
            End If
            If Fotogramma < 0 Then
                Salva = True
                FrameEsaminati += 1
            End If
            If Analisi = A_File Then
                ' Clamped so the slider never receives a value outside its range.
                trbMosse.Value = Math.Max(trbMosse.Minimum, Math.Min(trbMosse.Maximum, IndiceFotogramma()))
            End If
        Catch ex As Exception
            ' Any exception during acquisition calls SorgenteVideo, waits Pausa milliseconds and
            ' returns False, so the processing below runs only on a loaded frame.
            SorgenteVideo(optFile.Checked Or optWebcam.Checked)
            Threading.Thread.Sleep(Pausa)
            Return False
        End Try
        ' Enhancement order: automatic gamma, then a lookup through the Sigmoid table, then
        ' optional unsharp masking.
        CV_Autogamma(FileAttuale)
        Emgu.CV.CvInvoke.LUT(FileAttuale, Sigmoid, FileAttuale)
        If chkUSM.Checked Then
            ' USM holds the panel's clamped values (txtUSM_TextChanged); the factor 1–1000 %
            ' becomes 0.01–10.
            CV_UnSharpMasking(FileAttuale, USM.Fattore / 100, USM.Raggio, USM.Soglia)
        End If
        If Not IsNothing(FrameBN) Then
            FrameBNOld = FrameBN.Clone()
        End If
        FrameBN = CV_DifferenceOfGaussians(FileAttuale)
        ' When DG is negative, FrameRettRosso is a plain copy; otherwise grid tracking runs while
        ' running, from phase F_AttesaPrimaBianca onward.
        If DG < 0 Then
            FrameRettRosso = FileAttuale.Clone()
        ElseIf Fase >= F_AttesaPrimaBianca And Status = S_Run Then
            ' EvitareAMR suppresses tracking for one frame and clears itself.
            If EvitareAMR Then
                EvitareAMR = False
            ElseIf GrigliaAsyncStabile = 3 AndAlso SpostamentoMaxVertici(Goban, GobanAsync) > 2 Then
                Dim RicalcolaPdV As Boolean = Not CheckSpostamentoGriglia(1, GobanAsync, Goban, False)
                CopiaGoban(GobanAsync, Goban)
                InizializzaRitagli()
                InizializzaBirapporti()
                If RicalcolaPdV Then
                    PdV7D = PdV()
                End If
                GrigliaAsyncStabile -= 1
                ' If the confirmed corner cross-ratio differs from the current one by more than 24
                ' times BVToll, SpaziaturaHT is switched off. For example, BVToll 0.01 and a
                ' difference of 0.3 gives 30.
                If BirapportoVerticiConfermato.Magnitude > 0 Then
                    Dim Differenza As Numerics.Complex = BirapportoVerticiConfermato - AMRBirapporto(Goban(0, 0), Goban(DG1, 0), Goban(DG1, DG1), Goban(0, DG1))
                    If Differenza.Magnitude / BVToll > 24 Then
                        SpaziaturaHT = False
                    End If
                End If
            Else
                ' Otherwise tracking runs synchronously, and birapporti are rebuilt only on
                ' AMR_OK. GrigliaAsyncStabile is capped at 2, so the async grid must reach 3 again
                ' before it is adopted.
                If Not chkDisableTracking.Checked AndAlso AMR() = AMR_OK Then
                    InizializzaBirapporti()
                End If
                GrigliaAsyncStabile = Math.Min(GrigliaAsyncStabile, 2)
            End If
        End If
        FileHLS = FileAttuale.Convert(Of Emgu.CV.Structure.Hls, Byte)()
        If Not IsNothing(CannyQ) Then
            CannyQ = Nothing
        End If
        ' Dubbi is computed only from F_RicercaPietre onward, with Numero-1 floored at 0, and is
        ' -1 before that.
        If Fase >= F_RicercaPietre Then
            Dubbi = CheckVuotoGlobale(Math.Max(Numero - 1, 0))
        Else
            Dubbi = -1
        End If
        ' A new background grid search starts only when the worker is idle. It gets cloned images
        ' and the last row index of lstMosse.
        If Not chkDisableTracking.Checked AndAlso Not bgwGrigliaAsincrona.IsBusy AndAlso Fase >= F_AttesaPrimaBianca AndAlso Status = S_Run Then
            FrameBNAsync = FrameBN.Clone()
            FileAttualeAsync = FileAttuale.Clone()
            bgwGrigliaAsincrona.RunWorkerAsync(lstMosse.Rows.Count - 1)
        End If
        ' In file mode the title shows the stream position in seconds; in live mode it shows the
        ' time elapsed since InizioAnalisi.
        If Analisi = A_File Then
            Text = FormattaTempo(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.PosMsec) / 1000, False, False)
        Else
            Text = FormattaTempo(Now.Subtract(InizioAnalisi).TotalSeconds, False, False)
        End If
        Text = Text & " " & D("[Frame: ", -1)
        ' File mode shows IndiceFotogramma minus one; live mode shows it unchanged.
        If Analisi = A_File Then
            Text = Text & Format(IndiceFotogramma() - 1, "#,###,###,##0")
        Else
            Text = Text & Format(IndiceFotogramma(), "#,###,###,##0")
        End If
        Text = Text & FrameTotali & "] " & NomeSorgenteVideo & " - VideoKifu by Sample Author & Other Author"
        If chkMostraFotogramma.Checked Or Status = S_Start Or Status = S_Pause Then
            ' A seek request always redraws the frame.
            If Fase = F_RiconoscimentoGriglia And Griglia.OK = 0 Or Fotogramma >= 0 Then
                ' The image shown is FileAttualeQ when DG is positive and chkRettifica is checked,
                ' otherwise FileAttuale.
                If DG > 0 And chkRettifica.Checked Then
                    picFrame.Image = FileAttualeQ.ToBitmap()
                Else
                    picFrame.Image = FileAttuale.ToBitmap()
                End If
                If picEquazione.Visible Then
                    picEquazione.Visible = False
                End If
            End If
        Else
            ' With display off, the placeholder and the equation picture are shown. The icon
            ' becomes a zeroed tachometer when it is wide enough, otherwise its initial image.
            picFrame.Image = picFrame.InitialImage
            If Not picEquazione.Visible Then
                picEquazione.Visible = True
            End If
            If picIcona.Visible Then
                If picIcona.Width >= LatoTachimetroMinimo Then
                    VisualizzaTachimetro(0)
                Else
                    picIcona.Image = picIcona.InitialImage
                End If
            End If
        End If
        picFrame.Refresh()
        If Status = S_Start Then
            ' While starting, the destination box turns red on yellow until it names an existing
            ' folder.
            If Not String.IsNullOrEmpty(txtDestinazione.Text) AndAlso IO.Directory.Exists(txtDestinazione.Text) Then
                txtDestinazione.BackColor = SystemColors.Control
                txtDestinazione.ForeColor = SystemColors.WindowText
            Else
                txtDestinazione.BackColor = Color.Red
                txtDestinazione.ForeColor = Color.Yellow
            End If
        End If
        ' Pending UI messages are processed so the refreshed picture and controls update before
        ' returning.
        Application.DoEvents()
        If Status = S_Start Then
            ' A negative distance greys out the indicator. Otherwise the distance is divided by
            ' DimensionePietra: 0.75 or less is red, above 1.5 is green, and anything between is
            ' yellow. For example, 30/24 = 1.25 gives yellow.
            i = DistanzaGrigliaDaBordo()
            If i < 0 Then
                lblGrigliaFPS.Image = imlIcone.Images("lblGrigliaBlack.png")
                lblGrigliaFPS.Enabled = False
            Else
                Dim Rapporto As Double = DistanzaGrigliaDaBordo() / DimensionePietra(DG1 \ 2, DG1, 0)
                If Rapporto <= 0.75 Then
                    lblGrigliaFPS.Image = imlIcone.Images("lblGrigliaRed.png")
                ElseIf Rapporto > 1.5 Then
                    lblGrigliaFPS.Image = imlIcone.Images("lblGrigliaGreen.png")
                Else
                    lblGrigliaFPS.Image = imlIcone.Images("lblGrigliaYellow.png")
                End If
                lblGrigliaFPS.Enabled = True
            End If
        End If
        Return True
    End Function

End Class
