' Part of frmMain that turns board coordinates into move labels and runs two background workers.
' The grid worker first saves the current grid into GobanAsyncVecchio. It then picks a search
' method by how much of the board is covered and checks the result three ways: against a confirmed
' cross-ratio, with a 3x3 offset search, and with a whole-cell shift test. Throughout, it keeps
' GrigliaAsyncStabile as a 0–3 confidence count. The save worker polls the Salva flag, opens one
' MP4 writer on the first request, empties the TimeMachine ring into it, and then appends
' FileOriginale once per request until it is cancelled.
Option Explicit On
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports System.Numerics

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Off-board coordinates other than the (-1,-1) pass pair give "?", so X=-1 with Y=3 is not a
    ''' pass. For an on-board point the column letter is character X+1 of Coordinate and the row
    ''' number counts down from DG, so Y=0 yields DG. When m is 0 or more, ColoreMossa(m) and a
    ''' colon are put in front.
    ''' </summary>
    Private Function XY2Go(X As Integer, Y As Integer, Optional m As Integer = -1) As String ' calcola la denominazione di un punto del goban nella notazione algebrica classica
        Dim Temp As String

        If X = -1 And Y = -1 Then
            Temp = D("Pass", -1)
        ElseIf (X < 0) Or (X > DG1) Or (Y < 0) Or (Y > DG1) Then
            Temp = "?"
        Else
            Temp = Mid(Coordinate, X + 1, 1) & Format(DG - Y, "")
        End If
        If m >= 0 Then Temp = ColoreMossa(m) & ": " & Temp
        Return Temp

    End Function

    ''' <summary>
    ''' Runs off the UI thread; e.Argument sets reduced-frame-rate mode, which turns on the costlier
    ''' offset search further down.
    ''' </summary>
    Private Sub bgwGrigliaAsincrona_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwGrigliaAsincrona.DoWork
        Dim ValoriMassimi(5) As Double
        Dim CarattMassimi(5, DG1 + 2, DG1 + 2) As Double

        Dim CambioOK As Boolean = True
        ' True when the argument is at least 4 and greater than H.Pietre; with H.Pietre=5 it needs
        ' 6 or more.
        Dim FPSRidotto = CInt(e.Argument) >= Math.Max(4, H.Pietre + 1)

        Dim DistAA As Double = Double.PositiveInfinity
        Dim P(2, 2) As Double
        Dim MaxVal As PuntoValore
        Dim Ris As Integer = -1
        Dim S As String = Format(IndiceFotogramma(), "000,000")
        Dim I As Integer, J As Integer, Q As Integer
        Dim TestoDiagnostica As String
        Dim FrazGoban As Double = FrazioneGobanCoperto(Numero)
        Dim NuovoFA As Image(Of Bgr, Byte) = FileAttualeAsync.Clone()
        Dim GEI1(DG1 + 2, DG1 + 2) As Point
        Dim TempMat As Mat = New Mat()
        Dim NumLoc As Integer = Numero
        Dim Errore As String = ""
        Dim frpt(3), pts(3) As PointF

        FileHLSAsync = FileAttualeAsync.Convert(Of Hls, Byte) ' serve qui e/o nella visualizzazione dei vertici
        ' The snapshot is taken before any search so CheckSpostamentoGriglia can compare the new
        ' grid with the previous one.
        For I = 0 To DG1
            For J = 0 To DG1
                GobanAsyncVecchio(I, J) = GobanAsync(I, J)
                SGAsync(I, J) = SG(I, J)
            Next J
        Next I
        ' ricalcola Canny
        CalcolaCannyQ(GobanAsync, SGAsync, FileAttualeAsync, NuovoFA, False, I, TempMat, Nothing)

        If FrazGoban >= SogliaHC.X Then
            ' Between SogliaHC.X and SogliaHC.Y the HC path is used only if HCPietreNegliAngoli
            ' accepts the frame; at SogliaHC.Y and above it is used without that check.
            If FrazGoban < SogliaHC.Y AndAlso Not HCPietreNegliAngoli(NumLoc) Then FrazGoban = 0 ' simulo highcard fallito perché troppe pietre negli angoli
        End If
        If FrazGoban < SogliaHC.X Then
            Ris = H2CercaGoban(GobanAsync, GobanEstesoAsync, GobanEstIndAsync, FrameBNAsync, NumLoc, False, False, False, Not FPSRidotto)
        Else
            ' lavora con HC
            Ris = HCCercaPietre(GobanAsync, SGAsync, Goban, SG, FrameBNAsync, NumLoc, CInt(FrazGoban * DG * DG))
            ' Stability rises by one per steady frame, capped at 3, and restarts at 1 after
            ' movement or failure.
            If Ris = H_OK And CheckSpostamentoGriglia(0.15, GobanAsync, GobanAsyncVecchio, False) Then ' nessuno spostamento rilevante medio
                GrigliaAsyncStabile = Math.Min(GrigliaAsyncStabile + 1, 3)
            Else
                GrigliaAsyncStabile = 1
            End If
        End If

        ' DistAA stays infinite when there is no confirmed cross-ratio or the search failed, which
        ' makes the H2 branch below reject the frame; otherwise it is the cross-ratio drift
        ' measured in units of BVToll.
        If (BirapportoVerticiConfermato.Magnitude > 0) And (Ris = H_OK) Then
            DistAA = (BirapportoVerticiConfermato - AMRBirapporto(GobanAsync(0, 0), GobanAsync(DG1, 0), GobanAsync(DG1, DG1), GobanAsync(0, DG1))).Magnitude / BVToll
        End If

        If FrazGoban < SogliaHC.X Then
            If DistAA < 48 Then ' griglia sembra buona, se si è  spostata lo spostamento è "limitato"
                CalcolaGrigliaDaVertici(GobanAsync, True, False)
                If FPSRidotto Then
                    ' GEI1 is built from the extended grid starting one point up and left, so it
                    ' has a one-point margin on every side, with indices 0..DG1+2.
                    CalcolaGobanDaEsteso(GEI1, GobanEstesoAsync, New Point(GobanEstIndAsync.X - 1, GobanEstIndAsync.Y - 1), False, False, True)
                    For j = 0 To UBound(GEI1, 2)
                        For i = 0 To UBound(GEI1, 1)
                            If PuntoInterno(GEI1(i, j)) Then
                                ' Only indices 1 to 5 of the feature vector are copied; points
                                ' outside the image get all-zero features.
                                ValoriMassimi = AnalizzaIncrocio(GEI1(i, j), FileAttualeAsync, FileHLSAsync, 0, Math.Max(0, Math.Min(i - 1, DG1)), Math.Max(0, Math.Min(j - 1, DG1)))
                            Else
                                ValoriMassimi = New Double(5) {}
                            End If
                            For q = 1 To 5
                                CarattMassimi(q, i, j) = ValoriMassimi(q)
                            Next
                        Next
                    Next
                    MaxVal.Punto = New Size(0, 0)
                    MaxVal.Valore = 0.0
                    ' Each (i,j) in 0..2 is a candidate shift of -1, 0 or +1 cells, scored only
                    ' when all four of its shifted corners lie inside the image.
                    For j = 0 To 2
                        For i = 0 To 2
                            If PuntoInterno(GEI1(i, j)) AndAlso
                               PuntoInterno(GEI1(i + DG1, j)) AndAlso
                               PuntoInterno(GEI1(i + DG1, j + DG1)) AndAlso
                               PuntoInterno(GEI1(i, j + DG1)) Then
                                P(i, j) = CheckPresenzaPietre(CarattMassimi, New Point(i, j), Math.Max(NumLoc - 1, 0))
                            Else
                                P(i, j) = 0
                            End If
                            ' The strict comparison keeps the first of equal scores, scanning j in
                            ' the outer loop and i in the inner one.
                            If P(i, j) > MaxVal.Valore Then
                                MaxVal.Valore = P(i, j)
                                MaxVal.Punto = New Size(i - 1, j - 1)
                            End If
                        Next
                    Next
                    ' The winner must beat each orthogonal neighbour that exists by 25%. With best
                    ' P(1,1)=10 and left neighbour P(0,1)=9, the test fails because 10 < 11.25 and
                    ' Ris becomes -1, yet the grid is still recomputed at the chosen shift.
                    If MaxVal.Valore > 0.0 Then
                        If MaxVal.Punto.Width > -1 Then
                            If MaxVal.Valore < 1.25 * P(MaxVal.Punto.Width - 1 + 1, MaxVal.Punto.Height + 1) Then Ris = -1
                        End If
                        If MaxVal.Punto.Height > -1 Then
                            If MaxVal.Valore < 1.25 * P(MaxVal.Punto.Width + 1, MaxVal.Punto.Height - 1 + 1) Then Ris = -1
                        End If
                        If MaxVal.Punto.Width < 1 Then
                            If MaxVal.Valore < 1.25 * P(MaxVal.Punto.Width + 1 + 1, MaxVal.Punto.Height + 1) Then Ris = -1
                        End If
                        If MaxVal.Punto.Height < 1 Then
                            If MaxVal.Valore < 1.25 * P(MaxVal.Punto.Width + 1, MaxVal.Punto.Height + 1 + 1) Then Ris = -1
                        End If
                        CalcolaGobanDaEsteso(GobanAsync, GobanEstesoAsync, GobanEstIndAsync + MaxVal.Punto, False, True, False)
                        CalcolaGrigliaDaVertici(GobanAsync, True, False)
                    Else
                        ' No candidate scored above zero, so no shift can be chosen.
                        Ris = -1
                    End If
                End If
                If CheckSpostamentoGriglia(0.2, GobanAsync, GobanAsyncVecchio, False) Then
                    GrigliaAsyncStabile = Math.Min(GrigliaAsyncStabile + 1, 3)
                Else
                    GrigliaAsyncStabile = 1
                End If
            Else
                ' A cross-ratio drift of 48 tolerances or more, or no drift available, rejects the
                ' frame.
                Ris = -1
            End If
        ElseIf Ris = H_OK Then
            CalcolaGrigliaDaVertici(GobanAsync, True, False)
        End If

        If Ris = H_OK Then
            ' Corners plus their SGAsync offsets are mapped through TempMat, which was passed to
            ' CalcolaCannyQ at the start, then divided by DQ and rounded to cell units.
            frpt(0) = CType(GobanAsync(0, 0) + SGAsync(0, 0), PointF)
            frpt(1) = CType(GobanAsync(DG1, 0) + SGAsync(DG1, 0), PointF)
            frpt(2) = CType(GobanAsync(DG1, DG1) + SGAsync(DG1, DG1), PointF)
            frpt(3) = CType(GobanAsync(0, DG1) + SGAsync(0, DG1), PointF)
            frpt = CvInvoke.PerspectiveTransform(frpt, TempMat)
            For J = 0 To 3
                pts(J).X = CInt(frpt(J).X / DQ)
                pts(J).Y = CInt(frpt(J).Y / DQ)
            Next
            ' quadrato = 25x25, altrimenti tutte le proiezioni nel piano della rototraslazione non mantengono l'angolo retto
            If (pts(0) - New Size(1, 1) = pts(1) - New Size(DG, 1)) And
                    (pts(1) - New Size(DG, 1) = pts(2) - New Size(DG, DG)) And
                    (pts(2) - New Size(DG, DG) = pts(3) - New Size(1, DG)) And
                    (pts(3) - New Size(1, DG) = pts(0) - New Size(1, 1)) And
                    (pts(0) <> New Point(1, 1)) Then
                ' Reached only when all four corners share the same nonzero whole-cell
                ' displacement, for example every corner one cell to the right of its expected
                ' (1,1), (DG,1), (DG,DG), (1,DG) position.
                TestoDiagnostica = Format(IndiceFotogramma(), "000,000") & ": " & (pts(0) - New Size(1, 1)).ToString()
                For J = 0 To 3
                    pts(J).X *= DQ
                    pts(J).Y *= DQ
                    ' A corner 6 or more pixels from its rounded position means the displacement
                    ' is not a clean shift, so the grid is kept.
                    If Modulo(frpt(J), pts(J)) >= 6 Then CambioOK = False
                    TestoDiagnostica = TestoDiagnostica & " " & Format(Modulo(frpt(J), pts(J)), "0.0")
                Next
                If CambioOK Then
                    ' A clean shift lowers stability by one, but not below 1, and does not make
                    ' Ris fail.
                    GrigliaAsyncStabile = Math.Max(GrigliaAsyncStabile - 1, 1)
                    TestoDiagnostica = TestoDiagnostica & "  griglia SCARTATA per probabile shift!"
                End If
            End If
        End If

        ' Any failure, including the rejections above, sets stability to 0 and calls CopiaGoban
        ' with Goban and GobanAsync.
        If Ris <> H_OK Then
            GrigliaAsyncStabile = 0
            CopiaGoban(Goban, GobanAsync)
        End If
        ' Both objects are created on each run and release their native Emgu memory here.
        NuovoFA.Dispose()
        TempMat.Dispose()

    End Sub

    ''' <summary>
    ''' Runs until cancellation and writes frames only on the iterations where Salva is set.
    ''' </summary>
    Private Sub bgwSalvaFrame_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwSalvaFrame.DoWork
        Dim VW As VideoWriter = Nothing

        Try
            Do While Not bgwSalvaFrame.CancellationPending
                ' FEv is 0 until tmrVideo_Tick has timed six frames; the writer waits for a rate.
                If Salva AndAlso CInt(FEv * 20) > 0 Then
                    If IsNothing(VW) Then
                        ' The writer opens once per worker run. Its frame rate is CInt(FEv*20)/10
                        ' with floating-point division, so FEv=12.34 gives 247/10 = 24.7.
                        VW = New VideoWriter(NomeFileCompleto(".mp4", True), VideoWriter.Fourcc("m"c, "p"c, "4"c, "v"c), CInt(FEv * 20) / 10, DimensioneFrameElaborato, True)
                        ' Walks the whole ring once, starting at TMindex and wrapping with Mod:
                        ' with 10 slots and TMindex=7 the order is 7, 8, 9, 0, …, 6. Empty slots
                        ' are skipped.
                        For j As Integer = TMindex To TMindex + UBound(TimeMachine)
                            Dim t As Integer = j Mod (UBound(TimeMachine) + 1)
                            If Not IsNothing(TimeMachine(t)) Then
                                VW.Write(TimeMachine(t))
                                TimeMachine(t) = Nothing ' forza il deallocamento
                                FrameEsaminati += 1
                            End If
                        Next
                    End If
                    If Not IsNothing(FileOriginale) Then
                        VW.Write(FileOriginale)
                    End If
                    ' Clearing the flag means each request writes at most one current frame.
                    Salva = False
                End If
                ' The flag is polled every Pausa milliseconds.
                Threading.Thread.Sleep(Pausa)
            Loop
        Catch ex As Exception

        End Try

        ' Reached on cancellation or after any exception, which ends the loop without being
        ' reported; the writer is released here.
        If Not IsNothing(VW) Then
            VW.Dispose()
            VW = Nothing
        End If

        ' The worker component is disposed at the end of its own run.
        bgwSalvaFrame.Dispose()

    End Sub

End Class
