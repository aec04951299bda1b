' Locates the grid of a go board in a grayscale frame and stores it as the "extended goban", an
' array of candidate lines with an index pointing at the board window. H2CercaGoban takes straight
' lines from OpenCV's Hough transform, plots each one as a point of an auxiliary distance/angle
' image and runs Hough again there to split them into two families, each yielding a vanishing
' point. From the median spacing it steps line by line outward, picks the board size whose window
' of lines fits best, and rebuilds the other family along the grid diagonal.
' H2ImpostaVariabiliGlobali writes the result into GobanEstesoIO and the shared DG/DG1, optional
' shift correction nudges the window, and geometric checks precede CalcolaGobanDaEsteso.
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' Logica di analisi delle immagini per il riconoscimento della griglia del goban

    Private Const RadToDeg As Double = 180 / Math.PI
    ''' <summary>
    ''' Failure codes returned by H2CercaGoban, matching the numbered list above it; the other H_
    ''' codes it returns are defined elsewhere.
    ''' </summary>
    Private Const H_AreaTroppoGrande As Integer = 10
    Private Const H_GrigliaNonConvessa As Integer = 11
    Private Const H_OrdineVerticiSballato As Integer = 12
    Private Const H_GobanFuoriDalFrame As Integer = 13
    Private Const H_QuadrilateroCasualeNonTrovato As Integer = 17
    Private Const I_MossaAffidabile As Integer = 512

    ' - Calcola il goban di partenza cercando un quadrilatero che racchiude l'intersezione piu` esterna
    '   delle righe e delle colonne individuati
    '  Ritorna:
    '   0 se c'e` riuscito, > 0 se c'e` stato un errore, che vuol dire:
    '     1  - Goban troppo coperto
    '     2  - Punti di fuga troppo vicini
    '     3  - Meno di tre rette in una delle due direzioni
    '     4  - Diagonale via uguale a infinito
    '     5  - Non trovato passante completo
    '     6  - Non trovato diagonale principale
    '     7  - Bordi del goban esteso sfondano
    '     8  - Vertici non interni
    '     9  - Area del goban troppo piccola
    '    10  - Area del goban troppo grande           (H_AreaTroppoGrande)
    '    11  - Griglia non convessa                   (H_GrigliaNonConvessa)
    '    12  - Ordine dei vertici sbagliato           (H_OrdineVerticiSballato)
    '    13  - Goban fuori dal frame                  (H_GobanFuoriDalFrame)

    Private Function H2CercaGoban(ByRef GobanIO(,) As Point,
        ByRef GobanEstesoIO(,) As RettaHS, ByRef GobanEstIndIO As Point,
        ByRef BN As Image(Of Gray, Byte), Num As Integer,
        CalcolaNN1 As Boolean, CalcolareSpaziature As Boolean, Clessidra As Boolean, CorrezioneShift As Boolean) As Integer

        ' GobanIO            = dati del goban
        ' GobanEstesoIO      = dati del goban esteso
        ' GobanEstIndIO      = top left del goban rispetto al goban esteso
        ' BN                 = immagine da analizzare
        ' Num                = Numero dell'ultima immagine analizzata
        ' CalcolaNN1         = Indica se bisogna provare piu` dimensioni del goban (19, 13, 9)
        ' CalcolareSpaziature= passato a CalcolaGobanDaEsteso
        ' Clessidra          = True  => attiva il cursore a clessidra durante la trasformata di Hough
        '                        False => lascia il cursore standard
        ' CorrezioneShift    = True  => Verifica e recupera eventuali spostamenti del goban esteso rispetto alla griglia
        '-------------------------------------------------------------------------------------------------------------------

        ' GobanEstesoIO -> GobanEstIndIO    e  GobanEstIndIO -> GobanIO        vedi CalcolaGobanDaEsteso

        Dim IndiciDiagonale As Point
        Dim Tolleranza As PointF
        Dim Aux As Double
        Dim AngoloMin As IndiceValore
        Dim Delta() As Double
        Dim Diagonali(1) As PointF
        Dim DimG As Integer = -1
        Dim Fascio(1) As PointF
        Dim Vertici(3) As PointF
        Dim HS1 As Image(Of Gray, Byte)
        Dim K As Integer
        Dim I As Integer
        Dim J As Integer
        Dim H As Integer
        Dim m(1) As Double
        Dim MaxX As Integer = Integer.MinValue
        Dim MaxTheta As Double = Double.NegativeInfinity
        Dim Mediana As PointF
        Dim MinX As Integer = Integer.MaxValue
        Dim MinTheta As Double = Double.PositiveInfinity
        Dim n(1) As Integer
        Dim Somme(17) As Double
        Dim Ortogonali(1) As PointF
        Dim NormeMinime(1) As IndiceValore
        Dim NormeShift(4) As Double
        Dim NormaMin As IndiceValore
        Dim Moduli(1) As Double
        Dim VPr As Integer
        Dim VPo As Integer
        Dim Orizzontale As Integer
        Dim Orizzontali(34) As RettaHS
        Dim Pdiag() As PointF
        Dim PInfty(2) As PointF
        Dim Intersezioni() As PointF
        Dim Centro As New Point(BN.Width \ 2, BN.Height \ 2)
        Dim POK(127, 1) As PointF
        Dim Medie(1) As PointF
        Dim RawLines As New VectorOfPointF
        Dim RetteHS1 As New VectorOfPointF
        ' Candidate lines of each family (second index), capped at 128 per family, which is also
        ' why every scan of the raw Hough lines stops at index 127.
        Dim RettaCV(127, 1) As PointF
        Dim RettaProva As PointF
        Dim RawRetteN() As PointF
        Dim ShiftHS1 As Integer = 0
        Dim PuntoA As PointF
        Dim RetteMax As Integer
        Dim PuntoB As PointF
        ' Slots 17 and 18 receive the two lines bounding the median gap; the search fills 16 down
        ' to 0 and 19 up to 35, giving 36 candidates that the size windows slide over.
        Dim Verticali(35) As RettaHS
        Dim Direzione As PointF
        Dim RettaCentro As PointF

        ' A frame more than half covered gives too few visible grid lines to trust, so the search
        ' is skipped.
        If FrazioneGobanCoperto(Num) > 0.5 Then
            Return H_TroppePietre
        End If

        ' DimG = -1 clears the extended goban and sets its index to (-1,-1), so an early return
        ' never leaves a previous grid behind.
        H2ImpostaVariabiliGlobali(GobanEstesoIO, GobanEstIndIO, Nothing, Nothing, Nothing, -1, 0, 0)

        ' ***********************************************************
        ' CALCOLO DI TUTTE LE RETTE DELL'IMMAGINE
        ' ***********************************************************

        If Clessidra Then
            Me.Cursor = Cursors.WaitCursor
        End If
        ' Rho step 1 pixel, theta step pi/720 rad; a line needs at least a twelfth of the shorter
        ' image side in votes. Each result is (rho, theta) with theta in [0, pi).
        CvInvoke.HoughLines(BN, RawLines, 1, 0.004363323129985824, Math.Min(BN.Width, BN.Height) \ 12, 0, 0)
        If Clessidra Then
            Me.Cursor = Cursors.Default
        End If

        ' RetteMax is the last valid index, so -1 means OpenCV found nothing.
        RetteMax = UBound(RawLines.ToArray())
        ' With no line there is no vanishing point either (see below).
        If RetteMax < 0 Then Return H_NoPuntiAllInfinito

        ' Estremi degli angoli delle rette trovate
        For I = 0 To Math.Min(127, RetteMax)
            ' Only the first 128 lines are examined, consistent with every later per-line array.
            If RawLines(I).Y < MinTheta Then
                MinTheta = RawLines(I).Y
            End If
            If RawLines(I).Y > MaxTheta Then
                MaxTheta = RawLines(I).Y
            End If
        Next

        ' Se ci sono rette quasi verticali lo spazio degli angoli viene ruotato di 45 gradi
        If Math.Min(MinTheta, Math.PI - MaxTheta) * RadToDeg < 3 Then
            ' Lines near theta 0 or pi are the same direction split across the wrap point;
            ' shifting the HS1 rows by 45 moves them away from the edge of the angle axis.
            ShiftHS1 = 45
        End If

        RawRetteN = New PointF(RetteMax) {}
        ' Above this threshold a line is rewritten as (-rho, theta - pi), the same geometric line,
        ' so near-vertical members of one family get contiguous angles instead of sitting at both
        ' ends of the range.
        MaxTheta = Math.PI - PiQuarti(ShiftHS1 \ 45)
        For I = 0 To RetteMax
            If RawLines(I).Y > MaxTheta Then
                RawRetteN(I) = New PointF(-RawLines(I).X, RawLines(I).Y - CSng(Math.PI))
            Else
                RawRetteN(I) = RawLines(I)
            End If
        Next

        For I = 0 To Math.Min(127, RetteMax)
            If RawRetteN(I).X < MinX Then
                MinX = CInt(Math.Floor(RawRetteN(I).X))
            End If
            If RawRetteN(I).X > MaxX Then
                MaxX = CInt(Math.Ceiling(RawRetteN(I).X))
            End If
        Next

        ' ***********************************************************
        ' IMMAGINE HS1: OGNI RETTA E` UN PUNTO (distanza, angolo)
        ' ***********************************************************

        HS1 = New Image(Of Gray, Byte)(MaxX - MinX + 1, 181, New Gray(0))
        For I = 0 To Math.Min(127, RetteMax)
            ' Row is the shifted angle in whole degrees (181 rows cover 0..180), column is rho
            ' offset by MinX so the smallest rho lands in column 0.
            HS1.Data(CInt(ShiftHS1 + RawRetteN(I).Y * RadToDeg), CInt(RawRetteN(I).X - MinX), 0) = 255
        Next

        ' Le due famiglie di rette del goban sono allineate in HS1
        For J = 0 To 1
            ' Lines of one board family pass near a common point, so their (rho, theta) dots fall
            ' roughly along one straight line in HS1; this second Hough pass (rho 1, theta pi/360,
            ' threshold 7) finds it.
            CvInvoke.HoughLines(HS1, RetteHS1, 1, 0.008726646259971648, 7, 0, 0)
            For I = 0 To Math.Min(UBound(RetteHS1.ToArray()), 127)
                ' Candidates are handed to H2InserisciRettaHS2 in Hough order until it reports
                ' slot J, storing that family's HS1 line in Fascio(J).
                If H2InserisciRettaHS2(RetteHS1(I), Fascio, 24) = J Then
                    Exit For
                End If
            Next
            If J = 0 Then
                ' Cancella il primo fascio per trovare il secondo
                H = 2 * (HS1.Width + HS1.Height)
                ' Blacks out the first family's dots with a 12-pixel line extending
                ' 2*(width+height) each way from its foot point, so the next pass cannot return
                ' the same family.
                CvInvoke.Line(HS1,
                    New Point(CInt(Fascio(J).X * Math.Cos(Fascio(J).Y) + H * Math.Sin(Fascio(J).Y)),
                              CInt(Fascio(J).X * Math.Sin(Fascio(J).Y) - H * Math.Cos(Fascio(J).Y))),
                    New Point(CInt(Fascio(J).X * Math.Cos(Fascio(J).Y) - H * Math.Sin(Fascio(J).Y)),
                              CInt(Fascio(J).X * Math.Sin(Fascio(J).Y) + H * Math.Cos(Fascio(J).Y))),
                    New Gray(0).MCvScalar, 12, LineType.EightConnected, 0)
            End If
        Next

        ' A family of image lines with theta near 90 degrees plots as a nearly horizontal HS1 line
        ' whose rho is close to row 90 + ShiftHS1; the family nearer that value is taken as the
        ' horizontal one.
        If Math.Abs(90 + ShiftHS1 - Fascio(0).X) < Math.Abs(90 + ShiftHS1 - Fascio(1).X) Then
            Orizzontale = 0
        Else
            Orizzontale = 1
        End If

        ' ***********************************************************
        ' CALCOLO DEI PUNTI DI FUGA DELLE DUE FAMIGLIE
        ' ***********************************************************

        For J = 0 To 1
            H = 0
            For I = 0 To Math.Min(127, RetteMax)
                ' Distance of the raw line's HS1 point from the family line; within 1 pixel the
                ' line joins the family and is kept in POK(I, J), otherwise POK gets (0,0).
                If Math.Abs((RawRetteN(I).X - MinX) * Math.Cos(Fascio(J).Y) + (ShiftHS1 + RawRetteN(I).Y * RadToDeg) * Math.Sin(Fascio(J).Y) - Fascio(J).X) < 1 Then
                    Medie(J).X += RawRetteN(I).X
                    Medie(J).Y += RawRetteN(I).Y
                    H += 1
                    POK(I, J) = RawRetteN(I)
                Else
                    POK(I, J) = New PointF(0, 0)
                End If
            Next
            If H > 0 Then
                Medie(J) = New PointF(Medie(J).X / H, Medie(J).Y / H)
                m(J) = H2PendenzaRegressiva(POK, J)
                ' Keeps the 1/m below finite: a slope under 1e-12 in size becomes +/-1e-24 with
                ' its sign kept, which puts the vanishing point very far away instead of dividing
                ' by zero.
                If Math.Abs(m(J)) < 0.000000000001 Then
                    If m(J) < 0 Then
                        m(J) = -1.0E-24
                    Else
                        m(J) = 1.0E-24
                    End If
                End If
                ' Lines (rho, theta) through one point P satisfy P = rho*(cos, sin) +
                ' drho/dtheta*(-sin, cos); here the mean line is used and 1/m plays drho/dtheta. A
                ' family with no members leaves PInfty(J) at (0,0).
                PInfty(J).X = CSng(Medie(J).X * Math.Cos(Medie(J).Y) - Math.Sin(Medie(J).Y) / m(J))
                PInfty(J).Y = CSng(Medie(J).X * Math.Sin(Medie(J).Y) + Math.Cos(Medie(J).Y) / m(J))
                Moduli(J) = Modulo(PInfty(J), New PointF())
            End If
        Next

        Direzione = New PointF(PInfty(1).X - PInfty(0).X, PInfty(1).Y - PInfty(0).Y)
        Aux = Modulo(Direzione, New PointF())
        ' Vanishing points within 1 pixel of each other (for example both left at (0,0) by empty
        ' families) give no usable direction.
        If Aux > 1 Then
            Direzione = New PointF(CSng(Direzione.X / Aux), CSng(Direzione.Y / Aux))
        Else
            Return H_NoPuntiAllInfinito
        End If

        ' Retta per il centro dell'immagine parallela alla congiungente dei punti di fuga
        Aux = Math.Min(BN.Width, BN.Height) / 3
        ' The second point only fixes the direction, so RettaCentro passes through the image
        ' centre parallel to the line joining the vanishing points.
        RettaCentro = H2HoughDaP1P2(Centro, New PointF(CSng(Centro.X + Aux * Direzione.X), CSng(Centro.Y + Aux * Direzione.Y)), ShiftHS1)

        ' Each side is the cosine between Direzione and the ray from the centre to one vanishing
        ' point; the smaller cosine marks VPr, whose lines are measured along RettaCentro, while
        ' VPo's lines are rebuilt later via the diagonal.
        If Math.Abs(Direzione.X * (PInfty(0).X - Centro.X) + Direzione.Y * (PInfty(0).Y - Centro.Y)) / Modulo(Centro, PInfty(0)) <
           Math.Abs(Direzione.X * (PInfty(1).X - Centro.X) + Direzione.Y * (PInfty(1).Y - Centro.Y)) / Modulo(Centro, PInfty(1)) Then
            VPr = 0
        Else
            VPr = 1
        End If
        VPo = 1 - VPr

        For J = 0 To 1
            Ortogonali(J).Y = CSng(Medie(J).Y + PiQuarti(2))
            ' Rho computed from the image centre (W/2, H/2), so each of these lines passes through
            ' the centre at angle Medie(J).Y + PiQuarti(2).
            Ortogonali(J).X = CSng(BN.Width * Math.Cos(Ortogonali(J).Y) / 2 + BN.Height * Math.Sin(Ortogonali(J).Y) / 2)
        Next

        ' Smistamento delle rette nelle due famiglie
        For I = 0 To Math.Min(127, RetteMax)
            ' H2InserisciRettaHS1 returns the family index the line was added to in RettaCV, or a
            ' negative value if rejected; the tolerance is at least 5 pixels or 1% of the shorter
            ' side.
            J = H2InserisciRettaHS1(RawRetteN(I), RettaCV, Math.Max(5, Math.Min(BN.Width, BN.Height) / 100), Fascio, m, MinX, Ortogonali, Moduli, Medie, ShiftHS1)
            If J >= 0 Then
                n(J) += 1
            End If
        Next

        ' Fewer than three lines in a family give fewer than two gaps, too few for a median
        ' spacing or a diagonal triple.
        If n(0) < 3 Or n(1) < 3 Then
            Return H_PocheRetteSelezionate
        End If

        ' Ordinamento delle rette di ciascuna famiglia
        For J = 0 To 1
            For I = 0 To n(J) - 1
                For H = I + 1 To n(J) - 1
                    ' Sorting by rho puts each family's lines in spatial order, so consecutive
                    ' entries are neighbouring grid lines.
                    If RettaCV(I, J).X > RettaCV(H, J).X Then
                        PuntoA = RettaCV(I, J)
                        RettaCV(I, J) = RettaCV(H, J)
                        RettaCV(H, J) = PuntoA
                    End If
                Next
            Next
        Next

        ' ***********************************************************
        ' SPAZIATURA MEDIANA E COSTRUZIONE DELLE VERTICALI
        ' ***********************************************************

        Delta = New Double(n(VPr) - 2) {}
        Intersezioni = New PointF(n(VPr) - 1) {}
        For I = 0 To n(VPr) - 1
            Intersezioni(I) = DuRetteCV(RettaCentro, RettaCV(I, VPr))
            If I > 0 Then
                Delta(I - 1) = Modulo(Intersezioni(I), Intersezioni(I - 1))
            End If
        Next
        ' X is the median gap length, Y the index g of the gap, bounded by sorted lines g and g+1.
        Mediana = H2DistanzaMediana(Delta, n(VPr))

        ' The median gap is trusted as a real cell, so its two lines are seeded with E = 0 and Pn
        ' = 0, a zero contribution to the window sums.
        Verticali(17).RH = RettaCV(CInt(Mediana.Y), VPr)
        Verticali(17).E = 0
        Verticali(17).Pn = 0
        Verticali(18).RH = RettaCV(CInt(Mediana.Y) + 1, VPr)
        Verticali(18).E = 0
        Verticali(18).Pn = 0

        Tolleranza.Y = 0.005817764F
        For K = 0 To 1
            PuntoA = DuRetteCV(RettaCentro, Verticali(18 - K).RH)
            If Single.IsNaN(PuntoA.X) Or Single.IsNaN(PuntoA.Y) Then
                Return H_NessunPuntoSuLineaTerra
            End If
            PuntoB = DuRetteCV(RettaCentro, Verticali(17 + K).RH)
            If Single.IsNaN(PuntoB.X) Or Single.IsNaN(PuntoB.Y) Then
                Return H_NessunPuntoSuLineaTerra
            End If
            ' +1 or -1 so that each step moves away from the other seed along Direzione.
            H = Math.Sign((PuntoB.X - PuntoA.X) * Direzione.X + (PuntoB.Y - PuntoA.Y) * Direzione.Y)
            For I = 1 To 17
                ' Predicts the next line one median spacing further along RettaCentro; the trial
                ' line joins that point to the VPr vanishing point.
                PuntoB = New PointF(PuntoB.X + Direzione.X * Mediana.X * H, PuntoB.Y + Direzione.Y * Mediana.X * H)
                RettaProva = H2HoughDaP1P2(PuntoB, PInfty(VPr), ShiftHS1)
                ' Allowed rho error is one eighteenth of the spacing projected by the angle
                ' between trial line and RettaCentro; the angle tolerance stays at pi/540 rad.
                Tolleranza.X = CSng(Math.Abs(Mediana.X * Math.Sin(RettaProva.Y - RettaCentro.Y) / 18))
                ' K = 0 gives 17 - I (16 down to 0), K = 1 gives 18 + I (19 up to 35).
                J = 17 + K + I * (2 * K - 1)
                Verticali(J) = H2RettaInHS1(RettaProva, RawRetteN, Tolleranza, RetteMax)
                ' When H2RettaInHS1 reports Pn <= 1, the next prediction restarts from the matched
                ' line, so spacing errors do not pile up; otherwise stepping continues from the
                ' predicted point.
                If Verticali(J).Pn <= 1 Then
                    PuntoB = DuRetteCV(Verticali(J).RH, RettaCentro)
                End If
            Next
        Next

        ' Scelta della dimensione del goban e della finestra di verticali con norma minima
        If CalcolaNN1 Then
            K = 2
        Else
            K = 0
        End If
        For H = 0 To K
            NormeMinime(VPr).Indice = -1
            NormeMinime(VPr).Valore = Double.PositiveInfinity
            If CalcolaNN1 Then
                ' H = 0, 1, 2 gives DimG 18, 12, 8, i.e. 19, 13 and 9 lines, tried largest first;
                ' without CalcolaNN1 only the current DG1 is tried.
                DimG = H * H - 7 * H + 18
            Else
                DimG = DG1
            End If
            For I = 0 To 17
                Somme(I) = 0
                ' A window of DimG+1 consecutive lines from I; the last start 17 with DimG 18 ends
                ' at index 35, the top of Verticali.
                For J = I To I + DimG
                    Somme(I) += Verticali(J).E * Verticali(J).Pn
                Next
                If Somme(I) < NormeMinime(VPr).Valore Then
                    NormeMinime(VPr).Indice = I
                    NormeMinime(VPr).Valore = Somme(I)
                End If
            Next
            ' Average cost per line must stay below 0.75; e.g. 19 lines need a sum under 13.5.
            ' Otherwise DimG returns to -1 and the next smaller size is tried.
            If NormeMinime(VPr).Valore < 0.75 * DimG Then
                Exit For
            End If
            DimG = -1
        Next

        If DimG < 0 Then
            Return H_NessunaGrigliaRegolamentare
        End If

        ' ***********************************************************
        ' DIAGONALE PRINCIPALE E COSTRUZIONE DELLE ORIZZONTALI
        ' ***********************************************************

        Pdiag = New PointF(Math.Min(DimG, n(VPo) - 1)) {}
        ' When VPo has fewer than DimG+1 lines, the verticals are offset by half the shortfall so
        ' the diagonal stays centred in the window; e.g. DimG 18 with 10 lines gives offset 4.
        J = Math.Max((DimG + 1 - n(VPo)) \ 2, 0) + NormeMinime(VPr).Indice
        H = Math.Max((n(VPo) - DimG - 1) \ 2, 0)
        For I = 0 To UBound(Pdiag)
            ' Each step moves one vertical and one VPo line, so the points follow a diagonal of
            ' the grid cells.
            Pdiag(I) = DuRetteCV(Verticali(J + I).RH, RettaCV(H + I, VPo))
        Next

        AngoloMin.Indice = -1
        AngoloMin.Valore = Double.PositiveInfinity
        For I = 2 To UBound(Pdiag)
            ' The middle point of the triple with the lowest H2TriAngolo value becomes the anchor
            ' of the diagonal.
            Aux = H2TriAngolo(Pdiag(I), Pdiag(I - 1), Pdiag(I - 2))
            If Aux < AngoloMin.Valore Then
                AngoloMin.Indice = I - 1
                AngoloMin.Valore = Aux
            End If
        Next

        ' Stays -1 only when no triple gives a value below +Infinity.
        If AngoloMin.Indice < 0 Then
            Return H_NessunaDiagonale
        End If

        IndiciDiagonale.X = AngoloMin.Indice - 1
        IndiciDiagonale.Y = AngoloMin.Indice + 1
        Aux = 0.02617993877991494
        ' Grows the diagonal outward from the anchor's neighbours while each further point stays
        ' within pi/120 rad of the current ends by H2TriAngolo; the first miss stops growth on
        ' that side.
        For I = IndiciDiagonale.X - 1 To 0 Step -1
            If H2TriAngolo(Pdiag(I), Pdiag(IndiciDiagonale.X), Pdiag(IndiciDiagonale.Y)) < Aux Then
                IndiciDiagonale.X = I
            Else
                Exit For
            End If
        Next
        For I = IndiciDiagonale.Y + 1 To UBound(Pdiag)
            If H2TriAngolo(Pdiag(I), Pdiag(IndiciDiagonale.Y), Pdiag(IndiciDiagonale.X)) < Aux Then
                IndiciDiagonale.Y = I
            Else
                Exit For
            End If
        Next

        ' DuRette combines the diagonal's end points with the two vanishing points into PInfty(2),
        ' the target of every diagonal step below.
        PInfty(2) = DuRette(Pdiag(IndiciDiagonale.X), Pdiag(IndiciDiagonale.Y), PInfty(0), PInfty(1))

        ' Same surplus skip as before, so the VPo line through the anchor lands in Orizzontali(17)
        ' and the accepted diagonal span fills the slots around it with zero cost.
        H = AngoloMin.Indice + Math.Max((n(VPo) - DimG - 1) \ 2, 0)
        For I = IndiciDiagonale.X - AngoloMin.Indice To IndiciDiagonale.Y - AngoloMin.Indice
            Orizzontali(17 + I).RH = RettaCV(H + I, VPo)
            Orizzontali(17 + I).E = 0
            Orizzontali(17 + I).Pn = 0
        Next

        For K = 0 To 1
            J = 2 * K - 1
            ' K = 0 walks down from just below the accepted span to 0, K = 1 up from just above it
            ' to 34.
            For I = IndiciDiagonale.X * (1 - K) + IndiciDiagonale.Y * K - AngoloMin.Indice + 17 + J To UBound(Orizzontali) * K Step J
                ' From where the central window vertical meets the previous horizontal, the
                ' diagonal towards PInfty(2) hits the adjacent vertical on the next horizontal,
                ' giving a point of the line being sought.
                PuntoB = DuRetteCV(H2HoughDaP1P2(DuRetteCV(Verticali(NormeMinime(VPr).Indice + DimG \ 2).RH, Orizzontali(I - J).RH), PInfty(2), ShiftHS1),
                                   Verticali(NormeMinime(VPr).Indice + DimG \ 2 + J).RH)
                RettaProva = H2HoughDaP1P2(PuntoB, PInfty(VPo), ShiftHS1)
                ' Same tolerance as for the verticals but with the cosine, since these lines cross
                ' RettaCentro at the complementary angle.
                Tolleranza.X = CSng(Math.Abs(Mediana.X * Math.Cos(RettaProva.Y - RettaCentro.Y) / 18))
                Orizzontali(I) = H2RettaInHS1(RettaProva, RawRetteN, Tolleranza, RetteMax)
            Next
        Next

        NormeMinime(VPo).Indice = -1
        NormeMinime(VPo).Valore = Double.PositiveInfinity
        ' Starts 0..16 keep a 19-line window inside Orizzontali's 35 slots; unlike the verticals
        ' there is no threshold on this minimum.
        For I = 0 To 16
            Somme(I) = 0
            For J = I To I + DimG
                Somme(I) += Orizzontali(J).E * Orizzontali(J).Pn
            Next
            If Somme(I) < NormeMinime(VPo).Valore Then
                NormeMinime(VPo).Indice = I
                NormeMinime(VPo).Valore = Somme(I)
            End If
        Next

        ' Copies both families into the extended goban and turns the two window starts into
        ' GobanEstIndIO.
        H2ImpostaVariabiliGlobali(GobanEstesoIO, GobanEstIndIO, Orizzontali, Verticali, NormeMinime, DimG, VPr, Orizzontale)

        ' A shared GrigliaAsyncStabile value of 3 is lowered to 2 each time a grid is rebuilt
        ' here.
        If GrigliaAsyncStabile = 3 Then
            GrigliaAsyncStabile -= 1
        End If

        ' Correzione di eventuali spostamenti di una riga o colonna
        If CorrezioneShift Then
            ' Two passes, 512 then 1024, each testing one axis: H2NormaShift scores shifts -1, 0,
            ' +1 of the window, and a flag of True moves X, False moves Y.
            For H = 512 To 1024 Step 512
                For I = 0 To 2
                    If H = 512 Then
                        NormeShift(I) = H2NormaShift(GobanEstesoIO, GobanEstIndIO, BN, I - 1, VPr = Orizzontale)
                    Else
                        NormeShift(I) = H2NormaShift(GobanEstesoIO, GobanEstIndIO, BN, I - 1, VPo = Orizzontale)
                    End If
                Next
                NormaMin.Indice = -1
                NormaMin.Valore = Double.PositiveInfinity
                For I = 0 To 2
                    If NormeShift(I) < NormaMin.Valore Then
                        NormaMin.Valore = NormeShift(I)
                        NormaMin.Indice = I
                    End If
                Next
                ' The strict comparison keeps the first lowest score; if every score is NaN the
                ' index stays -1 and no shift is applied.
                If NormaMin.Indice >= 0 Then
                    If H = 512 Then
                        If VPo = Orizzontale Then
                            GobanEstIndIO.Y = GobanEstIndIO.Y + (NormaMin.Indice - 1)
                        Else
                            GobanEstIndIO.X = GobanEstIndIO.X + (NormaMin.Indice - 1)
                        End If
                    ElseIf VPr = Orizzontale Then
                        GobanEstIndIO.Y = GobanEstIndIO.Y + (NormaMin.Indice - 1)
                    Else
                        GobanEstIndIO.X = GobanEstIndIO.X + (NormaMin.Indice - 1)
                    End If
                End If
                If (0 And H) = H Then
                    H2Debug(Nothing, Nothing, H, Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing, 0, Nothing, 0, Nothing,
                            Nothing, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, NormaMin.Indice - 1,
                            Nothing, Nothing)
                End If
            Next
        End If

        ' ***********************************************************
        ' VERIFICA DEL GOBAN TROVATO
        ' ***********************************************************

        If GobanEstIndIO.X < 0 Or GobanEstIndIO.Y < 0 Or GobanEstIndIO.X + DG1 > UBound(GobanEstesoIO, 1) Or GobanEstIndIO.Y + DG1 > UBound(GobanEstesoIO, 1) Then
            ' Both indices are checked against the upper bound of the first dimension, so the
            ' DG1+1 lines of the window must exist in the array.
            Return H_FuoriDalGobanEsteso
        End If

        ' Corners come from the first and last line of each window: column 0 gives X..X+DG1,
        ' column 1 gives Y..Y+DG1.
        Vertici(0) = DuRetteCV(GobanEstesoIO(GobanEstIndIO.X, 0).RH, GobanEstesoIO(GobanEstIndIO.Y, 1).RH)
        Vertici(1) = DuRetteCV(GobanEstesoIO(GobanEstIndIO.X + DG1, 0).RH, GobanEstesoIO(GobanEstIndIO.Y, 1).RH)
        Vertici(2) = DuRetteCV(GobanEstesoIO(GobanEstIndIO.X + DG1, 0).RH, GobanEstesoIO(GobanEstIndIO.Y + DG1, 1).RH)
        Vertici(3) = DuRetteCV(GobanEstesoIO(GobanEstIndIO.X, 0).RH, GobanEstesoIO(GobanEstIndIO.Y + DG1, 1).RH)
        For I = 0 To 3
            ' PuntoInterno checks the rounded corner against the frame.
            If Not PuntoInterno(Point.Round(Vertici(I))) Then
                Return H_VerticiFuoriDalFrame
            End If
        Next

        Diagonali(0) = Vertici(2) - New SizeF(Vertici(0))
        Diagonali(1) = Vertici(3) - New SizeF(Vertici(1))
        ' Half the cross product of the diagonals is the quadrilateral's area, here as a fraction
        ' of the frame; corners on the four frame corners give diagonals (W,H) and (-W,H), cross
        ' product 2WH, ratio 1.
        Aux = Math.Abs(Diagonali(0).X * Diagonali(1).Y - Diagonali(0).Y * Diagonali(1).X) / (2 * BN.Width * BN.Height)

        If Aux < 0.08 Then
            Return H_AreaTroppoPiccola
        ElseIf Aux > 0.92 Then
            Return H_AreaTroppoGrande
        ElseIf Semipiano(Vertici(0), Vertici(2), Vertici(1)) * Semipiano(Vertici(0), Vertici(2), Vertici(3)) >= 0 Or
               Semipiano(Vertici(1), Vertici(3), Vertici(0)) * Semipiano(Vertici(1), Vertici(3), Vertici(2)) >= 0 Then
            ' Reached when one diagonal does not have the two remaining corners on opposite sides
            ' (Semipiano product not negative), i.e. the quadrilateral is not convex.
            Return H_GrigliaNonConvessa
        ElseIf Vertici(0).X >= Vertici(1).X Or Vertici(1).Y >= Vertici(2).Y Or Vertici(2).X <= Vertici(3).X Or Vertici(3).Y <= Vertici(0).Y Then
            ' Reached unless, in image coordinates, 0 is left of 1, 1 above 2, 2 right of 3 and 3
            ' below 0.
            Return H_OrdineVerticiSballato
        ElseIf CalcolaGobanDaEsteso(GobanIO, GobanEstesoIO, GobanEstIndIO, CalcolareSpaziature, False, False) Then
            ' CalcolaGobanDaEsteso fills GobanIO from the extended goban and reports whether it
            ' succeeded.
            Return H_OK
        Else
            Return H_GobanFuoriDalFrame
        End If
    End Function

    ''' <summary>
    ''' Takes the search's intermediate values; with an empty body a call does nothing.
    ''' </summary>
    Private Sub H2Debug(
                   ByRef GobanIO(,) As Point,
                   ByRef BN As Image(Of Gray, Byte),
                   DebugLevel As Integer,
                   ByVal AngoloMin As IndiceValore,
                   Delta() As Double,
                   ByVal DimG As Integer,
                   Fascio() As PointF,
                   HS1 As Image(Of Gray, Byte),
                   IndiciDiagonale As Point,
                   m() As Double,
                   MaxX As Integer,
                   ByVal Mediana As PointF,
                   ByVal MinX As Integer,
                   ByVal n() As Integer,
                   ByVal NormaMin As IndiceValore,
                   Orizzontale As Integer,
                   ByVal Orizzontali() As RettaHS,
                   Pdiag() As PointF,
                   PInfty() As PointF,
                   ByVal POK(,) As PointF,
                   Q() As PointF,
                   ByVal RawLines As VectorOfPointF,
                   ByVal RettaCV(,) As PointF,
                   ByVal RetteMax As Integer,
                   ByVal ShiftHS1 As Integer,
                   Shift As Integer,
                   ByVal Verticali() As RettaHS,
                   VLT As PointF)

    End Sub

    ''' <summary>
    ''' Works on the NRette-1 gaps; the sort reorders the caller's array.
    ''' </summary>
    Private Function H2DistanzaMediana(Delta() As Double, NRette As Integer) As PointF

        ' Delta contiene le distanze fra le intersezioni consecutive delle rette
        ' NRette  = numero di rette
        ' Ritorna in X la distanza mediana e in Y l'indice della retta corrispondente
        '---------------------------------------------------------------------

        Dim u(NRette - 2) As Integer
        Dim j As Integer

        ' u remembers each gap's original position while Delta is sorted.
        For j = 0 To NRette - 2
            u(j) = j
        Next
        ' Array.Sort sorts Delta ascending and moves u in step, so u(k) is the original index of
        ' the k-th smallest gap.
        Array.Sort(Delta, u)
        ' An even line count gives an odd gap count with a true middle; e.g. 6 lines, 5 gaps,
        ' middle sorted index 2 = 6 \ 2 - 1.
        If NRette Mod 2 = 0 Then
            H2DistanzaMediana.X = CSng(Delta(NRette \ 2 - 1))
            H2DistanzaMediana.Y = CSng(u(NRette \ 2 - 1))
        Else
            ' An odd line count gives an even gap count, so the two middle gaps are averaged; e.g.
            ' 7 lines, 6 gaps, sorted indices 2 and 3.
            H2DistanzaMediana.X = CSng((Delta(NRette \ 2 - 1) + Delta(NRette \ 2)) / 2)
            ' Between the two middle gaps, the one originally nearer position NRette \ 2 gives the
            ' index; a tie picks the lower sorted one.
            If Math.Abs(u(NRette \ 2 - 1) - NRette \ 2) > Math.Abs(u(NRette \ 2) - NRette \ 2) Then
                H2DistanzaMediana.Y = CSng(u(NRette \ 2))
            Else
                H2DistanzaMediana.Y = CSng(u(NRette \ 2 - 1))
            End If
        End If
    End Function

    Private Function H2HoughDaP1P2(P1 As PointF, P2 As PointF, ShiftHS1 As Integer) As PointF
        ' The angle comes from the segment's slope offset by PiQuarti(2); equal X gives an
        ' infinite slope and atan returns +/-pi/2. Rho is taken at P1 so the line passes through
        ' it.
        H2HoughDaP1P2.Y = CSng(Math.Atan((P2.Y - P1.Y) / (P2.X - P1.X)) + PiQuarti(2))
        H2HoughDaP1P2.X = CSng(P1.X * Math.Cos(H2HoughDaP1P2.Y) + P1.Y * Math.Sin(H2HoughDaP1P2.Y))

        ' Same fold as the raw lines, so trial lines share the angle range of RawRetteN and can be
        ' compared with it.
        If H2HoughDaP1P2.Y > Math.PI - PiQuarti(ShiftHS1 \ 45) Then
            H2HoughDaP1P2.Y = H2HoughDaP1P2.Y - CSng(Math.PI)
            H2HoughDaP1P2.X = -H2HoughDaP1P2.X
        End If

    End Function

    ' - Imposta il goban esteso a partire dalle orizzontali e verticali trovate.
    '   Con DimG < 0 azzera il goban esteso.

    Private Sub H2ImpostaVariabiliGlobali(ByRef GobanEstesoIO(,) As RettaHS,
        ByRef GobanEstIndIO As Point, ByRef Orizzontali() As RettaHS, ByRef Verticali() As RettaHS,
        ByRef NormaMin() As IndiceValore, DimG As Integer, VPr As Integer, Orizzontale As Integer)

        ' DimG = numero di linee del goban - 1
        '------------------------------------------------------

        ' B - ultimo indice delle verticali
        '-----------------------------------------------------------------------------------------------

        ' Orizzontali() contiene le orizzontali del goban esteso
        ' Verticali() contiene le verticali del goban esteso
        '---------------------------------------------------------------------------------

        Dim j As Integer
        Dim i As Integer
        Dim VPo As Integer
        Dim B As Integer
        Dim VPoOrizzontale As Boolean
        '----------------------------------------------

        VPo = 1 - VPr
        ' The VPo family can be either horizontal or vertical; this flag decides which column each
        ' family goes to.
        VPoOrizzontale = VPo = Orizzontale

        ' Azzeramento del goban esteso

        If DimG < 0 Then
            ' Clears both columns of every line and marks the index invalid.
            For j = 0 To 1
                For i = 0 To GobanEstesoIO.GetUpperBound(0)
                    GobanEstesoIO(i, j).E = 0.0
                    GobanEstesoIO(i, j).Pn = 0.0
                    GobanEstesoIO(i, j).RH = New PointF(0.0F, 0.0F)
                Next
            Next
            ' (-1,-1) fails the range check in H2CercaGoban if no grid is built.
            GobanEstIndIO = New Point(-1, -1)

            Exit Sub
        End If

        ' Shared board size: DG counts lines, DG1 is the last line index.
        DG = DimG + 1
        DG1 = DimG

        ' Copia delle rette nel goban esteso

        B = Verticali.GetUpperBound(0)
        ' Column 0 always receives the family not chosen as Orizzontale, column 1 the chosen one.
        ' Orizzontali has one slot fewer than Verticali, so its column's last entry keeps the
        ' earlier value, zero after the reset H2CercaGoban does first.
        For i = 0 To B
            If VPoOrizzontale Then
                GobanEstesoIO(i, 0) = Verticali(i)
                If i < B Then
                    GobanEstesoIO(i, 1) = Orizzontali(i)
                End If
            Else
                If i < B Then
                    GobanEstesoIO(i, 0) = Orizzontali(i)
                End If
                GobanEstesoIO(i, 1) = Verticali(i)
            End If
        Next
        ' Fine Copia delle rette

        ' Ricopia gli indici Minimi negli indici di GobanEsteso

        If VPoOrizzontale Then
            ' X is the window start in column 0's family, Y in column 1's.
            GobanEstIndIO = New Point(NormaMin(VPr).Indice, NormaMin(VPo).Indice)
        Else
            GobanEstIndIO = New Point(NormaMin(VPo).Indice, NormaMin(VPr).Indice)
        End If

        ' Verifica dell'ordine delle rette della prima colonna del goban esteso

        If GobanEstesoIO((B \ 2), 0).RH.X < 0.0 Then
            ' A trailing all-zero entry, the one Orizzontali could not fill, is left out of the
            ' reversal.
            If GobanEstesoIO(B, 0).RH = New PointF(0.0F, 0.0F) Then
                B = B - 1
            End If
            ' Reverses column 0 when its middle line has negative rho, giving a consistent
            ' direction of increasing index.
            For j = 0 To (B - 1) \ 2
                Dim cc As RettaHS = GobanEstesoIO(j, 0)

                GobanEstesoIO(j, 0) = GobanEstesoIO(B - j, 0)
                GobanEstesoIO(B - j, 0) = cc
            Next
            GobanEstIndIO.X = B - GobanEstIndIO.X - DimG
        End If
    End Sub

End Class
