' Holds two groups of form helpers. The first sorts, deduplicates, refines and scores the lines of
' a board grid found in an image; the second reads the opening black stones from the move list and
' keeps the handicap combo box, rule set and per-move warning flags in step with them. Line lists
' use an all-zero PointF as the empty-slot marker, so the inserters fill the first zero entry and
' the regression skips zero points. HandicapDaLista builds a Handicap value that HandicapSet then
' applies, calling HandicapShow when the combo box disagrees with the stone count.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " HS1 = ( retta = a + b*x; m = -1/b; [m<0: a = y/x - m*Xmax;  m >= 0: a = y/x - m*Xmin] ) "

    ''' <summary>
    ''' Returns the family index (0 or 1) whose column of HL received retta, or -1 when retta is
    ''' rejected. It is rejected when it strays from the family's angle curve, lies within Delta of
    ''' a stored line, or the column is full.
    ''' </summary>
    Private Function H2InserisciRettaHS1(retta As PointF, ByRef HL(,) As PointF, Delta As Double,
                                         Fascio() As PointF, m() As Double, MinX As Integer, Norm() As PointF,
                                         OP() As Double, Q() As PointF, ShiftHS1 As Integer) As Integer


        ' Inserimento della retta nell'elenco delle rette (uniche) che compongono la scacchiera.

        Dim AlfaFascio() As Double = New Double() {Math.Abs((retta.X - MinX) * Math.Cos(Fascio(0).Y) + (ShiftHS1 + retta.Y * RadToDeg) * Math.Sin(Fascio(0).Y) - Fascio(0).X),
                                       Math.Abs((retta.X - MinX) * Math.Cos(Fascio(1).Y) + (ShiftHS1 + retta.Y * RadToDeg) * Math.Sin(Fascio(1).Y) - Fascio(1).X)}

        ' Picks the family whose Fascio line passes nearer to the point built from retta, with X
        ' shifted by MinX and Y turned to degrees and offset by ShiftHS1. For example, AlfaFascio
        ' = {3.2, 0.8} gives j = 1, and a tie gives 1.
        Dim j As Integer = If(AlfaFascio(0) < AlfaFascio(1), 0, 1)
        Dim Pa, Pb As PointF
        Dim a As Double

        ' Expected Y for this X on the family's curve. The sign of both arcsine terms flips with
        ' the sign of m(j), and the ratio retta.X/OP(j) is clamped to [-1, 1] so Asin never sees
        ' an out-of-range argument.
        If m(j) < 0 Then
            a = -Math.Asin(
                Math.Min(
                Math.Max(-1, retta.X / OP(j)),
                1)
                          ) +
                Math.Asin(Q(j).X / OP(j)) +
                Q(j).Y
        Else
            a = Math.Asin(
                Math.Min(
                    Math.Max(-1, retta.X / OP(j)),
                    1)
                          ) -
                Math.Asin(Q(j).X / OP(j)) +
                Q(j).Y
        End If

        ' Fixed tolerance on Y: with a = 0.505, a retta.Y of 0.500 (off by 0.005) goes on, while
        ' 0.520 (off by 0.015) is dropped.
        If Math.Abs(retta.Y - a) > 0.011 Then
            Return -1
        Else
            Pa = DuRetteCV(Norm(j), retta)

            ' Slots are filled from the front, so the first all-zero HL(i, j) ends the list. The
            ' nearness test runs before the empty test on each slot, and reaching the end without
            ' an empty slot returns -1.
            For i As Integer = 0 To UBound(HL, 1)
                Pb = DuRetteCV(Norm(j), HL(i, j))
                If Modulo(Pa, Pb) < Delta Then Return -1
                If HL(i, j).X = 0 AndAlso HL(i, j).Y = 0 Then
                    HL(i, j) = retta
                    Return j
                End If
            Next
            Return -1
        End If

    End Function

#End Region

#Region " HS2 = ( retta = a + b * x; b = tg(retta); [b < 0: Xa = (RMax - a) / b;  b >= 0: Xa = (RMin - a) / b]) "

    ''' <summary>
    ''' Stores Retta in the first all-zero slot of Fascio and returns its index. It returns -1 if a
    ''' stored entry's X is within DeltaX of Retta.X, or if there is no empty slot. Only entries
    ''' before the first empty slot are compared. Example: X values {100, 140, 0} with DeltaX 10
    ''' reject X = 145 at index 1, but store X = 170 at index 2.
    ''' </summary>
    Private Function H2InserisciRettaHS2(Retta As PointF, ByRef Fascio() As PointF, DeltaX As Integer) As Integer

        ' Inserimento della retta nell'elenco delle rette (uniche) che compongono la scacchiera.

        For i As Integer = 0 To UBound(Fascio, 1)
            If Fascio(i).X = 0 AndAlso Fascio(i).Y = 0 Then
                Fascio(i) = Retta
                Return i
            End If
            If Math.Abs(Retta.X - Fascio(i).X) < DeltaX Then Return -1
        Next

        Return -1

    End Function

#End Region

    ''' <summary>
    ''' Scores the grid placed at GobanEstIndIO plus Offset: returns the larger white-pixel fraction
    ''' of BN over two thin bands just outside opposite edges, or PositiveInfinity when indices or
    ''' points fall outside. Ruotare swaps the index pair and which column (n) of GobanEstesoIO
    ''' supplies the edge lines.
    ''' </summary>
    Private Function H2NormaShift(ByRef GobanEstesoIO(,) As RettaHS, ByRef GobanEstIndIO As Point, ByRef BN As Image(Of Gray, Byte),
                              Offset As Integer, Ruotare As Boolean) As Double

        Dim Piano As Point = GobanEstIndIO
        Dim i, Totali, k, Ir, Cr, Bianchi As Integer
        Dim Rapporto As Double
        Dim FrazioniBianche() As Double = New Double(1) {}
        Dim PuntoScacchiera As Point
        Dim Bordo(1, 1) As Point
        Dim PB As PointF
        Dim m, n, Riga, Colonna As Integer

        n = 1

        If Ruotare Then
            Piano = New Point(GobanEstIndIO.Y, GobanEstIndIO.X)
            n = 0
        End If

        ' Every index read below, from Piano plus Offset up to Piano plus DG1 plus Offset, must
        ' stay within the first dimension of GobanEstesoIO.
        If Piano.X + Math.Min(Offset, 0) < 0 Or Piano.Y + Math.Min(Offset, 0) < 0 Or Piano.X + DG1 + Math.Max(Offset, 0) > UBound(GobanEstesoIO, 1) Or Piano.Y + DG1 + Math.Max(Offset, 0) > UBound(GobanEstesoIO, 1) Then
            Return Double.PositiveInfinity

        Else
            ' Confronto verde bianco su 4 punti simmetrici rispetto al centro

            For i = 0 To 1
                Bianchi = 0
                Totali = 0
                For k = 0 To 1
                    'Calcola i due punti di corrispondenza

                    PB = GobanEstesoIO(Piano.X + k * DG1, 1 - n).RH

                    ' For i = 0 this intersects cross line k with edge lines Piano.Y+Offset and
                    ' the one after it. For i = 1 it uses Piano.Y+DG1-1+Offset and
                    ' Piano.Y+DG1+Offset, the last two lines on the far side.
                    For m = 0 To 1
                        If Ruotare Then
                            Bordo(m, k) = Point.Round(DuRetteCV(GobanEstesoIO(Piano.Y + i * (DG1 - 1) + m + Offset, n).RH, PB))
                        Else
                            Bordo(k, m) = Point.Round(DuRetteCV(GobanEstesoIO(Piano.Y + i * (DG1 - 1) + m + Offset, n).RH, PB))
                        End If
                    Next

                    ' Gives 1.15 for i = 0 and -0.15 for i = 1. Either way the point lands 15% of
                    ' a line spacing beyond the outer edge line, away from the board.
                    Rapporto = (1 - 2 * i + Math.Abs(i - 0.15))
                    If Ruotare Then
                        PuntoScacchiera = New Point(
                        CInt(Rapporto * Bordo(0, k).X + (1 - Rapporto) * Bordo(1, k).X),
                        CInt(Rapporto * Bordo(0, k).Y + (1 - Rapporto) * Bordo(1, k).Y))
                    Else
                        PuntoScacchiera = New Point(
                        CInt(Rapporto * Bordo(k, 0).X + (1 - Rapporto) * Bordo(k, 1).X),
                        CInt(Rapporto * Bordo(k, 0).Y + (1 - Rapporto) * Bordo(k, 1).Y))
                    End If

                    If Not PuntoInterno(PuntoScacchiera) Then
                        Return Double.PositiveInfinity

                    Else
                        ' Gives 1.225 or -0.225, so the second point sits 22.5% of a spacing
                        ' outside. The band counted below therefore lies between 15% and 22.5%
                        ' outside the edge.
                        Rapporto = (1 - 2 * i + Math.Abs(i - 0.225))

                        If Ruotare Then
                            Bordo(1, k) = New Point(
                                             CInt(Rapporto * Bordo(0, k).X + (1 - Rapporto) * Bordo(1, k).X),
                                             CInt(Rapporto * Bordo(0, k).Y + (1 - Rapporto) * Bordo(1, k).Y))
                            If Not PuntoInterno(Bordo(1, k)) Then Return Double.PositiveInfinity
                        Else
                            Bordo(k, 1) = New Point(
                                 CInt(Rapporto * Bordo(k, 0).X + (1 - Rapporto) * Bordo(k, 1).X),
                                 CInt(Rapporto * Bordo(k, 0).Y + (1 - Rapporto) * Bordo(k, 1).Y))
                            If Not PuntoInterno(Bordo(k, 1)) Then Return Double.PositiveInfinity
                        End If
                    End If

                    If Ruotare Then
                        Bordo(0, k) = PuntoScacchiera
                    Else
                        Bordo(k, 0) = PuntoScacchiera
                    End If

                Next

                If Ruotare Then

                    ' Equal Y values would make the line equations below divide by zero, so that
                    ' shape is rejected.
                    If Bordo(0, 0).Y = Bordo(0, 1).Y Or Bordo(1, 0).Y = Bordo(1, 1).Y Then Return Double.PositiveInfinity

                    Dim rS = Math.Min((Bordo(0, 0).Y + Bordo(1, 0).Y) \ 2, (Bordo(0, 1).Y + Bordo(1, 1).Y) \ 2)
                    Dim rE = Math.Max((Bordo(0, 0).Y + Bordo(1, 0).Y) \ 2, (Bordo(0, 1).Y + Bordo(1, 1).Y) \ 2)
                    ' Scans each row between the band's two side midpoints, takes the X of the
                    ' inner (Cr) and outer (Ir) band edge at that row, and clamps the column range
                    ' to the image width.
                    For Riga = rS To rE
                        Cr = CInt((Bordo(0, 0).X * Riga - Bordo(0, 1).X * Riga + Bordo(0, 1).X * Bordo(0, 0).Y - Bordo(0, 0).X * Bordo(0, 1).Y) /
                                (Bordo(0, 0).Y - Bordo(0, 1).Y))
                        Ir = CInt((Bordo(1, 0).X * Riga - Bordo(1, 1).X * Riga + Bordo(1, 1).X * Bordo(1, 0).Y - Bordo(1, 0).X * Bordo(1, 1).Y) /
                                (Bordo(1, 0).Y - Bordo(1, 1).Y))
                        Dim minI = Math.Max(Math.Min(Cr, Ir), 0)
                        Dim maxI = Math.Min(Math.Max(Cr, Ir), BN.Width - 1)
                        For Colonna = minI To maxI
                            Totali += 1
                            If BN.Data(Riga, Colonna, 0) > 0 Then Bianchi += 1
                        Next
                    Next
                Else
                    ' Equal X values would make the column-wise line equations divide by zero.
                    If Bordo(0, 0).X = Bordo(1, 0).X Or Bordo(0, 1).X = Bordo(1, 1).X Then Return Double.PositiveInfinity

                    Dim rS = Math.Min((Bordo(0, 0).X + Bordo(0, 1).X) \ 2, (Bordo(1, 0).X + Bordo(1, 1).X) \ 2)
                    Dim rE = Math.Max((Bordo(0, 0).X + Bordo(0, 1).X) \ 2, (Bordo(1, 0).X + Bordo(1, 1).X) \ 2)
                    For Colonna = rS To rE
                        Cr = CInt((Colonna * Bordo(0, 0).Y - Bordo(1, 0).X * Bordo(0, 0).Y - Colonna * Bordo(1, 0).Y + Bordo(0, 0).X * Bordo(1, 0).Y) /
                            (Bordo(0, 0).X - Bordo(1, 0).X))
                        Ir = CInt((Colonna * Bordo(0, 1).Y - Bordo(1, 1).X * Bordo(0, 1).Y - Colonna * Bordo(1, 1).Y + Bordo(0, 1).X * Bordo(1, 1).Y) /
                            (Bordo(0, 1).X - Bordo(1, 1).X))
                        Dim minI = Math.Max(Math.Min(Cr, Ir), 0)
                        Dim maxI = Math.Min(Math.Max(Cr, Ir), BN.Height - 1)
                        For Riga = minI To maxI
                            Totali += 1
                            If BN.Data(Riga, Colonna, 0) > 0 Then Bianchi += 1
                        Next
                    Next
                End If
                ' An empty band cannot be scored, so it forces the maximum to PositiveInfinity.
                ' Otherwise, for example, 30 white pixels out of 200 give 0.15.
                If Totali = 0 Then
                    FrazioniBianche(i) = Double.PositiveInfinity
                Else
                    FrazioniBianche(i) = Bianchi / Totali
                End If
            Next

            Return Math.Max(FrazioniBianche(0), FrazioniBianche(1))
        End If

    End Function

    ''' <summary>
    ''' Least-squares slope of Y on X for the non-zero points in column j of P. Example: (1,2),
    ''' (2,4), (3,6) give (3*28 - 6*12)/(3*14 - 6*6) = 12/6 = 2. With fewer than two points it
    ''' returns 0.
    ''' </summary>
    Private Function H2PendenzaRegressiva(ByRef P(,) As PointF, j As Integer) As Double

        Dim i As Integer
        Dim SommaX As Double = 0
        Dim SommaXX As Double = 0
        Dim SommaXY As Double = 0
        Dim SommaY As Double = 0
        Dim Cont As Integer = 0

        For i = 0 To UBound(P, 1)
            If P(i, j).X <> 0 Or P(i, j).Y <> 0 Then
                SommaX += P(i, j).X
                SommaXX += P(i, j).X * P(i, j).X
                SommaXY += P(i, j).X * P(i, j).Y
                SommaY += P(i, j).Y
                Cont += 1
            End If
        Next

        If Cont > 1 Then
            Return (Cont * SommaXY - SommaX * SommaY) / (Cont * SommaXX - SommaX * SommaX)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Replaces each grid point with the intersection of its row and column lines, which are
    ''' refitted on BN through RaffinamentoRegressivo. All lines are built before any point is
    ''' overwritten, because they read their end points from GobanIO.
    ''' </summary>
    Private Sub H2Raffinamento(ByRef GobanIO(,) As Point, ByRef BN As Image(Of Gray, Byte), RaffinaVertici As Boolean)

        Dim n, m As Integer
        Dim Hr(DG1) As RettaPerDuePunti
        Dim Vr(DG1) As RettaPerDuePunti


        For m = 0 To DG1
            ' When RaffinaVertici is False, the two outer lines of each direction keep their raw
            ' end points instead of being refitted.
            If RaffinaVertici Or (m > 0 And m < DG1) Then
                Hr(m) = RaffinamentoRegressivo(BN, GobanIO(0, m), GobanIO(DG1, m), -1)
                Vr(m) = RaffinamentoRegressivo(BN, GobanIO(m, 0), GobanIO(m, DG1), -1)
            Else
                Hr(m).P1 = GobanIO(0, m)
                Hr(m).P2 = GobanIO(DG1, m)
                Vr(m).P1 = GobanIO(m, 0)
                Vr(m).P2 = GobanIO(m, DG1)
            End If
        Next

        For n = 0 To DG1
            For m = 0 To DG1
                ' The condition is false only when both n and m are 0 or DG1, so without
                ' RaffinaVertici only the four corners stay unchanged. Other border points are
                ' still moved.
                If RaffinaVertici Or (n > 0 And n < DG1) Or (m > 0 And m < DG1) Then
                    GobanIO(n, m) = Point.Round(DuRette(Vr(n).P1, Vr(n).P2, Hr(m).P1, Hr(m).P2))
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns the first stored line, among indices 0 to NMax, that is within tolerance on both
    ''' coordinates, not the nearest one. Example: Tolleranza (5, 0.02) with Retta (103, 0.51) and
    ''' stored (100, 0.50) gives EX 0.6 and EY 0.5, a match with E = 1.1.
    ''' </summary>
    Private Function H2RettaInHS1(Retta As PointF, ByRef SemiRawLines() As PointF, Tolleranza As PointF, NMax As Integer) As RettaHS

        ' Controlla se la retta è già presente nell'elenco delle rette memorizzate (SemiRawLines)
        ' L'elenco è organizzato per righe comprese tra dei massimi e minimi locali che le
        ' intersecano

        Dim Pn As Integer
        Dim EX, EY As Double
        Dim ENMin As Double
        Dim H As RettaHS

        ENMin = Double.PositiveInfinity

        For Pn = 0 To NMax
            EX = Math.Abs(Retta.X - SemiRawLines(Pn).X) / Tolleranza.X
            EY = Math.Abs(Retta.Y - SemiRawLines(Pn).Y) / Tolleranza.Y
            If EX < 1 AndAlso EY < 1 Then
                H.RH = SemiRawLines(Pn)
                H.Pn = Pn / NMax
                H.E = EX + EY
                Return H
            Else
                If EX + EY < ENMin Then ENMin = EX + EY
            End If
        Next

        ' No match: Pn = 2 lies outside the 0–1 range of Pn/NMax and so marks a line not found,
        ' and E carries the smallest combined error seen.
        H.RH = Retta
        H.Pn = 2
        H.E = ENMin

        Return H

    End Function

    ''' <summary>
    ''' Turning angle at P1, in radians, between segment P0→P1 and segment P1→P2. It is 0 when the
    ''' points run straight on. P0 (0,0), P1 (1,0), P2 (1,1) give a zero dot product and so π/2. Min
    ''' caps rounding above 1 so Acos stays defined.
    ''' </summary>
    Private Function H2TriAngolo(P2 As PointF, P1 As PointF, P0 As PointF) As Double


        Return Math.Acos(Math.Min(((P2.X - P1.X) * (P1.X - P0.X) + (P2.Y - P1.Y) * (P1.Y - P0.Y)) /
                              (Modulo(P2, P1) * Modulo(P1, P0)), 1))

    End Function

    Private Function HandicapDaLista(Optional PuliziaSGF As Boolean = True) As Handicap

        Dim Handicap As Handicap
        Dim i As Integer
        Dim GPa As Point

        Handicap = HandicapNew()

        ' Reads the leading run of moves whose column-1 text starts with the black-player letter,
        ' stopping at the first other row. The final row of lstMosse is never read.
        For i = 0 To lstMosse.Rows.Count - 2

            If Strings.Left(Trim(UCase(CStr(lstMosse.Rows(i).Cells(1).Value))), 1) <> D("B", -1) Then Exit For


            Handicap.Pietre += 1
            ' A pass still counts as a stone but adds no SGF coordinate.
            GPa = Go2XY(lstMosse.Rows(i).Cells(1).Value)
            If GPa <> Passo Then
                ' SGF letters start at "a" for 0, so point (3, 15) becomes "[dp]". The last four
                ' characters are exactly this new entry, and any one entry missing from
                ' CoordinateHoshi clears InHoshi.
                Handicap.SGF += "[" & ChrW(97 + GPa.X) & ChrW(97 + GPa.Y) & "]"
                If InStr(CoordinateHoshi(), Strings.Right(Handicap.SGF, 4)) <= 0 Then Handicap.InHoshi = False
            End If
        Next

        ' A single black move is not treated as a handicap, so with cleaning on it resets to the
        ' empty value.
        If Handicap.Pietre <= 1 And PuliziaSGF Then Handicap = HandicapNew()

        Return Handicap

    End Function

    ''' <summary>
    ''' InHoshi starts True so that it becomes False only when a stone off the hoshi points is
    ''' found.
    ''' </summary>
    Private Function HandicapNew() As Handicap

        HandicapNew.InHoshi = True
        HandicapNew.Pietre = 0
        HandicapNew.SGF = ""

    End Function

    Private Sub HandicapSet(Hin As Handicap)

        Dim i, Aggiorna As Integer

        ' Applies Hin to the controls and the rules, then sets warning bits on the moves before
        ' the first white one and rebuilds the list.
        My.Forms.frmRules.Close()

        Select Case Hin.Pietre
            Case 0
                If cboHandicap.SelectedIndex <> -1 Then
                    cboHandicap.SelectedIndex = -1
                    Aggiorna = Aggiorna Or I_HandicapMalDichiarato
                End If
            Case Else
                ' The combo index is the stone count minus one, so two stones match SelectedIndex
                ' 1.
                If cboHandicap.SelectedIndex + 1 <> Hin.Pietre Then
                    HandicapShow(Hin.Pietre)
                    Aggiorna = Aggiorna Or I_HandicapMalDichiarato
                End If
                If Regole.HandicapInHoshi And Not Hin.InHoshi Then
                    Aggiorna = Aggiorna Or I_HandicapNonInHoshi
                    Regole.HandicapInHoshi = False
                    Regole.Nome = D("Customised", -1)
                    RegolePersonalizzate = Regole
                    ' Setting SelectedIndex to the value it already has raises no
                    ' SelectedIndexChanged, so the handler is called directly to apply the changed
                    ' custom rules.
                    If cboRegoleV.SelectedIndex = R_Personalizzato Then
                        Me.cboRegoleV_SelectedIndexChanged(Me, EventArgs.Empty)
                    Else
                        cboRegoleV.SelectedIndex = R_Personalizzato
                    End If
                End If
        End Select

        If Aggiorna <> 0 Then
            For i = 0 To IndicePrimaBianca() - 1
                ' The mask clears bits 0, 1 and 31 of each warning word before the new flags are
                ' OR-ed in.
                Partita.Avvisi(i) = (Partita.Avvisi(i) And &H7FFFFFFC) Or
                                    Aggiorna
            Next
        End If

        RicostruzioneLista()

    End Sub

    ''' <summary>
    ''' Shows np stones in cboHandicap, adding numbered items when the list is too short, and flags
    ''' the moves before the first white one when the previous selection differed. Counts of DG*DG
    ''' or more are ignored.
    ''' </summary>
    Private Sub HandicapShow(np As Integer)

        Dim j As Integer

        ' Both 0 and 1 mean no handicap, which gives SelectedIndex -1 further down.
        If np <= 1 Then np = 0

        If np < DG * DG Then
            If cboHandicap.SelectedIndex <> np - 1 Then
                For j = 0 To IndicePrimaBianca() - 1
                    Partita.Avvisi(j) = Partita.Avvisi(j) Or I_HandicapMalDichiarato
                Next
                RicoloraLista(False)
            End If

            ' Example: with 3 items and np = 5, items "4" and "5" are added and index 4 is
            ' selected, which equals np - 1.
            If np > cboHandicap.Items.Count Then
                For j = cboHandicap.Items.Count + 1 To np
                    cboHandicap.Items.Add(Format(j, ""))
                Next
                cboHandicap.SelectedIndex = cboHandicap.Items.Count - 1

            Else
                cboHandicap.SelectedIndex = np - 1
            End If
        End If


    End Sub

End Class
