' Resets the form for a new session, lets the user drag a board corner to recalibrate, and
' classifies which intersections of the current frame now hold a new stone. It also rebuilds the
' per-move board positions and the move list, and shortens text to fit a pixel width. ResetGlobale
' allocates the Partita arrays (one board layer per move, up to index 1000), which RicercaPietra
' and RicostruzionePosizioneELista then index by move number. RicercaPietra fills the shared
' Funzione table and the Incrocio slots. RicostruzionePosizioneELista finishes by calling
' RicostruzioneLista, which in turn calls RicoloraLista, so the list text is always rewritten
' before it is recoloured.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Returns the form to its startup state: it re-enables the handicap and rules controls, drops
    ''' all frame, grid and game state, and sets Status to S_Start. The video recording is closed
    ''' before lstMosse is cleared, because the row count decides whether it is kept.
    ''' </summary>
    Private Sub ResetGlobale()
        lblHandicap.Enabled = True
        cboHandicap.Enabled = True
        lblRegole.Enabled = True
        cboRegoleV.Enabled = True
        cboRotazione.Enabled = True
        Text = "VideoKifu by Luca Ferrante & Paolo Galli"
        BarraDiStato(D("Data entry and initialisations.", -1), False, False)
        ' The game's recording is kept when it holds a move, so the list is cleared after.
        TerminaSalvataggioVideo(lstMosse.Rows.Count < 2)
        lstMosse.Rows.Clear()
        ResetTimeMachine()
        CaricatoVK = False
        OldFrame = -1
        Numero = 0
        DG = -1
        DG1 = -1
        Fase = F_RiconoscimentoGriglia
        Analisi = A_NessunaSorgente
        chkDisableTracking.Checked = False
        Griglia.Dimensione = -1
        Griglia.OK = 0
        ' Holds the four corner vertices, indices 0 to 3, that Ricalibra later picks from with Mod
        ' 4.
        Griglia.Vertice = New Point(3) {}
        GrigliaAsyncStabile = 0
        H = HandicapNew()
        FileAttuale = Nothing
        ' Every per-move array has bounds 0 to 1000, so 1001 moves fit;
        ' RicostruzionePosizioneELista caps its loop at 999 so that it can still write layer n +
        ' 1.
        Partita.Avvisi = New Integer(1000) {}
        Partita.Fotogramma = New Integer(1000) {}
        Partita.Mossa = New Point(1000) {}
        ' Indexed as (x, y, move) on a 19x19 board, with 1 for black, -1 for white and 0 for
        ' empty, as the labels in RicercaPietra state.
        Partita.Posizione = New Integer(18, 18, 1000) {}
        Partita.SpaziHT = New Integer(18, 3, 1000) {}
        Partita.Vertici = New Point(1, 1, 1000) {}
        Popup.AttesoSecondoClick = False
        Popup.CoordinatePietra = Passo
        Popup.IndicePrimaMossa = -1
        Popup.RipartireDaPausa = False
        PdV7D = New Point7D
        ' Clears the screen coordinates and sizes of all 19x19 intersections, whatever the current
        ' board size is.
        For X = 0 To 18
            For Y = 0 To 18
                Goban(X, Y) = New Point(0, 0)
                SG(X, Y) = New Size(0, 0)
            Next Y
        Next X
        PosN = "S"
        VKTV.GameID = ""
        OGSReset(True)
        SpaziaturaHT = False
        lblToolTip.Tag = ""
        Manuale = False
        EvitareAMR = False
        EffettuataCalibrazioneManuale = False
        cmdElabora.ImageKey = "cmdPlay.png"
        cmdGriglia.Enabled = False
        cmdArresta.Enabled = False
        Semaforo = 1
        Status = S_Start
    End Sub

    ''' <summary>
    ''' Empties the 12 undo snapshots (indices 0 to 11) and sets the write index back to the first
    ''' slot.
    ''' </summary>
    Private Sub ResetTimeMachine()
        ReDim TimeMachine(11)
        TMindex = 0
        For Indice = 0 To 11
            TimeMachine(Indice) = Nothing
        Next Indice
    End Sub

    ''' <summary>
    ''' Moves the board corner nearest to the click to the point P, then recomputes the grid,
    ''' refines it against FrameBN and redraws it. The grid must be recomputed before refining and
    ''' drawing, because both work from the updated Goban.
    ''' </summary>
    Private Sub Ricalibra(P As Point)
        Dim K As Integer
        Dim Z(2) As Point

        ' Z gets the other three corners in cyclic order; for example, K = 3 gives the vertices 0,
        ' 1 and 2, so Z(1) is the corner opposite the moved one.
        K = VerticeVicino(P)
        For E = 0 To 2
            Z(E) = VerticeGobanDaInteger((K + E + 1) Mod 4)
        Next E

        ' The move is rejected unless Semipiano gives opposite signs for P and Z(1) against the
        ' line Z(0)–Z(2), and for Z(0) and Z(2) against the line Z(1)–P. In other words, the two
        ' diagonals of the new quadrilateral must cross. A zero product also rejects the move.
        If Semipiano(Z(0), Z(2), P) * Semipiano(Z(0), Z(2), Z(1)) >= 0 Or Semipiano(Z(1), P, Z(0)) * Semipiano(Z(1), P, Z(2)) >= 0 Then
            Exit Sub
        End If

        ' The corner's grid coordinate comes from VerticePointDaInteger, while its screen point is
        ' replaced by P.
        Goban(VerticePointDaInteger(K).X, VerticePointDaInteger(K).Y) = P
        CalcolaGrigliaDaVertici(Goban, False, True)
        H2Raffinamento(Goban, FrameBN, False)
        DisegnaGrigliaCalibrazione(True, True)
    End Sub

    ''' <summary>
    ''' Finds up to two white candidates (slots 1 and 3) and two black candidates (slots 2 and 4)
    ''' among the points that were empty in the previous position. Each point is ranked by its
    ''' colour-feature distance to the average white, black and empty point, and each candidate is
    ''' confirmed by a Hough value. It returns the count Conta followed by four "-XX-YY" pairs,
    ''' where 99 marks an empty slot.
    ''' </summary>
    Private Function RicercaPietra() As String
        Dim Esito As String
        Dim X As Integer
        Dim Y As Integer
        Dim a As Integer

        Dim S1 As Double
        Dim S2 As Double
        Dim h As Double
        Dim O As Double
        Dim R As Double

        Dim l As Double
        Dim m As Double
        Dim L0 As Double

        Dim N As Integer
        Dim Conta As Integer
        Dim ContaPrima As Integer

        Dim Lum1 As Double
        Dim Lum3 As Double
        Dim U As Double
        Dim HL As Double
        Dim Hough As Double

        Dim SumBH As Double
        Dim SumBL As Double
        Dim SumBO As Double
        Dim SumBC As Double
        Dim SumBS As Double

        Dim SumNH As Double
        Dim SumNL As Double
        Dim SumNO As Double
        Dim SumNC As Double
        Dim SumNS As Double

        Dim SumVH As Double
        Dim SumVL As Double
        Dim SumVO As Double
        Dim SumVC As Double
        Dim SumVS As Double

        Dim ValoriBianco As Integer
        Dim ValoriNero As Integer
        Dim ValoriVuoti As Integer

        Dim VbH As Double
        Dim VbO As Double
        Dim VbL As Double
        Dim VbC As Double

        Dim VnH As Double
        Dim VnO As Double
        Dim VnL As Double
        Dim VnC As Double

        Dim VvH As Double
        Dim VvO As Double
        Dim VvL As Double
        Dim VvC As Double

        Dim DecB As Integer
        Dim DecN As Integer

        Dim F(4) As Double
        Dim S(4) As Integer
        Dim Soglie(4) As Double
        Dim V(4) As Double
        Dim IV(4) As IndiceValore

        For X = 1 To 4
            F(X) = 0
            S(X) = 0
            Soglie(X) = 0
            V(X) = 0
            IV(X).Indice = 0
            IV(X).Valore = 0
        Next X

        Dim IndFunz As Integer = 1

        SumBH = 0
        SumBL = 0
        SumBO = 0
        SumBC = 0
        SumBS = 0
        ValoriBianco = 0

        SumNH = 0
        SumNL = 0
        SumNO = 0
        SumNC = 0
        SumNS = 0
        ValoriNero = 0

        SumVH = 0
        SumVL = 0
        SumVO = 0
        SumVC = 0
        SumVS = 0
        ValoriVuoti = 0

        ' Builds one Funzione column per intersection, starting at index 1. Rows 0 and 1 hold the
        ' coordinates, rows 2 to 6 hold the features, and row 7 holds the previous position. The
        ' sums group the features by that previous state.
        For X = 0 To DG1
            For Y = 0 To DG1
                Dim Dati() As Double = AnalizzaIncrocio(Goban(X, Y), FileAttuale, FileHLS, Partita.Posizione(X, Y, Numero), X, Y)
                S1 = Dati(1)
                S2 = Dati(2)
                h = Dati(3)
                O = Dati(4)
                R = Dati(5)
                Funzione(0, IndFunz) = X
                Funzione(1, IndFunz) = Y
                ' Edge points get h multiplied by 4/3, and corners are also on an edge, so they
                ' get 4/3 × 3/2 = 2 in all.
                If X = 0 Or X = DG1 Or Y = 0 Or Y = DG1 Then
                    h = h * 4 / 3
                End If
                If X = 0 And Y = 0 Or X = 0 And Y = DG1 Or X = DG1 And Y = 0 Or X = DG1 And Y = DG1 Then
                    h = h * 3 / 2
                End If
                Funzione(2, IndFunz) = h '           'Crominanza Pietra
                Funzione(3, IndFunz) = S1 '           'Luminosità Pietra
                Funzione(4, IndFunz) = S2 * 3 '      'Tinta Pietra
                Funzione(5, IndFunz) = O '           'Opacità Pietra
                Funzione(6, IndFunz) = R '           'Saturazione Pietra
                ' On the first move there is no earlier layer, so every point counts as empty.
                If Numero > 0 Then
                    Funzione(7, IndFunz) = Partita.Posizione(X, Y, Numero - 1) 'Forzatura (1: Nero; 0: Vuoto; -1: Bianco)
                Else
                    Funzione(7, IndFunz) = 0
                End If
                Select Case Funzione(7, IndFunz)
                    Case 0
                        SumVH = SumVH + Funzione(2, IndFunz)
                        SumVO = SumVO + Funzione(3, IndFunz)
                        SumVL = SumVL + Funzione(4, IndFunz)
                        SumVC = SumVC + Funzione(5, IndFunz)
                        SumVS = SumVS + Funzione(6, IndFunz)
                        ValoriVuoti = ValoriVuoti + 1
                    Case 1
                        SumNH = SumNH + Funzione(2, IndFunz)
                        SumNO = SumNO + Funzione(3, IndFunz)
                        SumNL = SumNL + Funzione(4, IndFunz)
                        SumNC = SumNC + Funzione(5, IndFunz)
                        SumNS = SumNS + Funzione(6, IndFunz)
                        ValoriNero = ValoriNero + 1
                    Case -1
                        SumBH = SumBH + Funzione(2, IndFunz)
                        SumBO = SumBO + Funzione(3, IndFunz)
                        SumBL = SumBL + Funzione(4, IndFunz)
                        SumBC = SumBC + Funzione(5, IndFunz)
                        SumBS = SumBS + Funzione(6, IndFunz)
                        ValoriBianco = ValoriBianco + 1
                End Select
                IndFunz = IndFunz + 1
            Next Y
        Next X

        ' Rescales h so that the average over empty points becomes 128. For example, an
        ' empty-point mean of 64 gives HL = 0.5, and every h is doubled. On a grey board
        ' (GobanGrigio) no scaling is done.
        HL = SumVH / ValoriVuoti / 128
        If GobanGrigio Then
            HL = 1
        End If
        For X = 1 To DG * DG
            Funzione(2, X) = Funzione(2, X) / HL
        Next X
        SumVH = SumVH / HL
        SumBH = SumBH / HL
        SumNH = SumNH / HL

        NB = ValoriBianco
        NN = ValoriNero
        ' When no stone of a colour exists yet, the means from the previous call are used, and the
        ' next lines store the current means for the call after this one.
        If ValoriBianco = 0 Then
            SumBH = OldMediaBH
            SumBL = OldMediaBL
            SumBO = OldMediaBO
            SumBC = OldMediaBC
            SumBS = OldMediaBS
        Else
            SumBH = SumBH / ValoriBianco
            SumBL = SumBL / ValoriBianco
            SumBO = SumBO / ValoriBianco
            SumBC = SumBC / ValoriBianco
            SumBS = SumBS / ValoriBianco
        End If
        If ValoriNero = 0 Then
            SumNH = OldMediaNH
            SumNL = OldMediaNL
            SumNO = OldMediaNO
            SumNC = OldMediaNC
            SumNS = OldMediaNS
        Else
            SumNH = SumNH / ValoriNero
            SumNL = SumNL / ValoriNero
            SumNO = SumNO / ValoriNero
            SumNC = SumNC / ValoriNero
            SumNS = SumNS / ValoriNero
        End If
        SumVH = SumVH / ValoriVuoti
        SumVL = SumVL / ValoriVuoti
        SumVO = SumVO / ValoriVuoti
        SumVC = SumVC / ValoriVuoti
        SumVS = SumVS / ValoriVuoti
        OldMediaBH = SumBH
        OldMediaBL = SumBL
        OldMediaBO = SumBO
        OldMediaBC = SumBC
        OldMediaBS = SumBS
        OldMediaNH = SumNH
        OldMediaNL = SumNL
        OldMediaNO = SumNO
        OldMediaNC = SumNC
        OldMediaNS = SumNS

        ' Rows 8, 9 and 10 hold the Euclidean distance of each point to the white, black and empty
        ' means. Only the four features in rows 2 to 5 are used, so the S sums play no part in
        ' this distance.
        N = DG * DG
        MediaL = 0
        For X = 1 To N
            VbH = Funzione(2, X) - SumBH
            VnH = Funzione(2, X) - SumNH
            VvH = Funzione(2, X) - SumVH
            VbO = Funzione(3, X) - SumBO
            VnO = Funzione(3, X) - SumNO
            VvO = Funzione(3, X) - SumVO
            VbL = Funzione(4, X) - SumBL
            VnL = Funzione(4, X) - SumNL
            VvL = Funzione(4, X) - SumVL
            VbC = Funzione(5, X) - SumBC
            VnC = Funzione(5, X) - SumNC
            VvC = Funzione(5, X) - SumVC
            Funzione(8, X) = Math.Sqrt(VbH * VbH + VbO * VbO + VbL * VbL + VbC * VbC)
            Funzione(9, X) = Math.Sqrt(VnH * VnH + VnO * VnO + VnL * VnL + VnC * VnC)
            Funzione(10, X) = Math.Sqrt(VvH * VvH + VvO * VvO + VvL * VvL + VvC * VvC)
            Funzione(11, X) = Funzione(8, X) / Funzione(10, X)
            Funzione(12, X) = Funzione(9, X) / Funzione(10, X)
            ' All occupied points are set to -1 so that the row-7 sort separates them from the
            ' empty ones as one group. X = ValoriBianco + ValoriNero + 1 is then used as the first
            ' previously empty point; for example, 10 white and 11 black stones give X = 22.
            If Funzione(7, X) = 1 Then
                Funzione(7, X) = -1
            End If
            MediaL = MediaL + Funzione(3, X)
        Next X
        MediaL = MediaL / N
        DecB = 0
        DecN = 0

        QuickSortF(Funzione, 7, 1)

        Conta = 0
        Incrocio(1) = New Point(99, 99)
        Lum1 = 0
        Incrocio(2) = New Point(99, 99)
        Incrocio(3) = New Point(99, 99)
        Lum3 = 0
        Incrocio(4) = New Point(99, 99)
        X = ValoriBianco + ValoriNero + 1
        QuickSortF(Funzione, 8, X)

        l = 0
        TotBianco = 0
        ' The sum of the gaps telescopes to Funzione(8, X+17) − Funzione(8, X+1), so l is the
        ' average step between ranks X+1 and X+17. TotBianco is the mean distance over ranks X+1
        ' to X+16.
        For a = 1 To 16
            l = l + Funzione(8, X + a + 1) - Funzione(8, X + a)
            TotBianco = TotBianco + Funzione(8, X + a)
        Next a
        l = l / 16
        TotBianco = TotBianco / 16
        Skip(1) = False
        ' Each of the three score terms is capped at P = 10, so L0 is at most 30. In the first and
        ' third terms, P/30 is 1/3 and P*1.2 is 12. A distance ratio of 0.5 scores 10 − (0.5 −
        ' 1/3) × 12 = 8. A jump to the next rank of 15·l scores 10/3 + 15 × 4/9 = 10.
        Const P = 10
        'Cerchio --> C' 
        L0 = Math.Min(P, P - (Funzione(8, X) / TotBianco - P / 30) * P * 1.2)
        'Salto --> C-C' 
        L0 = L0 + Math.Min(P, P / 3 + (Funzione(8, X + 1) - Funzione(8, X)) / l * 4 / 9)
        'Area --> C'' 
        L0 = L0 + Math.Min(P, P - (Funzione(8, X) / Funzione(10, X) - P / 30) * P * 1.2)
        ' A score of at least 23 makes the point a candidate. A score of 28 or more sets Skip,
        ' which later lowers the Hough threshold for that slot.
        If L0 >= 23 Then
            Incrocio(1).X = CInt(Funzione(0, X))
            Incrocio(1).Y = CInt(Funzione(1, X))
            Lum1 = Funzione(3, X)
        End If
        If L0 >= 28 Then
            Skip(1) = True
        End If

        ' Valori is a snapshot of the statistics. At this first fill, m has not been computed yet,
        ' and TotNero still holds its value from the previous call. The snapshot is rewritten
        ' after the black search.
        Valori(1) = Funzione(2, X)
        Valori(2) = SumBH
        Valori(3) = SumBL
        Valori(4) = SumBO
        Valori(5) = SumBC
        Valori(6) = SumNH
        Valori(7) = SumNL
        Valori(8) = SumNO
        Valori(9) = SumNC
        Valori(10) = SumVH
        Valori(11) = SumVL
        Valori(12) = SumVO
        Valori(13) = SumVC
        Valori(14) = l
        Valori(15) = TotBianco
        Valori(16) = m
        Valori(17) = TotNero
        Valori(18) = Funzione(8, X + 1)
        Valori(19) = Funzione(9, X + 1)

        'ricerca deflazionata del punto decentrato
        If Incrocio(1).X = 99 AndAlso L0 >= 18 Then
            ' A near-miss score (18 to 22) gets a second chance through CercaDecentrata, called
            ' here with the white colour value -1. Any non-zero result accepts the top-ranked
            ' point.
            DecB = CercaDecentrata(CInt(Funzione(0, X)), CInt(Funzione(1, X)), -1)
            If DecB <> 0 Then
                Incrocio(1).X = CInt(Funzione(0, X))
                Incrocio(1).Y = CInt(Funzione(1, X))
            End If
        End If

        F(1) = L0
        S(1) = DecB
        ' The candidate is dropped when it lies closer to the black mean than to the white mean.
        If Funzione(9, X) < Funzione(8, X) Then
            Incrocio(1).X = 99
        End If

        ' Slides both windows one rank on: the first gap and rank X+1 are removed, and the gap to
        ' X+18 and rank X+17 are added. The second candidate, at X+1, is then scored against the
        ' ranks after it.
        l = (l * 16 - (Funzione(8, X + 2) - Funzione(8, X + 1)) + (Funzione(8, X + 18) - Funzione(8, X + 17))) / 16
        TotBianco = (TotBianco * 16 - Funzione(8, X + 1) + Funzione(8, X + 17)) / 16
        Skip(3) = False
        'Cerchio --> C'
        L0 = Math.Min(P, P - (Funzione(8, X + 1) / TotBianco - P / 30) * P * 1.2)
        'Salto --> C-C' 
        L0 = L0 + Math.Min(P, P / 3 + (Funzione(8, X + 2) - Funzione(8, X + 1)) / l * 4 / 9)
        'Area --> C''
        L0 = L0 + Math.Min(P, P - (Funzione(8, X + 1) / Funzione(10, X + 1) - P / 30) * P * 1.2)
        ' A second white stone also sets slot 1 to the top-ranked point, even if that point's own
        ' score or colour test had left slot 1 empty.
        If L0 >= 23 Then
            Incrocio(3).X = CInt(Funzione(0, X + 1))
            Incrocio(3).Y = CInt(Funzione(1, X + 1))
            Lum3 = Funzione(3, X + 1)
            Incrocio(1).X = CInt(Funzione(0, X))
            Incrocio(1).Y = CInt(Funzione(1, X))
        End If
        If L0 >= 28 Then
            Skip(3) = True
        End If
        F(3) = L0
        If Funzione(9, X + 1) < Funzione(8, X + 1) Then
            Incrocio(3).X = 99
        End If

        'Reimposto la variabile
        QuickSortF(Funzione, 9, X)

        ' Repeats the window statistics for black after the empty points are re-sorted from X by
        ' their distance to the black mean.
        m = 0
        TotNero = 0
        For a = 1 To 16
            m = m + Funzione(9, X + a + 1) - Funzione(9, X + a)
            TotNero = TotNero + Funzione(9, X + a)
        Next a
        m = m / 16
        TotNero = TotNero / 16
        Skip(2) = False
        'Cerchio --> C' 
        L0 = Math.Min(P, P - (Funzione(9, X) / TotNero - P / 30) * P * 1.2)
        'Salto --> C-C' 
        L0 = L0 + Math.Min(P, P / 3 + (Funzione(9, X + 1) - Funzione(9, X)) / m * 4 / 9)
        'Area --> C'' 
        L0 = L0 + Math.Min(P, P - (Funzione(9, X) / Funzione(10, X) - P / 30) * P * 1.2)
        If L0 >= 23 Then
            Incrocio(2).X = CInt(Funzione(0, X))
            Incrocio(2).Y = CInt(Funzione(1, X))
        End If
        If L0 >= 28 Then
            Skip(2) = True
        End If

        Valori(1) = Funzione(2, X)
        Valori(2) = SumBH
        Valori(3) = SumBL
        Valori(4) = SumBO
        Valori(5) = SumBC
        Valori(6) = SumNH
        Valori(7) = SumNL
        Valori(8) = SumNO
        Valori(9) = SumNC
        Valori(10) = SumVH
        Valori(11) = SumVL
        Valori(12) = SumVO
        Valori(13) = SumVC
        Valori(14) = l
        Valori(15) = TotBianco
        Valori(16) = m
        Valori(17) = TotNero
        Valori(18) = Funzione(8, X + 1)
        Valori(19) = Funzione(9, X + 1)

        'ricerca deflazionata del punto decentrato
        If Incrocio(2).X = 99 AndAlso L0 >= 18 Then
            DecN = CercaDecentrata(CInt(Funzione(0, X)), CInt(Funzione(1, X)), 1)
            If DecN <> 0 Then
                Incrocio(2).X = CInt(Funzione(0, X))
                Incrocio(2).Y = CInt(Funzione(1, X))
            End If
        End If

        F(2) = L0
        S(2) = DecN
        If Funzione(8, X) < Funzione(9, X) Then
            Incrocio(2).X = 99
        End If

        'Reimposto la variabile
        m = (m * 16 - (Funzione(9, X + 2) - Funzione(9, X + 1)) + (Funzione(9, X + 18) - Funzione(9, X + 17))) / 16
        TotNero = (TotNero * 16 - Funzione(9, X + 1) + Funzione(9, X + 17)) / 16
        Skip(4) = False
        'Cerchio --> C'
        L0 = Math.Min(P, P - (Funzione(9, X + 1) / TotNero - P / 30) * P * 1.2)
        'Salto --> C-C'
        L0 = L0 + Math.Min(P, P / 3 + (Funzione(9, X + 2) - Funzione(9, X + 1)) / m * 4 / 9)
        'Area --> C''
        L0 = L0 + Math.Min(P, P - (Funzione(9, X + 1) / Funzione(10, X + 1) - P / 30) * P * 1.2)
        If L0 >= 23 Then
            Incrocio(4).X = CInt(Funzione(0, X + 1))
            Incrocio(4).Y = CInt(Funzione(1, X + 1))
            Incrocio(2).X = CInt(Funzione(0, X))
            Incrocio(2).Y = CInt(Funzione(1, X))
        End If
        If L0 >= 28 Then
            Skip(4) = True
        End If
        ' RaiseFlag is set only when the first white and first black candidates turn out to be the
        ' same point.
        RaiseFlag = False
        F(4) = L0
        If Funzione(8, X + 1) < Funzione(9, X + 1) Then
            Incrocio(4).X = 99
        End If

        ' When a white slot and a black slot hold the same point, the point stays white if its
        ' luminosity is above MediaL, the average over all points, and otherwise stays black.
        If Incrocio(1).X <> 99 Then
            If Incrocio(1).X = Incrocio(2).X And Incrocio(1).Y = Incrocio(2).Y Then
                If Lum1 > MediaL Then
                    Incrocio(2) = New Point(99, 99)
                Else
                    Incrocio(1) = New Point(99, 99)
                End If
                RaiseFlag = True
            End If
        End If
        If Incrocio(1).X <> 99 Then
            If Incrocio(1).X = Incrocio(4).X And Incrocio(1).Y = Incrocio(4).Y Then
                If Lum1 > MediaL Then
                    Incrocio(4) = New Point(99, 99)
                Else
                    Incrocio(1) = New Point(99, 99)
                End If
            End If
        End If

        If Incrocio(3).X <> 99 Then
            If Incrocio(3).X = Incrocio(2).X And Incrocio(3).Y = Incrocio(2).Y Then
                If Lum3 > MediaL Then
                    Incrocio(2) = New Point(99, 99)
                Else
                    Incrocio(3) = New Point(99, 99)
                End If
            End If
        End If

        If Incrocio(3).X <> 99 Then
            If Incrocio(3).X = Incrocio(4).X And Incrocio(3).Y = Incrocio(4).Y Then
                If Lum3 > MediaL Then
                    Incrocio(4) = New Point(99, 99)
                Else
                    Incrocio(3) = New Point(99, 99)
                End If
            End If
        End If

        ' The threshold runs from 4.5 to 5.5. AngoloDiVista is clamped to between 35 and 45, and
        ' each degree above 35 adds 0.1; for example, 40 gives 5.0.
        U = 4.5 + Math.Max(0, Math.Min(10, AngoloDiVista(Incrocio(1)) - 35)) * 0.1 'Soglia dinamica
        If Incrocio(1).X <> 99 Then
            Hough = ValoreHoughQ(CannyQ, Incrocio(1).X, Incrocio(1).Y, 0).Item1
            ' VB's And binds tighter than Or. The point passes with Hough > U, or with Skip set
            ' and Hough above U/2 inside the board, or with Skip set and Hough above 3U/4 on the
            ' edge.
            If Hough > U Or Skip(1) And Not Bordo(Incrocio(1)) And Hough > U / 2 Or Skip(1) And Bordo(Incrocio(1)) And Hough > 3 * U / 4 Then
                Conta = Conta + 1
            End If
        End If
        If Not Incrocio(1).X = 99 And Conta = 0 Then
            Incrocio(1) = New Point(99, 99)
        End If
        Soglie(1) = U
        V(1) = Hough

        U = 4.5 + Math.Max(0, Math.Min(10, AngoloDiVista(Incrocio(3)) - 35)) * 0.1 'Soglia dinamica
        If Incrocio(3).X <> 99 Then
            Hough = ValoreHoughQ(CannyQ, Incrocio(3).X, Incrocio(3).Y, 0).Item1
            If Hough > U Or Skip(3) And Not Bordo(Incrocio(3)) And Hough > U / 2 Or Skip(3) And Bordo(Incrocio(3)) And Hough > 3 * U / 4 Then
                Conta = Conta + 1
            Else
                Incrocio(3) = New Point(99, 99)
            End If
        End If
        ' A second white stone counts only when the first white stone was confirmed; otherwise it
        ' is cleared and taken off Conta.
        If Not Incrocio(3).X = 99 And Incrocio(1).X = 99 Then
            Incrocio(3) = New Point(99, 99)
            Conta = Conta - 1
        End If
        Soglie(3) = U
        V(3) = Hough

        U = 4.5 + Math.Max(0, Math.Min(10, AngoloDiVista(Incrocio(2)) - 35)) * 0.1 'Soglia dinamica
        ContaPrima = Conta
        If Incrocio(2).X <> 99 Then
            Hough = ValoreHoughQ(CannyQ, Incrocio(2).X, Incrocio(2).Y, 0).Item1
            If Hough > U Or Skip(2) And Not Bordo(Incrocio(2)) And Hough > U / 2 Or Skip(2) And Bordo(Incrocio(2)) And Hough > 3 * U / 4 Then
                Conta = Conta + 1
            End If
        End If
        If Not Incrocio(2).X = 99 And Conta = ContaPrima Then
            Incrocio(2) = New Point(99, 99)
        End If
        Soglie(2) = U
        V(2) = Hough

        U = 4.5 + Math.Max(0, Math.Min(10, AngoloDiVista(Incrocio(4)) - 35)) * 0.1 'Soglia dinamica
        If Incrocio(4).X <> 99 Then
            Hough = ValoreHoughQ(CannyQ, Incrocio(4).X, Incrocio(4).Y, 0).Item1
            If Hough > U Or Skip(4) And Not Bordo(Incrocio(4)) And Hough > U / 2 Or Skip(4) And Bordo(Incrocio(4)) And Hough > 3 * U / 4 Then
                Conta = Conta + 1
            Else
                Incrocio(4) = New Point(99, 99)
            End If
        End If
        If Not Incrocio(4).X = 99 And Incrocio(2).X = 99 Then
            Incrocio(4) = New Point(99, 99)
            Conta = Conta - 1
        End If
        Soglie(4) = U
        V(4) = Hough

        'Caso all-In
        If Conta = 1 And Not Incrocio(2).X = 99 And ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Then
            ' A single confirmed stone becomes 5 when its colour is the opposite of the colour
            ' ColoreMossa gives for list row Rows.Count − 1.
            Conta = 5
        End If
        If Conta = 1 And Not Incrocio(1).X = 99 And ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("B", -1) Then
            Conta = 5
        End If

        'Caso Ko
        If Conta = 2 And (Not Incrocio(1).X = 99 And Not Incrocio(3).X = 99 And ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("W", -1) Or Not Incrocio(2).X = 99 And Not Incrocio(4).X = 99 And ColoreMossa(NumeroMossa(lstMosse.Rows.Count - 1)) = D("B", -1)) Then
            ' Two stones of one colour become 6 when that colour is the opposite of the last
            ' listed colour. A same-colour pair in any other case is rejected as 0, while a pair
            ' of one white and one black stone stays at 2.
            Conta = 6
        ElseIf Conta = 2 And (Not Incrocio(1).X = 99 And Not Incrocio(3).X = 99 Or Not Incrocio(2).X = 99 And Not Incrocio(4).X = 99) Then
            Conta = 0
        End If

        ' For example, one stone at (3, 15) in slot 1 gives "1-03-15-99-99-99-99-99-99".
        Esito = Format(Conta, "")
        For X = 1 To 4
            Esito &= "-" & Format(Incrocio(X).X, "00") & "-" & Format(Incrocio(X).Y, "00")
        Next X
        RicercaPietra = Esito
    End Function

    ''' <summary>
    ''' Colours the number and move columns of every row except the last one, with the colours
    ''' ColoriCella picks for that row.
    ''' </summary>
    Private Sub RicoloraLista(Optional IgnoraSelezione As Boolean = False)
        For X As Integer = 0 To lstMosse.Rows.Count - 2
            Dim Z As StileCella = ColoriCella(X, IgnoraSelezione)
            lstMosse(0, X).Style.BackColor = Z.Sfondo
            lstMosse(0, X).Style.ForeColor = Z.Testo
            lstMosse(1, X).Style.BackColor = Z.Sfondo
            lstMosse(1, X).Style.ForeColor = Z.Testo
        Next X
    End Sub

    ''' <summary>
    ''' Rewrites each row's number and coordinates from NumeroMossa and Partita.Mossa, then
    ''' recolours the list.
    ''' </summary>
    Public Sub RicostruzioneLista()
        Dim Colonna0 As String
        Dim M As Integer
        For I As Integer = 0 To lstMosse.Rows.Count - 2
            M = NumeroMossa(I)
            If M > 0 Then
                ' For example, move 7 shows as "  007."; rows whose move number is 0 or less get
                ' no number.
                Colonna0 = Format(M, "  000") & "."
            Else
                Colonna0 = ""
            End If
            ' Cells are written only when their text differs, so unchanged rows are not assigned
            ' again.
            If CStr(lstMosse(0, I).Value) <> Colonna0 Then
                lstMosse(0, I).Value = Colonna0
            End If
            Colonna0 = " " & XY2Go(Partita.Mossa(I).X, Partita.Mossa(I).Y, M)
            If CStr(lstMosse(1, I).Value) <> Colonna0 Then
                lstMosse(1, I).Value = Colonna0
            End If
        Next I
        RicoloraLista(False)
    End Sub

    ''' <summary>
    ''' Rebuilds every board layer by replaying the move list from an empty board, then reloads the
    ''' frame and redraws the board, the mini board and the list. Nothing happens unless
    ''' CheckSintassiLista accepts the list.
    ''' </summary>
    Private Sub RicostruzionePosizioneELista(Reset As Boolean)
        If CheckSintassiLista() = False Then
            Exit Sub
        End If
        Partita.Posizione = New Integer(18, 18, 1000) {}
        ' The cap at 999 keeps the copy into layer MossaCorrente + 1 within the 0 to 1000 bounds.
        For MossaCorrente As Integer = 0 To Math.Min(lstMosse.Rows.Count - 2, 999)
            If Partita.Mossa(MossaCorrente) <> Passo Then
                If ColoreMossa(NumeroMossa(MossaCorrente)) = D("W", -1) Then
                    Partita.Posizione(Partita.Mossa(MossaCorrente).X, Partita.Mossa(MossaCorrente).Y, MossaCorrente) = -1
                Else
                    Partita.Posizione(Partita.Mossa(MossaCorrente).X, Partita.Mossa(MossaCorrente).Y, MossaCorrente) = 1
                End If
                ' Any non-zero capture result is ORed into that move's flags in Avvisi, so earlier
                ' flags are kept.
                Dim catture As Integer = CheckCatture(Partita.Mossa(MossaCorrente).X, Partita.Mossa(MossaCorrente).Y, MossaCorrente)
                If catture > 0 Then
                    Partita.Avvisi(MossaCorrente) = Partita.Avvisi(MossaCorrente) Or catture
                End If
            End If
            ' The copy runs after the capture check, so the next layer starts from this layer as
            ' the check left it; pass moves are copied unchanged.
            CopiaPosizione(MossaCorrente, MossaCorrente + 1)
        Next MossaCorrente
        Numero = lstMosse.Rows.Count - 1
        ' Only a failed frame reload gives a beep; with Reset false, the current FileAttuale is
        ' drawn as it is.
        If Reset AndAlso Not LoadFrame(OldFrame - 1) Then Beep()
        picFrame.Image = FileAttuale.ToBitmap
        If picEquazione.Visible Then
            picEquazione.Visible = False
        End If
        DisegnaDecorazioniGoban(True, True, FontStyle.Bold, -1, False)
        DisegnaMiniGoban(Numero, -1, -1, True)
        RicostruzioneLista()
    End Sub

    ''' <summary>
    ''' Fits Testo into Pixel pixels in font f. Text that is too wide is cut and ends with "...".
    ''' Text that fits can be padded with underscores up to the width, when AddToFill is set.
    ''' </summary>
    Public Shared Function Ridimensiona(Testo As String, ByRef f As Font, Pixel As Integer, Optional AddToFill As Boolean = True) As String
        Dim W As String
        ' Empty text or a width of zero or less gives an empty string.
        If String.IsNullOrEmpty(Testo) Or Pixel <= 0 Then
            Ridimensiona = ""
        Else
            If TextRenderer.MeasureText(Testo, f).Width <= Pixel Then
                W = Testo
                'Ingrandisco caso mai ci fosse più spazio disponibile
                If AddToFill Then
                    ' Stops at the first width over Pixel, then takes that last underscore off.
                    Do While TextRenderer.MeasureText(W, f).Width <= Pixel
                        W = W & "_"
                    Loop
                    W = Strings.Left(W, Len(W) - 1)
                End If
            Else
                'Aggiungo i puntini di sospensione e poi elimino qualche carattere finchè non trovo lo spazio necessario per le scritte
                W = Strings.Left(Testo, Len(Testo) - 1) & "..."
                Do While TextRenderer.MeasureText(W, f).Width > Pixel And W <> "..."
                    ' Each pass removes the three dots plus one more character and then adds the
                    ' dots back. For example, "Abcdef" becomes "Abcde...", then "Abcd...", and so
                    ' on down to "..." at the shortest.
                    W = Strings.Left(W, Len(W) - 4) & "..."
                Loop
            End If
            Ridimensiona = W
        End If
    End Function

    ''' <summary>
    ''' Clears the mini-board overlay, tooltip and zoom state, and redraws the mini board at the
    ''' move stored in picStones.Tag.
    ''' </summary>
    Private Sub RipristinaMiniGoban()
        picFrame.Cursor = Cursors.Default
        picStones.Image = New Bitmap(287, 287)
        fraPartita.Tag = Nothing
        lblToolTip.Tag = ""
        EliminaToolTip()
        ' Val gives 0 for a tag that is not numeric, and Math.Max keeps the move index from going
        ' below zero.
        DisegnaMiniGoban(Math.Max(0, CInt(Val(picStones.Tag))), -1, -1, True)
        UltimoZoom = New Point(-1, -1)
    End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
