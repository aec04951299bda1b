' Chooses and opens the video source (a file, a capture device, an IP stream or screen capture)
' through Emgu.CV's VideoCapture held in CaptureZ. It updates the form title, option labels,
' buttons and placeholder images to match. SorgenteVideoDisattiva is the shared fallback: it
' resets that state and returns False, so callers can assign its result straight to their active
' flag. The other helpers measure corner drift between two grids, log elapsed time since
' Cronometro, stop the frame-saving worker, and shut down all workers and timers before exiting.
' The last one builds the board-coordinate tooltip and highlights the matching rows in the move
' list.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

 Private Const LatoTachimetroMinimo As Integer = 164         'Larghezza minima dell'icona per visualizzare il tachimetro.
 ''' <summary>
 ''' Highlighting and colour restoring in ToolTipFrame only touch move rows whose Partita.Avvisi
 ''' value is at or below this constant; other rows keep their own cell colours.
 ''' </summary>
 Private Const I_MascheraBitAvvisi As Integer = 923


 ''' <summary>
 ''' AttivaVideo is a request on entry and becomes the outcome: every failure path overwrites it
 ''' with False, and the tail of the method sets controls and the placeholder from that final value.
 ''' </summary>
 Private Sub SorgenteVideo(AttivaVideo As Boolean)
  ' Any previous capture is released first, so switching source does not leave the old one open.
  If CaptureZ IsNot Nothing Then
   CaptureZ.Dispose()
  End If
  If optFile.Checked Then  'Video da file.
   ' A .vk file is not opened as video, and the method returns before any label or button is
   ' updated.
   If txtFile.Text.ToLower.EndsWith(".vk") Then Exit Sub
   If Not String.IsNullOrEmpty(txtFile.Text) AndAlso File.Exists(txtFile.Text) Then
    CaptureZ = New VideoCapture(txtFile.Text)
    NomeSorgenteVideo = txtFile.Text
    ' Shows the last frame index, which is the count minus one, clamped at zero. A 1,500-frame
    ' file gives "/1,499", while a file reporting 0 or 1 frames gives "/0" and is treated below as
    ' having no video.
    FrameTotali = "/" & Format(Max(CInt(CaptureZ.GetCaptureProperty(CapProp.FrameCount)) - 1, 0), "#,###,###,##0")
    If FrameTotali = "/0" Then   'Forse è un m4a ?
     AttivaVideo = SorgenteVideoDisattiva(False)
    Else
     Analisi = A_File
     Text = NomeSorgenteVideo & " - VideoKifu by Luca Rossi & Paolo Bruni"
     ' When a .vk file is loaded, the timer is not started and the frame counter is not reset
     ' here.
     If Not CaricatoVK Then
      tmrVideo.Enabled = True
      Numero = 0
     End If
     optFile.Tag = " (" & Format(CInt(CaptureZ.GetCaptureProperty(CapProp.FrameWidth)), "") & "×" & Format(CInt(CaptureZ.GetCaptureProperty(CapProp.FrameHeight)), "")
     ' Builds a suffix such as " (1920×1080, duration @ 29.97 ###):", with the duration computed
     ' as frame count divided by fps. The next line replaces the label's colon with the whole
     ' suffix and the ### with the translated FPS.
     If CaptureZ.GetCaptureProperty(CapProp.Fps) > 0 Then optFile.Tag = CStr(optFile.Tag) & ", " & FormattaTempo(CaptureZ.GetCaptureProperty(CapProp.FrameCount) / CaptureZ.GetCaptureProperty(CapProp.Fps), False, False) & " @ " & Format(CaptureZ.GetCaptureProperty(CapProp.Fps), "0.##") & " ###):" Else optFile.Tag = CStr(optFile.Tag) & "):"
     optFile.Text = D("&Video file:", -1).Replace(":", CStr(optFile.Tag)).Replace("###", D("FPS", -1))
    End If
   Else
    AttivaVideo = SorgenteVideoDisattiva(False)
   End If
  ElseIf optWebcam.Checked Then  'Video live.
   FrameTotali = ""
   Cursor = Cursors.WaitCursor
   If cboWebcam.SelectedIndex >= 0 Then
    Try
     ' The IP camera is opened only when txtWebcam.Tag holds True, and screenshot mode opens no
     ' VideoCapture at all.
     If SelectedWebcam = D("IP camera", -1) Then
      If CBool(txtWebcam.Tag) Then
       CaptureZ = New VideoCapture(LiveIP)
      Else
       AttivaVideo = SorgenteVideoDisattiva(True)
      End If
     ElseIf SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1) Then
      CaptureZ = New VideoCapture(IndiceElemento(cboWebcam, SelectedWebcam))
     End If
     ' A 1920×1080 resolution is requested from camera and IP sources only, because screenshot
     ' mode has no capture object to configure.
     If AttivaVideo Then
      If SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1) Then
       CaptureZ.SetCaptureProperty(CapProp.FrameWidth, 1920)
       CaptureZ.SetCaptureProperty(CapProp.FrameHeight, 1080)
      End If
      NomeSorgenteVideo = SelectedWebcam
      If (SelectedWebcam = D("IP camera", -1) Or SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1)) And CBool(txtWebcam.Tag) Then NomeSorgenteVideo &= " (" & txtWebcam.Text & ")"
      Analisi = A_Stream
      tmrVideo.Enabled = True
      CalcolaRitaglio()
     End If
    Catch ex As Exception
     ' A failure while opening resets the live label and clears txtWebcam.Tag, so the IP camera
     ' branch will not open until the tag is set True again.
     AttivaVideo = SorgenteVideoDisattiva(True)
     txtWebcam.Tag = False
    End Try
   Else
    AttivaVideo = SorgenteVideoDisattiva(True)
   End If
   Cursor = Cursors.Default
  End If
  ' The placeholder picture shows whenever no source is active. The empty speedometer is drawn
  ' only if the icon is at least LatoTachimetroMinimo wide; otherwise the icon's initial image is
  ' restored.
  picEquazione.Visible = Not AttivaVideo
  If picEquazione.Visible And picIcona.Visible Then
   If picIcona.Width >= LatoTachimetroMinimo Then
    VisualizzaTachimetro(0.0)  'Visualizza quello vuoto.
   Else
    picIcona.Image = picIcona.InitialImage
   End If
  End If
  If AttivaVideo AndAlso Fase = F_RiconoscimentoGriglia AndAlso DR(0) > 0 Then BarraDiStato(D("Looking for goban position.", -1), False, False)
  ' And binds tighter than Or, so processing is allowed with a loaded .vk and either the file
  ' option, or the live option with an active source.
  cmdElabora.Enabled = CaricatoVK And optFile.Checked Or CaricatoVK And optWebcam.Checked And AttivaVideo
  cmdArresta.Enabled = cmdElabora.Enabled
  cmdGriglia.Enabled = AttivaVideo And Status < S_Kifu
  If Status = S_Start Then OldFrame = -1
  If Fase = F_RiconoscimentoGriglia Then FrameEsaminati = 0
  ' The analysis start time is reset on every call, whatever the outcome.
  InizioAnalisi = Now
 End Sub

 ''' <summary>
 ''' Clears only the label of the source type that failed, and for a file it also empties the path
 ''' box. Returns False so callers can write AttivaVideo = SorgenteVideoDisattiva(...).
 ''' </summary>
 Private Function SorgenteVideoDisattiva(LiveFeed As Boolean) As Boolean
  Analisi = A_NessunaSorgente
  FrameTotali = ""
  Text = "VideoKifu by Luca Rossi & Paolo Bruni"
  If LiveFeed Then
   optWebcam.Tag = ":"
   optWebcam.Text = D("&Live feed:", -1)
  Else
   txtFile.Text = ""
   optFile.Tag = ":"
   optFile.Text = D("&Video file:", -1)
  End If
  If Fase = F_RiconoscimentoGriglia AndAlso DR(0) > 0 Then BarraDiStato(D("Data entry and initialisations.", -1), False, False)
  picFrame.Image = picFrame.InitialImage
  SorgenteVideoDisattiva = False
 End Function

 Private Function SpaziResidui(Testo As String) As String
  ' Text ending in an underscore gets six more appended, so "Name_" becomes "Name_______"; null or
  ' empty text is returned unchanged.
  If Not String.IsNullOrEmpty(Testo) AndAlso Testo.EndsWith("_") Then Testo &= StrDup(6, "_")
  Return Testo
 End Function

 ''' <summary>
 ''' VerticePointDaInteger maps each of the four corners to grid indices. The result is the largest
 ''' Modulo distance among them, so shifts of 1, 3, 2 and 0 give 3. The ByRef arrays are only read.
 ''' </summary>
 Private Function SpostamentoMaxVertici(ByRef GobanNuovo(,) As Point, ByRef GobanVecchio(,) As Point) As Double
  'Funzione ausiliaria che ritorna lo spostamento massimo di uno qualsiasi dei vertici tra due Goban.
  Dim PV As Point
  SpostamentoMaxVertici = 0.0
  For i As Integer = 0 To 3                   'Ciclo per i quattro vertici del Goban.
   PV = VerticePointDaInteger(i)
   SpostamentoMaxVertici = Max(SpostamentoMaxVertici, Modulo(GobanNuovo(PV.X, PV.Y), GobanVecchio(PV.X, PV.Y)))
  Next i
 End Function

 Private Sub TempoParziale(Testo As String, Optional N As Integer = 1)
  ' Ticks are 100 ns, so dividing by 10000 gives milliseconds, and N averages over repetitions: 50
  ' ms elapsed with N=5 logs "10.0 ms.". The line is appended to TempoParziale.txt in the
  ' destination folder.
  Dim Tempo As String = Testo & Format((Now.Subtract(Cronometro).Ticks / (10000 * N)), "0.0") & " ms."
  SaveTesto(txtDestinazione.Text & "TempoParziale.txt", Tempo, "", True)
 End Sub

 Private Sub TerminaSalvataggioVideo(EliminaFile As Boolean)
  'Forziamo il termine del thread di salva frame.
  If bgwSalvaFrame.IsBusy Then
   ' CancelAsync only requests a stop. The loop pumps messages so the worker's completion, raised
   ' on the UI thread, can be processed while waiting.
   bgwSalvaFrame.CancelAsync()
   Do While bgwSalvaFrame.IsBusy
    Application.DoEvents()
    Thread.Sleep(Pausa)
   Loop
  End If
  'Eliminazione del file temporaneo con la video registrazione della partita, se richiesta.
  If Not String.IsNullOrEmpty(VKTV.GameID) Then
   If EliminaFile AndAlso File.Exists(NomeFileCompleto(".mp4", False)) Then
    Try
     FileIO.FileSystem.DeleteFile(NomeFileCompleto(".mp4", False), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
    Catch ex As Exception
    End Try
   End If
  End If
 End Sub

 Private Sub TerminaTutto()
  Application.UseWaitCursor = True
  'Disabilito tutti i timer rimasti attivi.
  tmrVideo.Enabled = False
  tmrOGSChat.Enabled = False
  'Forziamo il termine del thread di salva frame e della super funzione.
  TerminaSalvataggioVideo(lstMosse.Rows.Count < 2)
  If bgwSuperFunzione.IsBusy Then
   Cronometro = Now
   bgwSuperFunzione.CancelAsync()
   ' Each worker gets a bounded wait, so a worker that does not stop cannot block closing
   ' indefinitely.
   Do While bgwSuperFunzione.IsBusy And Now.Subtract(Cronometro).Seconds < 4
    Application.DoEvents()
    Thread.Sleep(Pausa)
   Loop
  End If
  If bgwGrigliaAsincrona.IsBusy Then
   Cronometro = Now
   bgwGrigliaAsincrona.CancelAsync()
   Do While bgwGrigliaAsincrona.IsBusy And Now.Subtract(Cronometro).Seconds < 4
    Application.DoEvents()
    Thread.Sleep(Pausa)
   Loop
  End If
  Status = S_End
  ' For an online game, a closing chat message is appended, or started afresh if the previous one
  ' was already sent, and marked unsent. OGSCloseGame is then awaited by polling while pumping
  ' messages.
  If VKTV.OGSGameID <> "" Then
   cmdScambiaPietre.Visible = False
   If VKTV.OGSChat.Sent Then VKTV.OGSChat.Message = "" Else VKTV.OGSChat.Message &= " - "
   VKTV.OGSChat.Message &= D("End of broadcast from VideoKifu.", -1)
   VKTV.OGSChat.Sent = False
   Text = D("Closing the game on OGS, please wait...", -1)
   Application.DoEvents()
   Dim T As Task = OGSCloseGame()
   Do Until T.IsCompleted
    Application.DoEvents()
    Thread.Sleep(Pausa)
   Loop
  End If
  ' Marks shutdown as done before Application.Exit closes the forms.
  ChiusuraEffettuata = True
  Application.Exit()
 End Sub

 ''' <summary>
 ''' P is in board coordinates. The text is not changed while the grid-confirmation button is
 ''' visible, but the display logic at the end still runs.
 ''' </summary>
 Private Sub ToolTipFrame(P As PointF)
  With Me.lblToolTip
   If Not cmdConfermaGriglia.Visible Then
    P = Point.Round(P)
    ' After rounding, the valid range is 0 to DG1 on both axes.
    If P.X < 0 Or P.X > DG1 Or P.Y < 0 Or P.Y > DG1 Then  'Controllo di validità.
     If .Text <> D("Outside", -1) Then .Text = D("Outside", -1)
    Else
     Dim ToolTipTesto As String = XY2Go(P.X, P.Y, -1)  'Goban normale.
     If ToolTipTesto <> D("Pass", -1) Then
      ' The text is rebuilt only when the label does not already start with this coordinate, so
      ' moving within one intersection does not repeat the scan.
      If Not String.IsNullOrEmpty(ToolTipTesto) And Strings.Left(.Text, Len(ToolTipTesto)) <> ToolTipTesto Then
       Dim TestoMossaComputer As String = ""
       ' Scans every row except the last. Rows whose move text ends with the coordinate are
       ' listed, using "handicap" when the move number is blank, and highlighted; other rows get
       ' their normal colours back.
       For i As Integer = 0 To lstMosse.Rows.Count - 2
        If Strings.Right(CStr(lstMosse.Item(1, i).Value), Len(ToolTipTesto)) = ToolTipTesto Then
         If String.IsNullOrEmpty(Trim(CStr(lstMosse.Item(0, i).Value))) Then TestoMossaComputer &= LCase(D("&Handicap", -1).Replace("&", "")) & vbNewLine Else TestoMossaComputer &= LCase(D("Move", -1)) & " " & Trim(CStr(lstMosse.Item(0, i).Value)) & vbNewLine
         If Partita.Avvisi(i) <= I_MascheraBitAvvisi Then lstMosse.Item(0, i).Style.BackColor = SystemColors.Highlight : lstMosse.Item(0, i).Style.ForeColor = SystemColors.HighlightText : lstMosse.Item(1, i).Style.BackColor = SystemColors.Highlight : lstMosse.Item(1, i).Style.ForeColor = SystemColors.HighlightText
        ElseIf Partita.Avvisi(i) <= I_MascheraBitAvvisi Then
         lstMosse.Item(0, i).Style.BackColor = lstMosse.DefaultCellStyle.BackColor : lstMosse.Item(0, i).Style.ForeColor = SystemColors.ControlText : lstMosse.Item(1, i).Style.BackColor = ColoriCella(i, False).Sfondo : lstMosse.Item(1, i).Style.ForeColor = ColoriCella(i, False).Testo
        End If
       Next i
       ' Drops the trailing newline from the list before appending it under the coordinate.
       If Not String.IsNullOrEmpty(TestoMossaComputer) Then ToolTipTesto &= vbNewLine & Strings.Left(TestoMossaComputer, Len(TestoMossaComputer) - Len(vbNewLine))
       If .Text <> ToolTipTesto Then .Text = ToolTipTesto
      End If
     Else
      ' A Pass result clears the label.
      If Not String.IsNullOrEmpty(.Text) Then .Text = ""
     End If
    End If
   End If
   ' Non-empty text shows the label in tooltip colours, while empty text hands over to
   ' EliminaToolTip.
   If Not String.IsNullOrEmpty(.Text) Then
    .BackColor = SystemColors.Info
    .ForeColor = SystemColors.InfoText
    If Not .Visible Then .Visible = True
   Else
    EliminaToolTip()
   End If
   Application.DoEvents()
  End With
 End Sub

End Class
