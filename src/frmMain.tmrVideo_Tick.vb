' Each tick of tmrVideo loads one frame, updates the frame-rate readout and then advances a phase
' machine held in Fase. The phases are grid detection until the grid is stable, initialisation,
' waiting for the first stones to settle the handicap, and stone search, where changes confirmed
' over several ticks become moves through MossaOK. Warning values, together with the
' I_PietraDaEliminare and I_MossaAffidabile flags on moves, decide when a doubtful last move is
' withdrawn or marked. After the two later phases, copies of the current state go into the *Super
' fields between SemaforoMain changes, and bgwSuperFunzione is started if idle. Semaforo then
' decides whether the timer runs again, the run pauses or processing ends.
Imports System.IO
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.CvInvoke
Imports Emgu.CV.Structure
Imports VideoKifu.modVideoKifu

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Some early returns before the timer is switched off set tmrVideo.Enabled to False and stop
    ''' ticking. The others return with the timer still running, so the same checks repeat on the
    ''' next tick.
    ''' </summary>
    Private Sub tmrVideo_Tick(sender As Object, e As EventArgs) Handles tmrVideo.Tick

        ' These locals change role between branches. Carattere is a colour intensity in the grid
        ' phase and a stone count in the first-stone phase. StringaStati and UltimoFile hold
        ' substrings of StatoProvv there.
        Dim Carattere As Integer, Dirittura As Integer, Novero As Integer, Riga As Integer, Colonna As Integer
        Dim Elemento As Integer, ColoreGrid As MCvScalar
        Dim Esistente As Boolean
        Dim StringaStati As String, UltimoFile As String
        ' Keeps the previous tick's intersections so CheckSpostamentoGriglia can compare them with
        ' the new grid; the fixed 0..18 bounds allow DG1 up to 18.
        Dim GobanOld(0 To 18, 0 To 18) As Point
        ' Flags for the MossaOK calls that place the first stones; bits are ORed in when a stone
        ' is forced and partly masked off after each call.
        Dim AvvisiMossa As Integer = 0

        ' For a loaded VK on webcam, the rectified image is reallocated every tick at (DG + 1) *
        ' DQ square. DG 19 gives 500 x 500.
        If CaricatoVK And optWebcam.Checked Then FileAttualeQ = New Image(Of Bgr, Byte)((DG + 1) * DQ, (DG + 1) * DQ)
        ' A loaded VK still at the start status turns the timer off, so no more ticks run until it
        ' is enabled elsewhere.
        If CaricatoVK AndAlso Status = S_Start Then
            tmrVideo.Enabled = False
            Exit Sub
        End If
        ' And binds tighter than Or here. Unless a VK is loaded on webcam, the tick returns when
        ' Status is past S_Run, when the selected source is not the screenshot entry and CaptureZ
        ' is Nothing, or when no source name is set. The timer stays on, so the test repeats.
        If Not (CaricatoVK And optWebcam.Checked) And (Status > S_Run Or SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1) And IsNothing(CaptureZ) Or String.IsNullOrEmpty(NomeSorgenteVideo)) Then
            Exit Sub
        End If

        If Status = S_Start Then
            If optFile.Checked Then
                ' A missing source file at start turns the timer off instead of retrying on every
                ' tick.
                If Not File.Exists(NomeSorgenteVideo) Then
                    tmrVideo.Enabled = False
                    Exit Sub
                End If
            End If
        End If

        ' The timer stays off for the rest of the tick because Application.DoEvents runs further
        ' down and could otherwise dispatch another Tick into this handler midway. Only the
        ' Semaforo = 1 branch at the end and the early return in the first-stone phase switch it
        ' back on.
        tmrVideo.Enabled = False

        If Analisi = A_File Then
            ' For file analysis the run ends when the frame index goes back below OldFrame or
            ' reaches the total. The total is read from FrameTotali after its first character,
            ' with every dot and comma removed, so a remainder of "1.234" gives a limit of 1234.
            If IndiceFotogramma() < OldFrame OrElse (Len(FrameTotali) > 1 AndAlso IndiceFotogramma() >= CInt(Val(Mid(FrameTotali, 2).Replace(".", "").Replace(",", "")))) Then
                FineElaborazione()
                Exit Sub
            Else
                OldFrame = IndiceFotogramma()
            End If
        End If

        ' Numero equal to 999 ends processing before any frame is loaded.
        If Numero = 999 Then
            FineElaborazione()
            Exit Sub
        End If

        ' When no frame loads, the frame rate, the overlays and all recognition are skipped, and
        ' only the Semaforo handling at the end runs.
        Dim CARICATO As Boolean = LoadFrame(-1)
        If CARICATO Then
            ' FEi cycles from 0 to 5, so the rate is measured once every six loaded frames. Six
            ' frames in 0.5 seconds since FE give FEv = 12.0, shown as "FPS: 12.0" while running.
            FEi = (FEi + 1) Mod 6
            If FEi = 0 Then ' do update fps
                FEv = 6 / Now.Subtract(FE).TotalSeconds
                FE = Now
                If Status = S_Run Then
                    If Not IsNothing(lblGrigliaFPS.Image) Then lblGrigliaFPS.Image = Nothing

                    lblGrigliaFPS.Text = D("FPS", -1) & ": " & Format(FEv, "0.0")

                End If
                ' The speedometer is drawn only when the icon is at least LatoTachimetroMinimo
                ' wide; a narrower icon gets its initial image back.
                If picIcona.Visible Then
                    If picIcona.Width >= LatoTachimetroMinimo Then
                        VisualizzaTachimetro(-1)
                    Else
                        picIcona.Image = picIcona.InitialImage
                    End If
                End If

            End If

            If chkMostraFotogramma.Checked And DG > 0 Then DisegnaDecorazioniGoban(False, False, FontStyle.Bold, -1, False)
        End If
        Cursor = Cursors.Default
        ' Recognition needs a freshly loaded frame and no pause, so a failed load or a pause
        ' leaves Fase, the position and the move list unchanged.
        If CARICATO And Status <> S_Pause Then

            Select Case Fase

                Case F_RiconoscimentoGriglia
                    ' With a loaded VK or a manual calibration the grid is kept as it is, and this
                    ' phase does nothing further.
                    If CaricatoVK Or EffettuataCalibrazioneManuale Then Exit Select

                    ' The copy has to be taken before H2CercaGoban rewrites Goban; otherwise the
                    ' movement check would compare the new grid with itself.
                    For Riga = 0 To DG1
                        For Colonna = 0 To DG1
                            GobanOld(Riga, Colonna) = Goban(Riga, Colonna)
                        Next
                    Next

                    Dim Esito As Integer = H2CercaGoban(Goban, GobanEsteso, GobanEstInd, FrameBN, Numero, True, True, False, True)
                    ' The grid counts as found only when H2CercaGoban returns H_OK.
                    SpaziaturaHT = Esito = H_OK

                    If SpaziaturaHT Then

                        ColoreMedioGoban()
                        DisegnaMiniGoban(0, -1, -1, True)

                        ' Griglia.OK counts consecutive ticks that find a grid of the same size
                        ' whose shift from the previous grid CheckSpostamentoGriglia accepts with
                        ' tolerance 0.24. A size change or a rejected shift restarts the count at
                        ' 1 and stores the four corners again.
                        If DG = Griglia.Dimensione AndAlso CheckSpostamentoGriglia(0.24, Goban, GobanOld, True) Then
                            Griglia.OK += 1
                        Else
                            Griglia.Dimensione = DG
                            Griglia.OK = 1
                            For Elemento = 0 To 3
                                Griglia.Vertice(Elemento) = VerticeGobanDaInteger(Elemento)
                            Next
                        End If

                        ' The count drives a red-to-green ramp in Bgr order. OK = 1 gives 0, pure
                        ' red. OK = 3 gives 127.5, stored in the Integer as 128. OK of 5 or more
                        ' caps at 255, pure green, the same count that enables processing below.
                        Carattere = Math.Max(0, 255 * Math.Min(Griglia.OK - 1, 4) / 4)
                        ColoreGrid = New Bgr(0, Carattere, 255 - Carattere).MCvScalar 'verde'

                        ' Lines are drawn on a copy, so FileAttuale stays unmarked for the
                        ' rectification and stone analysis.
                        Dim ImmaginePassaggio As Image(Of Bgr, Byte) = FileAttuale.Copy()

                        For Elemento = 0 To DG1
                            If Elemento = 0 Or Elemento = DG1 Then
                                Dirittura = 3
                            Else
                                Dirittura = 1
                            End If
                            Line(ImmaginePassaggio, Goban(Elemento, 0), Goban(Elemento, DG1), ColoreGrid, Dirittura, LineType.EightConnected, 0)
                            Line(ImmaginePassaggio, Goban(0, Elemento), Goban(DG1, Elemento), ColoreGrid, Dirittura, LineType.EightConnected, 0)
                        Next
                        ' The larger of the two ratios is used, so the scaled image fills the
                        ' picture box in both directions and may overflow one of them.
                        picFrame.Image = ImmaginePassaggio.
                        Resize(Math.Max(picFrame.Width / ImmaginePassaggio.Width, picFrame.Height / ImmaginePassaggio.Height), Inter.Area).ToBitmap()
                        ' The copy can be disposed because ToBitmap produced the separate Bitmap
                        ' that is now shown.
                        ImmaginePassaggio.Dispose()

                        If picEquazione.Visible Then picEquazione.Visible = False

                    Else
                        ' Without a grid, DG becomes -1, which also skips the rectification below,
                        ' and Griglia.OK becomes 0, which keeps both buttons disabled.
                        DG = -1
                        DG1 = -1
                        Griglia.Dimensione = -1
                        Griglia.OK = 0
                        Griglia.Vertice = New Point(3) {}
                    End If

                    ' The rectified image and CannyQ are refreshed on every tick with a valid grid
                    ' when rectification is checked, so later phases start with current values.
                    If DG > 0 And chkRettifica.Checked Then CannyQ = CalcolaCannyQ(Goban, SG, FileAttuale, FileAttualeQ, True, -1, Nothing, Nothing)
                    ' Processing can start only after five stable detections in a row and while
                    ' txtDestinazione has the default control background.
                    If Griglia.OK >= 5 And txtDestinazione.BackColor = SystemColors.Control Then
                        cmdElabora.Enabled = True
                        cmdArresta.Enabled = True
                        picStones.Tag = 0
                    Else
                        cmdElabora.Enabled = False
                        cmdArresta.Enabled = False
                    End If
                    ' Lets the form repaint during the grid search; this handler cannot be
                    ' re-entered meanwhile because the timer is already off.
                    Application.DoEvents()

                ' Prepares a new run. StatoMosse becomes the all-zero state, Conteggio restarts
                ' and the handicap controls are locked. The position layer at the current Numero
                ' is cleared before Numero is reset to 0 and Fase moves to waiting for the first
                ' white stone.
                Case F_Inizializzazioni
                    cmdElabora.ImageKey = "cmdPause.png"
                    StatoMosse = "0-0-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00"
                    Conteggio = 0
                    InizializzaMiniMediGoban()
                    DisegnaMiniGoban(Numero, -1, -1, True)
                    lblHandicap.Enabled = False
                    cboHandicap.Enabled = False
                    BarraDiStato(D("Waiting for White's first stone to evaluate handicap.", -1), False, False)

                    For Riga = 0 To DG1
                        For Colonna = 0 To DG1
                            Partita.Posizione(Riga, Colonna, Numero) = 0
                        Next
                    Next

                    Fase = F_AttesaPrimaBianca
                    Numero = 0

                Case F_AttesaPrimaBianca

                    ' The worker is started only when idle, so a tick never queues a second run on
                    ' top of a running one.
                    If Not bgwSuperFunzione.IsBusy Then bgwSuperFunzione.RunWorkerAsync()

                    ' Ci sono dubbi?

                    If lstMosse.Rows.Count > 1 AndAlso
                               (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_PietraDaEliminare) = I_PietraDaEliminare AndAlso
                               (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_MossaAffidabile) <> I_MossaAffidabile Then
                        ' Annulliamo l'ultima mossa controversa e ripensiamo
                        lstMosse.Rows.RemoveAt(lstMosse.Rows.Count - 2)
                        ' The row at Count - 2 has already been removed when it was flagged for
                        ' deletion and not flagged reliable. The position and list are then
                        ' rebuilt from the remaining rows, and losing every white move keeps the
                        ' phase at waiting.
                        BarraDiStato(D("Looking for player's moves.", -1), False, False)
                        RicostruzionePosizioneELista(False)
                        If IndicePrimaBianca() < 0 And Fase >= F_RicercaPietre Then
                            Fase = F_AttesaPrimaBianca
                        End If
                    End If
                    ' With Warning 9, the row at Count - 2 is removed when its point equals
                    ' IncrocioSup and it is not flagged reliable. If that move has the handicap
                    ' colour, its last four characters come off H.SGF, exactly one "[xy]" entry as
                    ' appended further down.
                    If lstMosse.Rows.Count > 1 AndAlso Warning = 9 Then
                        If Go2XY(lstMosse.Rows(lstMosse.RowCount - 2).Cells(1).Value) = IncrocioSup AndAlso
                                (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_MossaAffidabile) <> I_MossaAffidabile Then
                            ' Analizzatore ha sbagliato: annulliamo l'ultima mossa controversa e ripensiamo
                            If Mid(lstMosse.Rows(lstMosse.RowCount - 2).Cells(1).Value.ToString, 2, 1) = D("B", -1) Then
                                H.SGF = Strings.Left(H.SGF, Len(H.SGF) - 4)
                            End If
                            lstMosse.Rows.RemoveAt(lstMosse.RowCount - 2)
                            BarraDiStato(D("Looking for player's moves.", -1), False, False)
                            RicostruzionePosizioneELista(False)
                            If Numero < 2 Then
                                Fase = F_AttesaPrimaBianca
                            End If
                            Warning = 0
                            ' Returns with the timer on, skipping this tick's hand-off to the
                            ' worker and the Semaforo handling.
                            tmrVideo.Enabled = True
                            Exit Sub
                        Else
                            ' Analizzatore ha beccato un'altra mossa sbagliata
                            Novero = IndiceUltimaGiocata(IncrocioSup)
                            If Novero >= 0 Then
                                Partita.Avvisi(Novero) = Partita.Avvisi(Novero) Or I_PietraDaEliminare
                                RicoloraLista(False)
                            End If
                        End If
                    End If
                    ' Setting SemaforoWarning to 1 and Warning to 0 marks the current warning as
                    ' handled before the new search.
                    SemaforoWarning = 1
                    Warning = 0

                    ' StatoProvv restarts empty on every tick. Character 1 counts the entries in
                    ' the first block and character 3 those in the second; each block holds nine
                    ' six-character slots "-XX-YY", the first starting at character 4 and the
                    ' second at 58.
                    StatoProvv = "0-0-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00-00"
                    RicercaPietra()

                    ' Vediamo chi è al centro e chi gli orbita attorno
                    Dim CentraleMedioB As Double = 0
                    Dim CentraleMedioS As Double = 0
                    Dim CentraleMedioL As Double = 0
                    Dim CentraleMedio As Double = 0
                    Dim Dx As Double, Dy As Double, Dz As Double, Dw As Double
                    Dim CentraleDistanza As Double
                    Dim VariaMedio As Double

                    ' Averages feature rows 2 to 5 of Funzione over cells 1..DG*DG, giving a
                    ' centre point in a four-feature space; rows 0 and 1 hold each cell's board
                    ' coordinates.
                    For Elemento = 1 To DG * DG
                        CentraleMedioB += Funzione(2, Elemento)
                        CentraleMedioS += Funzione(3, Elemento)
                        CentraleMedioL += Funzione(4, Elemento)
                        CentraleMedio += Funzione(5, Elemento)
                    Next
                    CentraleMedioB /= (DG * DG)
                    CentraleMedioS /= (DG * DG)
                    CentraleMedioL /= (DG * DG)
                    CentraleMedio /= (DG * DG)
                    CentraleDistanza = 0
                    ' VariaMedio ends as the mean Euclidean distance of all cells from that
                    ' centre, the scale against which each cell's own distance is measured below.
                    For Elemento = 1 To DG * DG
                        Dx = Funzione(2, Elemento) - CentraleMedioB
                        Dy = Funzione(3, Elemento) - CentraleMedioS
                        Dz = Funzione(4, Elemento) - CentraleMedioL
                        Dw = Funzione(5, Elemento) - CentraleMedio
                        CentraleDistanza += Math.Sqrt(Dx * Dx + Dy * Dy + Dz * Dz + Dw * Dw)
                        VariaMedio = CentraleDistanza / (DG * DG)
                    Next

                    ' Eseguiamo il riconoscimento
                    Dim Casella As String
                    For Elemento = 1 To DG * DG

                        ' Only cells that were empty in the previous position are candidates; on
                        ' the first move every cell is.
                        If Numero = 0 Or Partita.Posizione(CInt(Funzione(0, Elemento)), CInt(Funzione(1, Elemento)), Math.Max(Numero - 1, 0)) = 0 Then
                            Dim ValoreS As Double = Funzione(3, Elemento)
                            Dx = Funzione(2, Elemento) - CentraleMedioB
                            Dy = Funzione(3, Elemento) - CentraleMedioS
                            Dz = Funzione(4, Elemento) - CentraleMedioL
                            Dw = Funzione(5, Elemento) - CentraleMedio
                            Dim Distanza As Double = Math.Sqrt(Dx * Dx + Dy * Dy + Dz * Dz + Dw * Dw)
                            ' Coef rises with the viewing angle. It is 4.5 up to 35 degrees, grows
                            ' by 0.1 per degree and stops at 5.5 from 45 on, so an angle of 40
                            ' gives 5.0.
                            Dim Coef As Double = Math.Min(5.5, 4.5 + Math.Max(0, Math.Min(10, AngoloDiVista(New Point(CInt(Funzione(0, Elemento)), CInt(Funzione(1, Elemento)))) - 35)) * 0.1)

                            Dim CoeffQ As Double = 0
                            ' A cell counts only if it is more than twice the mean distance from
                            ' the centre and its Hough value beats Coef. CoeffQ multiplies both
                            ' ratios: ratio 2.2 with Hough 6.0 and Coef 5.0 gives 2.64 and passes
                            ' 2.5, while ratio 2.1 with Hough 5.5 gives 2.31 and is dropped.
                            If Distanza / VariaMedio > 2 AndAlso ValoreHoughQ(CannyQ, CInt(Funzione(0, Elemento)), CInt(Funzione(1, Elemento)), 0).Item1 > Coef Then
                                CoeffQ = Distanza / VariaMedio * (ValoreHoughQ(CannyQ, CInt(Funzione(0, Elemento)), CInt(Funzione(1, Elemento)), 0).Item1 / Coef)
                            End If
                            If CoeffQ > 2.5 Then
                                ' Controllo di adeguatezza
                                Carattere = Mid(StatoProvv, 1, 1)
                                ' The single-digit counts come back as strings from Mid and are
                                ' converted to Integer on assignment.
                                Dirittura = Mid(StatoProvv, 3, 1)
                                StringaStati = Mid(StatoProvv, 4, 54)
                                UltimoFile = Mid(StatoProvv, 58, 54)
                                Casella = "-" & Format(Funzione(0, Elemento), "00") & "-" & Format(Funzione(1, Elemento), "00")

                                ' A feature value below 80% of its mean puts the cell in the
                                ' second block, counted by Dirittura. A value above the mean puts
                                ' it in the first block, counted by Carattere. Values in between
                                ' are ignored, and a tenth cell for a full block is dropped.
                                If ValoreS < 0.8 * CentraleMedioS Then
                                    If Dirittura < 9 Then
                                        Dirittura += 1
                                        ' Each rebuild keeps every block at 54 characters. When
                                        ' Dirittura goes from 0 to 1, no characters of the old
                                        ' block are kept before the insert, Casella becomes slot 1
                                        ' and the last 48 characters follow.
                                        StatoProvv = Format(Carattere, "0") & "-" & Format(Dirittura, "0") & StringaStati & Strings.Left(UltimoFile, (Dirittura - 1) * 6) & Casella & Strings.Right(UltimoFile, (9 - Dirittura) * 6)
                                    End If
                                ElseIf ValoreS > CentraleMedioS Then
                                    If Carattere < 9 Then
                                        Carattere += 1
                                        StatoProvv = Format(Carattere, "0") & "-" & Format(Dirittura, "0") & Strings.Left(StringaStati, (Carattere - 1) * 6) & Casella & Strings.Right(StringaStati, (9 - Carattere) * 6) & UltimoFile
                                    End If
                                End If
                            End If

                        End If

                    Next

                    ' Sorts the nine slots of each block in descending string order by pairwise
                    ' swaps, so empty "-00-00" slots fall to the end. The same set of cells then
                    ' yields the same string whatever the scan order, which the comparison with
                    ' StatoMosse depends on.
                    For Inizio As Integer = 4 To 58 Step 54
                        For Riga = 0 To 7
                            For Colonna = Riga + 1 To 8
                                StringaStati = Mid(StatoProvv, Inizio + Riga * 6, 6)
                                UltimoFile = Mid(StatoProvv, Inizio + Colonna * 6, 6)
                                If UltimoFile > StringaStati Then
                                    Casella = Mid(StatoProvv, Inizio + Riga * 6, 6)
                                    Mid(StatoProvv, Inizio + Riga * 6, 6) = UltimoFile
                                    Mid(StatoProvv, Inizio + Colonna * 6, 6) = StringaStati
                                End If
                            Next
                        Next
                    Next

                    ' Conteggio counts consecutive ticks with an identical state string.
                    ' Math.Max(2, Math.Min(3, 4)) is 3, so one result must repeat on three ticks
                    ' in a row.
                    If StatoProvv <> StatoMosse Then
                        Conteggio = 1
                    Else
                        Conteggio += 1
                    End If
                    StatoMosse = StatoProvv
                    ' At this point Carattere and Dirittura still hold the counts as of the last
                    ' cell accepted in this tick, and both are 0 if no cell passed.
                    If Conteggio >= Math.Max(2, Math.Min(3, 4)) And (Dirittura <> 0 Or Carattere <> 0) Then
                        SaveFunzione(Funzione)
                        ' The counts are read back from the string, since the sort moves slots but
                        ' leaves the counters unchanged.
                        Carattere = Mid(StatoProvv, 1, 1)
                        Dirittura = Mid(StatoProvv, 3, 1)
                        ' More than one first-block cell is cut to one, with at most one
                        ' second-block cell, and the move is flagged I_PietraInserita. Two
                        ' second-block cells remain only when the handicap box reads 2.
                        If Carattere > 1 Then ' forziamo una stone
                            Carattere = 1
                            Dirittura = Math.Min(1, Dirittura)
                            AvvisiMossa = AvvisiMossa Or I_PietraInserita
                        End If
                        If Dirittura = 2 And Not CInt(Val(cboHandicap.Text)) = 2 Then ' forziamo una stone
                            Dirittura = 1
                        End If

                        ' Second-block cells are recorded when there is no first-block cell, a
                        ' handicap is selected or the list has one row. Each coordinate becomes a
                        ' letter counted from "a", so column 3, row 15 appends "[dp]" to H.SGF.
                        ' H.InHoshi turns False once a point is missing from CoordinateHoshi, and
                        ' the last call finalises only when no first-block cell follows.
                        If Carattere < 1 Or cboHandicap.SelectedIndex > 0 Or lstMosse.Rows.Count = 1 Then
                            For Novero = 1 To Dirittura
                                Colonna = Mid(StatoProvv, 59 + (Novero - 1) * 6, 2)
                                Dim YY As Integer = Mid(StatoProvv, 62 + (Novero - 1) * 6, 2)
                                H.SGF &= "[" & ChrW(AscW("a") + Colonna) & ChrW(AscW("a") + YY) & "]"
                                H.Pietre += 1
                                If InStr(CoordinateHoshi(), ChrW(AscW("a") + Colonna) & ChrW(AscW("a") + YY)) <= 0 Then H.InHoshi = False
                                MossaOK(New Point(Colonna, YY), 1, Novero > 1, AvvisiMossa, True, Novero = Dirittura And Carattere = 0, Novero = Dirittura And Carattere = 0)
                                ' The mask clears the values 128, 256 and 512 and the sign bit.
                                ' Flags in those bits therefore reach only the first MossaOK of
                                ' this loop.
                                AvvisiMossa = AvvisiMossa And (I_MascheraTotale And Not I_MascheraSuperFunzione)
                            Next
                        End If
                        If Carattere >= 1 And H.SGF <> "" Then
                            ' The top first-block slot is played with value -1. With H.SGF not
                            ' empty this closes the handicap: H is rebuilt from the list and
                            ' applied, and Fase moves to stone search.
                            Riga = Mid(StatoProvv, 5, 2)
                            Colonna = Mid(StatoProvv, 8, 2)
                            If (Partita.Avvisi(0) And I_PietraInserita) = I_PietraInserita Then AvvisiMossa = AvvisiMossa Or I_PietraInserita
                            MossaOK(New Point(Riga, Colonna), -1, False, AvvisiMossa, True, True, True)

                            H = HandicapDaLista(True)
                            HandicapSet(H)
                            Fase = F_RicercaPietre
                        End If

                        DisegnaMiniGoban(Math.Max(Numero - 1, 0), -1, -1, True)
                        RicoloraLista(False)
                        Application.DoEvents()
                    End If


                    ' sincronizzazione 2
                    While SemaforoSuper = -1
                        Application.DoEvents()
                    End While
                    ' The wait loop above pumps messages until SemaforoSuper leaves -1.
                    ' SemaforoMain stays -1 while the Super copies below are written and returns
                    ' to 1 afterwards, so those copies change only inside that window.
                    SemaforoMain = -1
                    ' fine sincronizzazione

                    FunzioneSuper = Funzione.Clone()
                    GobanSuper = Goban.Clone
                    PartitaSuper.Posizione = Partita.Posizione.Clone
                    FileAttualeSuper = FileAttuale.Clone
                    FileHLSsuper = FileHLS.Clone
                    SGSuper = SG.Clone
                    IndiceSuper = IndiceFotogramma()
                    NumeroSuper = Numero
                    DubbiSuper = Dubbi
                    ValoriSuper = Valori.Clone

                    ' CannyQSuper is recomputed from the current grid and frame instead of being
                    ' copied from CannyQ.
                    CannyQSuper = CalcolaCannyQ(Goban, SG, FileAttuale, FileAttualeQ, True, -1, Nothing, Nothing)


                    ' sincronizzazione 3
                    SemaforoMain = 1
                    ' fine sincronizzazione

                Case F_RicercaPietre
                    ' Stone search starts the idle worker the same way as the waiting phase.
                    GobanGrigio = False

                    If Not bgwSuperFunzione.IsBusy Then bgwSuperFunzione.RunWorkerAsync()

                    ' Ci sono dubbi?
                    If (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_PietraDaEliminare) = I_PietraDaEliminare AndAlso
                          (Consecut < 3 Or NB < 3 Or NN < 3) AndAlso (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_MossaAffidabile) <> I_MossaAffidabile Then ' tolgo l'ultima mossa dubbia e  ripenso
                        ' Unlike the waiting phase, withdrawal here is bounded: it happens only
                        ' while Consecut, NB or NN is below 3, and each withdrawal raises
                        ' Consecut. Losing every white move rebuilds H from the list and returns
                        ' to waiting.
                        lstMosse.Rows.RemoveAt(lstMosse.Rows.Count - 2)
                        BarraDiStato(D("Looking for player's moves.", -1), False, False)
                        RicostruzionePosizioneELista(False)
                        Consecut += 1
                        If IndicePrimaBianca() < 0 And Fase >= F_RicercaPietre Then
                            H = HandicapDaLista(False) ' persa la bianca: sono al caso 0-0-00-00-00-00-00-00-00...
                            Fase = F_AttesaPrimaBianca
                        End If
                    End If

                    ' Warning 1 or -1 inserts a stone with that value at IncrocioSup when the
                    ' point is empty in the current position and the last listed move has colour B
                    ' or W respectively. Those branches set Incrocio(2).X or Incrocio(1).X to 99,
                    ' the value that cases 3 and 6 below test for.
                    If Warning <> 0 Then
                        lstMosse.Rows(lstMosse.RowCount - 2).Selected = True

                        Select Case Warning
                            Case 1
                                If Partita.Posizione(IncrocioSup.X, IncrocioSup.Y, Numero) = 0 AndAlso ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("B", -1) Then
                                    MossaOK(IncrocioSup, 1, False, I_PietraInserita, True, True, True)
                                    Incrocio(2).X = 99
                                    DisegnaMiniGoban(Math.Max(Numero - 1, 0), -1, -1, True)
                                    SaveFunzione(Funzione)
                                End If
                            Case -1
                                If Partita.Posizione(IncrocioSup.X, IncrocioSup.Y, Numero) = 0 AndAlso ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                    MossaOK(IncrocioSup, -1, False, I_PietraInserita, True, True, True)
                                    Incrocio(1).X = 99
                                    DisegnaMiniGoban(Math.Max(Numero - 1, 0), -1, -1, True)
                                    SaveFunzione(Funzione)
                                End If
                            Case 9
                                ' Withdrawal under Warning 9 follows the same bound as above.
                                ' Otherwise the move last played at IncrocioSup is marked for
                                ' deletion, or has its warning count and time refreshed if it is
                                ' already marked.
                                If Go2XY(lstMosse(1, lstMosse.Rows.Count - 2).Value) = IncrocioSup AndAlso (Consecut < 3 Or NB < 3 Or NN < 3) AndAlso (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_MossaAffidabile) <> I_MossaAffidabile Then
                                    'errore di analisi: cancelliamo l'ultima mossa
                                    lstMosse.Rows.RemoveAt(lstMosse.Rows.Count - 2)
                                    BarraDiStato(D("Looking for player's moves.", -1), False, False)
                                    RicostruzionePosizioneELista(False)
                                    Consecut += 1
                                    If IndicePrimaBianca() < 0 And Fase >= F_RicercaPietre Then
                                        H = HandicapDaLista(False) ' persa la bianca: sono al caso 0-0-00-00-00-00-00-00-00...
                                        Fase = F_AttesaPrimaBianca
                                    End If
                                Else
                                    Riga = IndiceUltimaGiocata(IncrocioSup)
                                    'analizzatore ha beccato un'altra sbagliata: aggiorniamo l'avviso
                                    If Riga >= 0 Then
                                        If (Partita.Avvisi(Riga) And I_PietraDaEliminare) = I_PietraDaEliminare Then
                                            ' NumeroAvvisi counts repeated warnings per move and
                                            ' stops at 30; a move marked for the first time is set
                                            ' to 1 only if its count is below 30.
                                            If NumeroAvvisi(Riga) < 30 Then NumeroAvvisi(Riga) += 1
                                            TimerAvvisi(Riga) = Now
                                        Else
                                            Partita.Avvisi(Riga) = Partita.Avvisi(Riga) Or I_PietraDaEliminare
                                            TimerAvvisi(Riga) = Now
                                            If NumeroAvvisi(Riga) < 30 Then NumeroAvvisi(Riga) = 1
                                            RicoloraLista(False)
                                        End If
                                    End If
                                End If
                                If VKTV.FTPEnabled Then  ' sincronizzazione video
                                    SaveVKTV(False, True)
                                End If

                            Case 99
                                ' Each distinct result of SaveVK is added to VKTerminali once,
                                ' unless it starts with a space.
                                Dim VKT As String = SaveVK(Esistente)
                                If Not VKT.StartsWith(" ") AndAlso Not VKTerminali.Contains(VKT) Then
                                    VKTerminali.Add(VKT)
                                End If

                        End Select
                        SemaforoWarning = 1
                        Warning = 0

                    End If


                    'Riconoscimento Pietra
                    StatoProvv = RicercaPietra()

                    ' The same three-tick confirmation rule as in the waiting phase applies to the
                    ' stone search result.
                    If StatoProvv <> StatoMosse Then
                        Conteggio = 1
                    Else
                        Conteggio += 1
                    End If
                    StatoMosse = StatoProvv
                    Dim Caso As Integer = Strings.Left(StatoMosse, 1)
                    ' StatoMosse holds a case digit and then four points, with X at characters 3,
                    ' 9, 15 and 21 and Y three characters after each. "2-03-15-16-03-..." gives
                    ' Caso 2, Incrocio(1) = (3,15) and Incrocio(2) = (16,3). The empty state and
                    ' case 0 record nothing.
                    If Conteggio >= Math.Max(2, Math.Min(3, 4)) And StatoMosse <> "0-00-00-00-00-00-00-00-00" And Caso <> 0 Then
                        SaveFunzione(Funzione)
                        Incrocio(1).X = Mid(StatoMosse, 3, 2)
                        Incrocio(1).Y = Mid(StatoMosse, 6, 2)
                        Incrocio(2).X = Mid(StatoMosse, 9, 2)
                        Incrocio(2).Y = Mid(StatoMosse, 12, 2)
                        Incrocio(3).X = Mid(StatoMosse, 15, 2)
                        Incrocio(3).Y = Mid(StatoMosse, 18, 2)
                        Incrocio(4).X = Mid(StatoMosse, 21, 2)
                        Incrocio(4).Y = Mid(StatoMosse, 24, 2)

                        ' Within each case the first MossaOK passes False as its third argument
                        ' and the following calls pass True, and only the final call passes True
                        ' in its last two. The colour of the last listed move decides which
                        ' intersection is recorded first.
                        Select Case Caso
                            Case 1
                                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                    MossaOK(Incrocio(1), 0, False, 0, True, True, True)
                                Else
                                    MossaOK(Incrocio(2), 0, False, 0, True, True, True)
                                End If
                            Case 2
                                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                    MossaOK(Incrocio(1), 0, False, 0, True, False, False)
                                    MossaOK(Incrocio(2), 0, True, 0, True, True, True)
                                Else
                                    MossaOK(Incrocio(2), 0, False, 0, True, False, False)
                                    MossaOK(Incrocio(1), 0, True, 0, True, True, True)
                                End If
                            Case 3
                                If Incrocio(3).X = 99 Then ' il traslocator ha beccato un doppione, costato uno scambio

                                    If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then ' al prossimo giro la nera lo sposterà: non lo annota però il traslocatore perchè ha catturato, ma lo lasciamo proseguire
                                        MossaOK(Incrocio(1), 0, False, 0, True, False, False)
                                        MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, False, False)
                                    Else
                                        ' Where PrimoTime is compared, the point with the earlier
                                        ' value is recorded before the other, so the order of
                                        ' moves follows when each point was first seen.
                                        If PrimoTime(Incrocio(2).X, Incrocio(2).Y) < PrimoTime(Incrocio(4).X, Incrocio(4).Y) Then
                                            MossaOK(Incrocio(2), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, 0, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            MossaOK(Incrocio(4), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, 0, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    End If
                                Else
                                    'Trovati: P,Nero da una: stabiliamo chi è il traslocato
                                    If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                        If PrimoTime(Incrocio(1).X, Incrocio(1).Y) < PrimoTime(Incrocio(3).X, Incrocio(3).Y) Then
                                            MossaOK(Incrocio(1), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, 0, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            ' far finta, sia la pietra 3 bianca, sia la nera si è spostata di 1, quando ha beccato una pietra due
                                            MossaOK(Incrocio(3), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, 0, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    Else
                                        MossaOK(Incrocio(2), 0, False, 0, True, False, False)
                                        MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, False, False)
                                    End If
                                End If
                            Case 4
                                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                    If PrimoTime(Incrocio(1).X, Incrocio(1).Y) < PrimoTime(Incrocio(3).X, Incrocio(3).Y) Then
                                        'ph1 o ph3 bianche traslocate
                                        If PrimoTime(Incrocio(2).X, Incrocio(2).Y) < PrimoTime(Incrocio(4).X, Incrocio(4).Y) Then
                                            'ph2 o ph4 nere traslocate
                                            MossaOK(Incrocio(1), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            'ph4 nera traslocata
                                            MossaOK(Incrocio(1), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    Else
                                        'ph3 bianca traslocata
                                        If PrimoTime(Incrocio(2).X, Incrocio(2).Y) < PrimoTime(Incrocio(4).X, Incrocio(4).Y) Then
                                            'ph2 o ph4 nere traslocate
                                            MossaOK(Incrocio(3), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            'ph4 nera traslocata
                                            MossaOK(Incrocio(3), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    End If
                                Else
                                    If PrimoTime(Incrocio(2).X, Incrocio(2).Y) < PrimoTime(Incrocio(4).X, Incrocio(4).Y) Then
                                        'ph2 o ph4 nere traslocate
                                        If PrimoTime(Incrocio(1).X, Incrocio(1).Y) < PrimoTime(Incrocio(3).X, Incrocio(3).Y) Then
                                            'ph1 o ph3 bianche traslocate
                                            MossaOK(Incrocio(2), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            'ph3 bianca traslocata
                                            MossaOK(Incrocio(2), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(4), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    Else
                                        'ph4 nera traslocata
                                        If PrimoTime(Incrocio(1).X, Incrocio(1).Y) < PrimoTime(Incrocio(3).X, Incrocio(3).Y) Then
                                            'ph1 o ph3 bianche traslocate
                                            MossaOK(Incrocio(4), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            'ph3 bianca traslocata
                                            MossaOK(Incrocio(4), 0, False, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(3), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, False, False)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If
                                    End If
                                End If
                            Case 5
                                Dim PuntoMossa As Point = Go2XY(Strings.Right(lstMosse(1, lstMosse.Rows.Count - 2).Value.ToString, 3))
                                ' If the last listed move's point is empty now and the move is not
                                ' reliable, it is undone: Numero steps back, that point is cleared
                                ' in the position, the last row is dropped and the current point
                                ' is then recorded.
                                If CheckVuoto(PuntoMossa) And (Partita.Avvisi(lstMosse.Rows.Count - 2) And I_MossaAffidabile) <> I_MossaAffidabile Then
                                    'errore di analisi: cancelliamo l'ultima mossa
                                    Numero = Math.Max(Numero - 1, 0)
                                    Partita.Posizione(PuntoMossa.X, PuntoMossa.Y, Numero) = 0
                                    lstMosse.RowCount -= 1
                                    If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                        MossaOK(Incrocio(1), 0, False, 0, True, True, True)
                                    Else
                                        MossaOK(Incrocio(2), 0, False, 0, True, True, True)
                                    End If
                                Else
                                    'errore di analizzatore

                                    If RaiseFlag Then
                                        If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                            MossaOK(Incrocio(2), -1, False, 0, True, True, True)
                                        Else
                                            MossaOK(Incrocio(1), 1, False, 0, True, True, True)
                                        End If
                                    ElseIf (Numero > (DG * DG) * 0.5) Then
                                        If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
                                            MossaOK(Passo, 0, False, I_PassoDaVerificare, True, True, True)
                                            MossaOK(Incrocio(2), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        Else
                                            MossaOK(Passo, 0, False, I_PassoDaVerificare, True, True, True)
                                            MossaOK(Incrocio(1), 0, True, I_SequenzaDaVerificare, True, True, True)
                                        End If

                                    End If
                                End If
                            Case 6
                                ' For each colour the choice depends on Catturate. Of Incrocio(1)
                                ' and (3), or (2) and (4), the point not in Catturate is played,
                                ' with the first flagged for checking when neither is. Nothing is
                                ' played when both are in Catturate or the first point's X is 99.
                                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) And Incrocio(1).X <> 99 Then
                                    If Catturate.Contains(Incrocio(1)) And Not Catturate.Contains(Incrocio(3)) Then
                                        MossaOK(Incrocio(3), 0, False, 0, True, True, True)
                                    ElseIf Catturate.Contains(Incrocio(3)) And Not Catturate.Contains(Incrocio(1)) Then
                                        MossaOK(Incrocio(1), 0, False, 0, True, True, True)
                                    ElseIf Not Catturate.Contains(Incrocio(1)) And Not Catturate.Contains(Incrocio(3)) Then
                                        MossaOK(Incrocio(1), 0, False, I_SequenzaDaVerificare, True, True, True)
                                    End If
                                End If
                                If ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("B", -1) And Incrocio(2).X <> 99 Then
                                    If Catturate.Contains(Incrocio(2)) And Not Catturate.Contains(Incrocio(4)) Then
                                        MossaOK(Incrocio(4), 0, False, 0, True, True, True)
                                    ElseIf Catturate.Contains(Incrocio(4)) And Not Catturate.Contains(Incrocio(2)) Then
                                        MossaOK(Incrocio(2), 0, False, 0, True, True, True)
                                    ElseIf Not Catturate.Contains(Incrocio(2)) And Not Catturate.Contains(Incrocio(4)) Then
                                        MossaOK(Incrocio(2), 0, False, I_SequenzaDaVerificare, True, True, True)
                                    End If
                                End If

                        End Select
                        ' The small board is redrawn only when a change was confirmed in this
                        ' tick.
                        DisegnaMiniGoban(Math.Max(Numero - 1, 0), -1, -1, True)
                    End If

                    ' sincronizzazione 2
                    While SemaforoSuper = -1
                        Application.DoEvents()
                    End While
                    SemaforoMain = -1
                    ' fine sincronizzazione

                    FunzioneSuper = Funzione.Clone()
                    GobanSuper = Goban.Clone
                    PartitaSuper.Posizione = Partita.Posizione.Clone
                    FileAttualeSuper = FileAttuale.Clone
                    FileHLSsuper = FileHLS.Clone
                    SGSuper = SG.Clone
                    IndiceSuper = IndiceFotogramma()
                    NumeroSuper = Numero
                    DubbiSuper = Dubbi
                    ValoriSuper = Valori.Clone

                    CannyQSuper = CalcolaCannyQ(Goban, SG, FileAttuale, FileAttualeQ, True, -1, Nothing, Nothing)

                    ' sincronizzazione 3
                    SemaforoMain = 1
                    ' fine sincronizzazione

            End Select

        End If

        ' The limit applies only when UserName or UserAddress is empty, DG is above 9 and Fase is
        ' at least 3. It triggers after more than DG*DG \ 4 rows (90 for DG 19) or more than 50 *
        ' (DG1 - 6) seconds since InizioAnalisi (600 with DG1 18). Semaforo -1 then ends
        ' processing in the switch below, on this same tick.
        If String.IsNullOrEmpty("") AndAlso (String.IsNullOrEmpty(UserName) Or String.IsNullOrEmpty(UserAddress)) AndAlso DG > 9 AndAlso Fase >= 3 Then
            If lstMosse.Rows.Count > (DG * DG) \ 4 Or Now.Subtract(InizioAnalisi).TotalSeconds > 50 * (DG1 - 6) Then
                MsgBox(D("Sorry, this is a demo version of VideoKifu: the analysis ends now. Please, consider making a donation if you are interested in the complete version. More details in the ""About VideoKifu"" window.", -1), MsgBoxStyle.Exclamation, "VideoKifu by Alex Sample & Chris Example - " & D("Warning!", -1))
                Semaforo = -1
            End If
        End If

        Select Case Semaforo
            Case 1 'prosegui
                ' It stays off too while the grid is set by hand (cmdGriglia may come within this tick).
                If CaricatoVK And Not optWebcam.Checked Or cmdConfermaGriglia.Visible Then Exit Sub
                ' Only this branch and the early return in the waiting phase turn the timer back
                ' on; every other outcome leaves it off.
                tmrVideo.Enabled = True
            Case 0 'cmd0
                ' The tooltip shows the previous OldFrame before it is moved to the current frame
                ' index.
                tipInfo.SetToolTip(cmd0, D("Latest analysed frame (###)", -1).Replace("###", Format(OldFrame, "")))
                OldFrame = IndiceFotogramma()
                If lstMosse.Rows.Count > 1 Then lstMosse.CurrentCell = lstMosse.Item(1, lstMosse.Rows.Count - 2)

                ' With Analisi negative, Semaforo is set to 1 for later ticks, but the timer is
                ' not re-enabled on this tick.
                If Analisi >= 0 Then
                    cmdElabora.Enabled = True
                    cmdElabora.ImageKey = "cmdPlay.png"
                    cmdCreate.Enabled = (Fase > F_AttesaPrimaBianca)
                    If Not chkMostraFotogramma.Checked Then
                        picFrame.Image = FileAttuale.ToBitmap()
                        picEquazione.Visible = False
                    End If
                    DisegnaDecorazioniGoban(True, True, FontStyle.Bold, -1, False)
                    Status = S_Pause
                    lstMosse.Select()
                Else
                    Semaforo = 1
                End If
                ' Enabler gets different arguments for file analysis than for the other sources.
                If Analisi = A_File Then
                    Enabler(True, False, False)
                Else
                    Enabler(False, False, True)
                End If

            Case -1 'fine esecuzione
                ' Ends processing on this tick, leaving the timer off.
                FineElaborazione()

        End Select

    End Sub

End Class
