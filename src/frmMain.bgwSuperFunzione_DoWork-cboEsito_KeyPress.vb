' Runs a background loop that waits for the main side to set SemaforoMain to 1, then clones the
' shared score table, grid points, position, images and reference values, and checks intersections
' against the recorded position. Over consecutive passes it keeps three per-cell counts. AreaA
' counts recorded stones that keep failing the ValoreHoughQ test. AreaH and AreaS count white and
' black finds among the non-candidate columns, each confirmed by re-sampling near the detected
' point with AnalizzaIncrocio. When a count reaches its limit, a warning is handed over through
' IncrocioSup, Warning and the SemaforoWarning handshake. The loop also counts down NumeroAvvisi,
' and two small handlers filter what is typed into cboEsito.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Numerics
Imports System.Text.Json
Imports System.Threading
Imports DirectShowLib
Imports Emgu
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.UI
Imports Emgu.CV.Util
Imports VideoKifu.frmConfig
Imports Microsoft.VisualBasic.ControlChars
Imports System.Drawing.Drawing2D
Imports System.IO.Ports
Imports System.ServiceProcess
Imports System.Web.HttpUtility
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variabili"

#End Region

#Region "Super Function"
    ''' <summary>
    ''' Loops until cancellation is requested or CannyQSuper is Nothing, so it returns at once if
    ''' CannyQSuper is Nothing when it starts. Each pass either analyses a fresh snapshot, when
    ''' SemaforoMain is 1, or yields. The counters and the timer declared below live for the whole
    ''' call, so evidence builds up across passes.
    ''' </summary>
    Private Sub bgwSuperFunzione_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwSuperFunzione.DoWork
        'dichiarazioni funzioni  

        Dim Funzione(12, 364) As Double
        ' Private copy of the grid points. One cell at a time is shifted toward a detected point
        ' for re-sampling, then set back.
        Dim GobanLocale(18, 18) As Point
        Dim SGo(18, 18) As Size
        Dim NumeroDubbi As Integer
        Dim FileAttuale As Image(Of Bgr, Byte) = New Image(Of Bgr, Byte)((DG + 1) * DQ, (DG + 1) * DQ)
        Dim PartitaLocale As Struttura
        Dim Posizione As Image(Of Bgr, Byte)
        Dim HLS As Image(Of Hls, Byte)
        Dim CannyQ As Image(Of Gray, Byte)
        Dim NumeroFunzione As Integer
        Dim IndiceLocale, IndiceLocaleOld As Integer
        ' Filled from ValoriSuper; only entries 2 to 17 are read, each into one of the named
        ' reference variables below.
        Dim ValoriLocali() As Double = New Double(18) {}
        Dim NL, VT, LM, func, Avanzamento, BiancoSopra, BiancoSotto, NeroSopra, NeroSotto, MercatoSopra As Double
        Dim Larghezza As Double, LarghezzaMercato As Double, LarghezzaI As Double, LarghezzaI1 As Double, LarghezzaI2 As Double
        Dim DeltaVT, DeltaNL, DeltaLM, DeltaBiancoSopra, DeltaBiancoSotto, DeltaNeroSotto, DeltaNeroSopra, DeltaMercatoSopra, DeltaLarghezzaMercato, DeltaLarghezzaI1, DeltaLarghezzaI, DeltaLarghezzaI2 As Double
        Dim NumeroCandidati As Integer, Cambio As Integer, NRelativo As Integer, Ho As Double
        Dim Between As Double
        Dim Verifica As Double, MediaCandidati As Double
        Dim I, J, NI, NJ As Integer, QuantoManca As Integer, XCerchio As Integer, YCerchio As Integer, SogliaAvviso As Integer
        Dim RisultatoIncrocio(5) As Double
        Dim ValoriIncrocio(10) As Double
        ' Per-cell counters kept across passes. AreaA goes down by one per failed check of a
        ' recorded stone. AreaH (white) and AreaS (black) gain 1 per detection and 1000 per
        ' confirmation. A cell not found in the current pass is reset to 0, so only consecutive
        ' passes add up.
        Dim AreaH(18, 18) As Double, AreaS(18, 18) As Double, AreaA(18, 18) As Integer
        Dim PietraNera As Double, PietraConferma As Double
        Dim CoordCentro As Point
        ' Start of the 30-second window behind Warning 99; it is reset each time a new index
        ' passes the test below.
        Dim TimerSuper As Date = Now

        While Not Me.bgwSuperFunzione.CancellationPending And CannyQSuper IsNot Nothing
            If SemaforoMain = 1 Then
                ' SemaforoSuper reads -1 only while the shared inputs are being cloned, and reads
                ' 1 once the private copies are taken.
                SemaforoSuper = -1
                Funzione = CType(FunzioneSuper.Clone, Double(,))
                GobanLocale = CType(GobanSuper.Clone, Point(,))
                PartitaLocale.Posizione = CType(PartitaSuper.Posizione.Clone, Integer(,,))
                SGo = CType(SGSuper.Clone, Size(,))
                Posizione = FileAttualeSuper.Clone
                HLS = FileHLSsuper.Clone
                CannyQ = CannyQSuper.Clone
                IndiceLocale = IndiceSuper
                NumeroFunzione = NumeroSuper
                NumeroDubbi = DubbiSuper
                ValoriLocali = CType(ValoriSuper.Clone, Double())
                SemaforoSuper = 1

                ' Checked on every snapshot but reset only when a new index is analysed, so
                ' Warning 99 is raised every 30 seconds for as long as no new index gets through.
                If DateDiff("s", TimerSuper, Now) > 30 Then
                    Warning = 99
                    TimerSuper = Now
                End If

                ' And binds tighter than Or here. The test reads: new index, and either
                ' NumeroDubbi < DG/2, or NumeroDubbi < DG together with Numero < 10, or NB < 3, or
                ' NN < 3. With DG = 19, up to 9 doubts always pass; 15 pass only through one of
                ' the other terms.
                If IndiceLocale <> IndiceLocaleOld And (NumeroDubbi < DG / 2 Or (NumeroDubbi < DG And Numero < 10 Or NB < 3 Or NN < 3)) Then
                    'timer segnalazione pietre mangiate
                    TimerSuper = Now
                    IndiceLocaleOld = IndiceLocale

                    ' The white branch scores against Avanzamento and Larghezza and the black
                    ' branch against func and Ho. All the other references feed the three
                    ' distances computed per intersection.
                    VT = ValoriLocali(2)
                    LM = ValoriLocali(3)

                    NL = ValoriLocali(4)
                    BiancoSopra = ValoriLocali(5)
                    BiancoSotto = ValoriLocali(6)
                    NeroSopra = ValoriLocali(7)
                    NeroSotto = ValoriLocali(8)
                    MercatoSopra = ValoriLocali(9)
                    LarghezzaMercato = ValoriLocali(10)
                    LarghezzaI = ValoriLocali(11)
                    LarghezzaI1 = ValoriLocali(12)
                    LarghezzaI2 = ValoriLocali(13)
                    Larghezza = ValoriLocali(14)
                    Avanzamento = ValoriLocali(15)
                    Ho = ValoriLocali(16)
                    func = ValoriLocali(17)

                    ' Splits the columns by row 7. Candidates add their row 10 to MediaCandidati
                    ' and the rest add theirs to Verifica, and both sums then become means.
                    NumeroCandidati = 0
                    NRelativo = 0
                    MediaCandidati = 0
                    Verifica = 0
                    For NI = 1 To DG * DG
                        If Funzione(7, NI) <> 0 Then
                            NumeroCandidati += 1
                            MediaCandidati = MediaCandidati + Funzione(10, NI)
                        Else
                            NRelativo += 1
                            Verifica = Verifica + Funzione(10, NI)
                        End If
                    Next
                    ' These are Double divisions, so with no candidates (or no other columns) 0/0
                    ' gives NaN instead of an error. Every comparison against NaN below is then
                    ' False.
                    MediaCandidati = MediaCandidati / NumeroCandidati
                    Verifica = Verifica / NRelativo


                    ' The three collections are keyed by an IIJJ string, e.g. I = 3 and J = 12
                    ' give "0312". Clearing them starts the set of cells found in this pass.
                    TrovateB.Clear()
                    TrovateN.Clear()
                    TrovateV.Clear()
                    ' Columns 1 to NumeroCandidati are taken as the candidate block, so candidates
                    ' must be stored first in Funzione.
                    For NI = 1 To NumeroCandidati
                        I = CInt(Funzione(0, NI))
                        J = CInt(Funzione(1, NI))
                        Dim Cerchio As Double = ValoreHoughQ(CannyQ, I, J, 0).Item1
                        ' Between depends on AngoloDiVista: it is 4 up to 35, rises by 0.1 per
                        ' unit, and is capped at 5 from 45. For example, 40 gives 4 + 5 * 0.1 =
                        ' 4.5.
                        Between = Math.Min(5, 4 + Math.Max(0, Math.Min(10, AngoloDiVista(New Point(I, J)) - 35)) * 0.1)
                        ' A recorded stone (nonzero Posizione) fails when its ValoreHoughQ score
                        ' is below 0.75 * Between (3.375 for 4.5) and its row 10 is low against
                        ' either mean. A failure takes one from AreaA and any other result resets
                        ' it, so AreaA counts consecutive failures.
                        If Cerchio < 0.75 * Between AndAlso PartitaLocale.Posizione(I, J, NumeroFunzione) <> 0 AndAlso (Funzione(10, NI) < MediaCandidati / 1.5 Or Funzione(10, NI) < 1.5 * Verifica) Then
                            AreaA(I, J) -= 1
                            If Not TrovateV.Contains(Format(I, "00") & Format(J, "00")) Then TrovateV.Add(PietraNera, Format(I, "00") & Format(J, "00"))
                        Else
                            AreaA(I, J) = 0
                        End If
                        ' Ten consecutive failures reach -10 and raise Warning 9 for the cell. The
                        ' count restarts, so a further ten are needed for the next warning.
                        If AreaA(I, J) = -10 And PartitaLocale.Posizione(I, J, NumeroFunzione) <> 0 Then
                            ' The wait ends only when SemaforoWarning reads 1. IncrocioSup and
                            ' Warning are then written before SemaforoWarning is set to -1, so one
                            ' warning is handed over at a time.
                            While SemaforoWarning <> 1
                                Application.DoEvents() : Thread.Sleep(Pausa)
                            End While
                            IncrocioSup = New Point(I, J) : Warning = 9 : AreaA(I, J) = 0 : SemaforoWarning = -1
                        End If
                    Next
                    ' Any cell without a failure in this pass loses its AreaA count, including
                    ' cells that are no longer candidates.
                    For I = 0 To DG1
                        For J = 0 To DG1
                            If Not TrovateV.Contains(Format(I, "00") & Format(J, "00")) Then AreaA(I, J) = 0
                        Next
                    Next

                    ' Orders the columns after the candidate block by row 8 with QuickSortF. The
                    ' loop then examines the first ten of them and also reads the eleventh for the
                    ' gap term.
                    QuickSortF(Funzione, 8, NumeroCandidati + 1)
                    For NI = 1 To 10

                        ' White branch: row 11 below 2, and row 3 nearer NL than NeroSotto. A
                        ' column whose row 3 is exactly as far from both fails this test and the
                        ' black one.
                        If Funzione(11, NumeroCandidati + NI) < 2 AndAlso Math.Abs(Funzione(3, NumeroCandidati + NI) - NL) < Math.Abs(Funzione(3, NumeroCandidati + NI) - NeroSotto) Then


                            'bianco

                            Cambio = 0

                            I = CInt(Funzione(0, NumeroCandidati + NI))
                            J = CInt(Funzione(1, NumeroCandidati + NI))

                            ' PietraNera adds three terms. The first and third are 10 when their
                            ' ratio is 1/3 and lose 12 per unit above it: row 8 over Avanzamento,
                            ' and row 8 over row 10. The middle term is 10/3 plus 4/9 of the gap
                            ' to the next sorted column over Larghezza. Row 8 = 2, Avanzamento =
                            ' 6, row 10 = 6 and no gap give 10 + 3.33 + 10 = 23.33, just over the
                            ' threshold of 23.
                            PietraNera = 10 - ((Funzione(8, NumeroCandidati + NI) / Avanzamento) - (1 / 3)) * 12
                            PietraNera += 10 / 3 + (Funzione(8, NumeroCandidati + NI + 1) - Funzione(8, NumeroCandidati + NI)) / Larghezza * 4 / 9
                            PietraNera += 10 - ((Funzione(8, NumeroCandidati + NI) / Funzione(10, NumeroCandidati + NI)) - (1 / 3)) * 12
                            Between = Math.Min(5, 4 + Math.Max(0, Math.Min(10, AngoloDiVista(New Point(I, J)) - 35)) * 0.1)
                            Dim Cerchio1 As Tuple(Of Double, Point) = ValoreHoughQ(CannyQ, I, J, 0)
                            ' Passes with a ValoreHoughQ score above 4/3 of Between (6 for 4.5),
                            ' or above Between alone when PietraNera exceeds 23.
                            If Cerchio1.Item1 > 4 * Between / 3 OrElse (Cerchio1.Item1 > Between AndAlso PietraNera > 23) Then

                                XCerchio = Cerchio1.Item2.X
                                YCerchio = Cerchio1.Item2.Y
                                ' Direzione codes run clockwise from 1 = up, with image Y growing
                                ' downward. Odd codes are straight and even codes diagonal. The
                                ' sample point moves by QuantoManca in that direction, by none where
                                ' no rule below applies.
                                Cambio = Direzione(YCerchio, XCerchio)
                                QuantoManca = 0

                                If Cambio = 1 And J = 0 Then
                                    QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 3)
                                End If
                                If Cambio = 1 And J <> 0 Then
                                    If PartitaLocale.Posizione(I, J - 1, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 3 And I <> DG1 Then
                                    If PartitaLocale.Posizione(I + 1, J, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 5 And J <> DG1 Then
                                    If PartitaLocale.Posizione(I, J + 1, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 7 And I <> 0 Then
                                    If PartitaLocale.Posizione(I - 1, J, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If

                                ' CoordCentro takes the cell's point from Goban, and GobanLocale
                                ' is set to it once the checks are done. The shifted point is
                                ' therefore used only by this AnalizzaIncrocio call.
                                CoordCentro = Goban(I, J)
                                Select Case Cambio
                                    Case 1
                                        GobanLocale(I, J).Y -= QuantoManca
                                    Case 2
                                        GobanLocale(I, J).Y -= QuantoManca
                                        GobanLocale(I, J).X += QuantoManca
                                    Case 3
                                        GobanLocale(I, J).X += QuantoManca
                                    Case 4
                                        GobanLocale(I, J).X += QuantoManca
                                        GobanLocale(I, J).Y += QuantoManca
                                    Case 5
                                        GobanLocale(I, J).Y += QuantoManca
                                    Case 6
                                        GobanLocale(I, J).Y += QuantoManca
                                        GobanLocale(I, J).X -= QuantoManca
                                    Case 7
                                        GobanLocale(I, J).X -= QuantoManca
                                    Case 8
                                        GobanLocale(I, J).X -= QuantoManca
                                        GobanLocale(I, J).Y -= QuantoManca
                                End Select

                                AreaH(I, J) += 1
                                If Not TrovateB.Contains(Format(I, "00") & Format(J, "00")) Then TrovateB.Add(PietraNera, Format(I, "00") & Format(J, "00"))

                                ' Re-samples at the shifted point. Items 1, 2, 3 and 4 of the
                                ' result become features 3, 4 (tripled), 2 and 5 of
                                ' ValoriIncrocio.
                                RisultatoIncrocio = AnalizzaIncrocio(GobanLocale(I, J), Posizione, HLS, PartitaLocale.Posizione(I, J, NumeroFunzione), I, J)

                                ' Item 3 is raised by 4/3 on the board edge and by a further 3/2
                                ' in a corner, which doubles it there: 6 becomes 8 on an edge and
                                ' 12 in a corner.
                                If I = 0 Or I = DG1 Or J = 0 Or J = DG1 Then
                                    RisultatoIncrocio(3) = RisultatoIncrocio(3) * 4 / 3
                                End If
                                If (I = 0 And J = 0) Or (I = 0 And J = DG1) Or (I = DG1 And J = 0) Or (I = DG1 And J = DG1) Then
                                    RisultatoIncrocio(3) = RisultatoIncrocio(3) * 3 / 2
                                End If
                                ValoriIncrocio(2) = RisultatoIncrocio(3)
                                ValoriIncrocio(3) = RisultatoIncrocio(1)
                                ValoriIncrocio(4) = RisultatoIncrocio(2) * 3
                                ValoriIncrocio(5) = RisultatoIncrocio(4)

                                ' Each feature is compared with one reference from each of three
                                ' groups, giving three Euclidean distances. Distance 8 uses VT,
                                ' NL, LM and BiancoSopra, distance 9 uses the Sotto and Sopra
                                ' references, and distance 10 uses the width references.
                                DeltaVT = ValoriIncrocio(2) - VT
                                DeltaBiancoSotto = ValoriIncrocio(2) - BiancoSotto
                                DeltaLarghezzaMercato = ValoriIncrocio(2) - LarghezzaMercato
                                DeltaNL = ValoriIncrocio(3) - NL
                                DeltaNeroSotto = ValoriIncrocio(3) - NeroSotto
                                DeltaLarghezzaI1 = ValoriIncrocio(3) - LarghezzaI1
                                DeltaLM = ValoriIncrocio(4) - LM
                                DeltaNeroSopra = ValoriIncrocio(4) - NeroSopra
                                DeltaLarghezzaI = ValoriIncrocio(4) - LarghezzaI
                                DeltaBiancoSopra = ValoriIncrocio(5) - BiancoSopra
                                DeltaMercatoSopra = ValoriIncrocio(5) - MercatoSopra
                                DeltaLarghezzaI2 = ValoriIncrocio(5) - LarghezzaI2

                                ValoriIncrocio(8) = Math.Sqrt(DeltaVT * DeltaVT + DeltaNL * DeltaNL + DeltaLM * DeltaLM + DeltaBiancoSopra * DeltaBiancoSopra)
                                ValoriIncrocio(9) = Math.Sqrt(DeltaBiancoSotto * DeltaBiancoSotto + DeltaNeroSotto * DeltaNeroSotto + DeltaNeroSopra * DeltaNeroSopra + DeltaMercatoSopra * DeltaMercatoSopra)
                                ValoriIncrocio(10) = Math.Sqrt(DeltaLarghezzaMercato * DeltaLarghezzaMercato + DeltaLarghezzaI1 * DeltaLarghezzaI1 + DeltaLarghezzaI * DeltaLarghezzaI + DeltaLarghezzaI2 * DeltaLarghezzaI2)

                                ' Uses the PietraNera formula with distance 8 in place of row 8
                                ' and distance 10 in place of row 10. The middle term measures
                                ' from distance 8 to the next sorted column's row 8.
                                PietraConferma = 10 - ((ValoriIncrocio(8) / Avanzamento) - (1 / 3)) * 12
                                PietraConferma += 10 / 3 + (Funzione(8, NumeroCandidati + NI + 1) - ValoriIncrocio(8)) / Larghezza * 4 / 9
                                PietraConferma += 10 - ((ValoriIncrocio(8) / ValoriIncrocio(10)) - (1 / 3)) * 12

                                ' Confirms when either score exceeds 23, PietraConferma is
                                ' positive and feature 3 is above MediaL. The black branch needs
                                ' feature 3 below MediaL instead.
                                If Math.Max(PietraConferma, PietraNera) > 23 And PietraConferma > 0 And ValoriIncrocio(3) > MediaL Then
                                    AreaH(I, J) += 1000
                                    If Not TrovateB.Contains(Format(I, "00") & Format(J, "00")) Then TrovateB.Add(PietraNera, Format(I, "00") & Format(J, "00"))
                                End If

                                GobanLocale(I, J) = CoordCentro
                            End If
                        End If
                    Next

                    ' Black branch: columns are reordered by row 9, need row 12 below 2 and row 3
                    ' nearer NeroSotto than NL. Scores use row 9, func and Ho where white uses row
                    ' 8, Avanzamento and Larghezza.
                    QuickSortF(Funzione, 9, NumeroCandidati + 1)
                    For NI = 1 To 10

                        If Funzione(12, NumeroCandidati + NI) < 2 AndAlso Math.Abs(Funzione(3, NumeroCandidati + NI) - NeroSotto) < Math.Abs(Funzione(3, NumeroCandidati + NI) - NL) Then


                            Cambio = 0

                            I = CInt(Funzione(0, NumeroCandidati + NI))
                            J = CInt(Funzione(1, NumeroCandidati + NI))

                            PietraNera = 10 - ((Funzione(9, NumeroCandidati + NI) / func) - (1 / 3)) * 12
                            PietraNera += 10 / 3 + (Funzione(9, NumeroCandidati + NI + 1) - Funzione(9, NumeroCandidati + NI)) / Ho * 4 / 9
                            PietraNera += 10 - ((Funzione(9, NumeroCandidati + NI) / Funzione(10, NumeroCandidati + NI)) - (1 / 3)) * 12
                            Between = Math.Min(5, 4 + Math.Max(0, Math.Min(10, AngoloDiVista(New Point(I, J)) - 35)) * 0.1)
                            Dim Cerchio1 As Tuple(Of Double, Point) = ValoreHoughQ(CannyQ, I, J, 0)
                            If Cerchio1.Item1 > 4 * Between / 3 OrElse (Cerchio1.Item1 > Between AndAlso PietraNera > 23) Then
                                ' Unlike the white branch, the shift starts at a quarter of the
                                ' stone width, so diagonal codes and straight codes whose rule
                                ' fails still move the point. With a width of 30, CInt(7.5) rounds
                                ' to 8.
                                QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 4)
                                XCerchio = Cerchio1.Item2.X
                                YCerchio = Cerchio1.Item2.Y
                                Cambio = Direzione(YCerchio, XCerchio)

                                If Cambio = 1 And J = 0 Then
                                    QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 3)
                                End If
                                If Cambio = 1 And J <> 0 Then
                                    If PartitaLocale.Posizione(I, J - 1, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 3 And I <> DG1 Then
                                    If PartitaLocale.Posizione(I + 1, J, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 5 And J <> DG1 Then
                                    If PartitaLocale.Posizione(I, J + 1, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If
                                If Cambio = 7 And I <> 0 Then
                                    If PartitaLocale.Posizione(I - 1, J, NumeroFunzione) <> 0 Then QuantoManca = CInt(DimensionePietra(I, J, D_LarghezzaEllittica) / 6)
                                End If

                                CoordCentro = Goban(I, J)
                                Select Case Cambio
                                    Case 1
                                        GobanLocale(I, J).Y -= QuantoManca
                                    Case 2
                                        GobanLocale(I, J).Y -= QuantoManca
                                        GobanLocale(I, J).X += QuantoManca
                                    Case 3
                                        GobanLocale(I, J).X += QuantoManca
                                    Case 4
                                        GobanLocale(I, J).X += QuantoManca
                                        GobanLocale(I, J).Y += QuantoManca
                                    Case 5
                                        GobanLocale(I, J).Y += QuantoManca
                                    Case 6
                                        GobanLocale(I, J).Y += QuantoManca
                                        GobanLocale(I, J).X -= QuantoManca
                                    Case 7
                                        GobanLocale(I, J).X -= QuantoManca
                                    Case 8
                                        GobanLocale(I, J).X -= QuantoManca
                                        GobanLocale(I, J).Y -= QuantoManca
                                End Select

                                AreaS(I, J) += 1
                                If Not TrovateN.Contains(Format(I, "00") & Format(J, "00")) Then TrovateN.Add(PietraNera, Format(I, "00") & Format(J, "00"))

                                RisultatoIncrocio = AnalizzaIncrocio(GobanLocale(I, J), Posizione, HLS, PartitaLocale.Posizione(I, J, NumeroFunzione), I, J)

                                If I = 0 Or I = DG1 Or J = 0 Or J = DG1 Then
                                    RisultatoIncrocio(3) = RisultatoIncrocio(3) * 4 / 3
                                End If
                                If (I = 0 And J = 0) Or (I = 0 And J = DG1) Or (I = DG1 And J = 0) Or (I = DG1 And J = DG1) Then
                                    RisultatoIncrocio(3) = RisultatoIncrocio(3) * 3 / 2
                                End If
                                ValoriIncrocio(2) = RisultatoIncrocio(3)
                                ValoriIncrocio(3) = RisultatoIncrocio(1)
                                ValoriIncrocio(4) = RisultatoIncrocio(2) * 3
                                ValoriIncrocio(5) = RisultatoIncrocio(4)

                                DeltaVT = ValoriIncrocio(2) - VT
                                DeltaBiancoSotto = ValoriIncrocio(2) - BiancoSotto
                                DeltaLarghezzaMercato = ValoriIncrocio(2) - LarghezzaMercato
                                DeltaNL = ValoriIncrocio(3) - NL
                                DeltaNeroSotto = ValoriIncrocio(3) - NeroSotto
                                DeltaLarghezzaI1 = ValoriIncrocio(3) - LarghezzaI1
                                DeltaLM = ValoriIncrocio(4) - LM
                                DeltaNeroSopra = ValoriIncrocio(4) - NeroSopra
                                DeltaLarghezzaI = ValoriIncrocio(4) - LarghezzaI
                                DeltaBiancoSopra = ValoriIncrocio(5) - BiancoSopra
                                DeltaMercatoSopra = ValoriIncrocio(5) - MercatoSopra
                                DeltaLarghezzaI2 = ValoriIncrocio(5) - LarghezzaI2

                                ValoriIncrocio(8) = Math.Sqrt(DeltaVT * DeltaVT + DeltaNL * DeltaNL + DeltaLM * DeltaLM + DeltaBiancoSopra * DeltaBiancoSopra)
                                ValoriIncrocio(9) = Math.Sqrt(DeltaBiancoSotto * DeltaBiancoSotto + DeltaNeroSotto * DeltaNeroSotto + DeltaNeroSopra * DeltaNeroSopra + DeltaMercatoSopra * DeltaMercatoSopra)
                                ValoriIncrocio(10) = Math.Sqrt(DeltaLarghezzaMercato * DeltaLarghezzaMercato + DeltaLarghezzaI1 * DeltaLarghezzaI1 + DeltaLarghezzaI * DeltaLarghezzaI + DeltaLarghezzaI2 * DeltaLarghezzaI2)

                                ' Confirms with distance 9 where the white branch uses distance 8.
                                PietraConferma = 10 - ((ValoriIncrocio(9) / func) - (1 / 3)) * 12
                                PietraConferma += 10 / 3 + (Funzione(9, NumeroCandidati + NI + 1) - ValoriIncrocio(9)) / Ho * 4 / 9
                                PietraConferma += 10 - ((ValoriIncrocio(9) / ValoriIncrocio(10)) - (1 / 3)) * 12

                                If Math.Max(PietraConferma, PietraNera) > 23 And PietraConferma > 0 And ValoriIncrocio(3) < MediaL Then
                                    AreaS(I, J) += 1000
                                    If Not TrovateN.Contains(Format(I, "00") & Format(J, "00")) Then TrovateN.Add(PietraNera, Format(I, "00") & Format(J, "00"))
                                End If

                                GobanLocale(I, J) = CoordCentro
                            End If
                        End If
                    Next

                    ' Cells not found in this pass lose their count, which also lifts a -Infinity
                    ' block left by a warning of the other colour.
                    For I = 0 To DG1
                        For J = 0 To DG1
                            If Not TrovateB.Contains(Format(I, "00") & Format(J, "00")) Then AreaH(I, J) = 0
                            If Not TrovateN.Contains(Format(I, "00") & Format(J, "00")) Then AreaS(I, J) = 0
                        Next
                    Next
                    For I = 0 To DG1
                        For J = 0 To DG1
                            ' Only cells with at least one confirmation count, read as thousands
                            ' plus units. Five passes each detected and confirmed give 5005, read
                            ' as 5 + 5 = 10. Nine detections with one confirmation give 1009, read
                            ' as 1 + 9 = 10. Values below 1000, exact multiples of 1000 and
                            ' -Infinity all give 0.
                            If AreaH(I, J) < 1000 Or AreaH(I, J) Mod 1000 = 0 Then NI = 0 Else NI = CInt(CInt(AreaH(I, J)) \ 1000 + AreaH(I, J) Mod 1000)
                            If AreaS(I, J) < 1000 Or AreaS(I, J) Mod 1000 = 0 Then NJ = 0 Else NJ = CInt(CInt(AreaS(I, J)) \ 1000 + AreaS(I, J) Mod 1000)
                            If NI >= 10 And NJ >= 10 Then
                                ' Both keys exist here, because any cell missing from TrovateB or
                                ' TrovateN this frame was zeroed above and cannot reach 10. The
                                ' colour with the larger stored PietraNera score keeps its count.
                                ' On a tie the black count (AreaS) survives. The other colour warns no
                                ' more in this frame.
                                If Val(TrovateB(Format(I, "00") & Format(J, "00"))) > Val(TrovateN(Format(I, "00") & Format(J, "00"))) Then AreaS(I, J) = 0 : NJ = 0 Else AreaH(I, J) = 0 : NI = 0
                            End If

                            ' A white warning sends Warning -1, restarts AreaH and sets AreaS to
                            ' -Infinity. Adding to -Infinity keeps it there, so black cannot warn
                            ' at this cell while it is found there in consecutive passes.
                            If NI >= 10 Then
                                While SemaforoWarning <> 1
                                    Application.DoEvents() : Thread.Sleep(Pausa)
                                End While
                                IncrocioSup = New Point(I, J) : Warning = -1 : AreaH(I, J) = 0 : AreaS(I, J) = Double.NegativeInfinity : SemaforoWarning = -1
                            End If
                            ' A black warning sends Warning 1 and blocks white at the cell in the
                            ' same way.
                            If NJ >= 10 Then
                                While SemaforoWarning <> 1
                                    Application.DoEvents() : Thread.Sleep(Pausa)
                                End While
                                IncrocioSup = New Point(I, J) : Warning = 1 : AreaH(I, J) = Double.NegativeInfinity : AreaS(I, J) = 0 : SemaforoWarning = -1
                            End If
                        Next
                    Next
                    ' Steps get shorter the higher the count: 1 waits 60 s, 2 to 10 wait 20 s, 11
                    ' to 20 wait 12 s, and more wait 6 s. A count of 3 thus needs just over 20 +
                    ' 20 + 60 = 100 s to reach 0. At 0 or below no test matches and SogliaAvviso
                    ' keeps the value from the previous index. The arrays need at least 1001
                    ' entries.
                    For I = 0 To 1000
                        If NumeroAvvisi(I) = 1 Then SogliaAvviso = 60
                        If NumeroAvvisi(I) > 1 Then SogliaAvviso = 20
                        If NumeroAvvisi(I) > 10 Then SogliaAvviso = 12
                        If NumeroAvvisi(I) > 20 Then SogliaAvviso = 6

                        If (Partita.Avvisi(I) And I_PietraDaEliminare) = I_PietraDaEliminare Then
                            If DateDiff("s", TimerAvvisi(I), Now) > SogliaAvviso Then
                                NumeroAvvisi(I) -= 1
                                TimerAvvisi(I) = Now
                                ' Only the step that brings the count to 0 clears the flag and
                                ' calls RicoloraLista(False).
                                If NumeroAvvisi(I) = 0 Then
                                    ' The mask clears I_PietraDaEliminare and the sign bit and keeps
                                    ' all other bits.
                                    Partita.Avvisi(I) = Partita.Avvisi(I) And (I_MascheraTotale And Not I_PietraDaEliminare)
                                    RicoloraLista(False)
                                End If
                            End If
                        End If
                    Next
                End If

            Else
                ' No snapshot is ready, so the loop yields and checks again after Pausa.
                Application.DoEvents() : Thread.Sleep(Pausa)
            End If
        End While
    End Sub

    Private Sub cboEsito_Enter(sender As Object, e As EventArgs) Handles cboEsito.Enter
        ' Selects the whole text on entry, so typing replaces the current value.
        cboEsito.SelectAll()
    End Sub

    Private Sub cboEsito_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboEsito.KeyPress
        ' Brackets become Chr(0) instead of being typed, and a comma becomes a dot, so "3,5" is
        ' entered as "3.5" whatever the keyboard layout.
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = Chr(0)
        If e.KeyChar = "," Then e.KeyChar = "."
    End Sub

#End Region

End Class
