' Renders the current game as a printable record image and writes plain text files. SaveKifu reads
' the pre-placed stones and the move sequence from Lista2SGFRuotato and sorts each move into one
' of three groups: first stone on a point, repeat play on an occupied point, or pass. It sizes a
' bitmap so the board, a repetitions list, a passes list and a header band of game details all
' fit. It shows the bitmap in picFrame, pads it with white columns through Emgu CV to the width in
' cboLarghezza.Tag, saves it as a PNG and returns that path or an empty string. SaveTesto
' separately appends to or creates a text file with an optional first header line.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Dichiarazioni "
    'Pannello
#End Region

#Region " Elementi in Grafica "
#End Region

#Region " Riproduzione "
#End Region

    ''' <summary>
    ''' The steps run in a fixed order. Marks, passes and repetitions are collected first because
    ''' their counts set the bitmap height. The board, the lists and the header band are then drawn
    ''' top to bottom. The bitmap is shown, and only afterwards converted and saved. Every position
    ''' is a multiple of MargineBordo, so changing it scales the whole diagram.
    ''' </summary>
    Private Function SaveKifu() As String
        Dim BoardFont, CoordFont As Font
        Dim BrushLightGrey, BrushGrey As SolidBrush
        Dim PenGrid As Pen
        Dim BrushFont As Brush
        Dim Grafica As Graphics
        Dim KifuBmp As Bitmap
        Dim ListaKifu() As String
        Dim KifuText As String
        Dim KifuLine As String
        Dim MoveCount, Count, X, Y As Integer
        Dim Tratto, A2 As Integer
        Dim C1, NumeroRipetizioni As Integer
        Dim KifuWidth As Integer
        Dim MargineBordo As Single 'Margine superiore e inferiore e laterale
        Dim PosteriorEstremita As Single
        ' Passi has one row per pass, in order of play. Column 0 is the move number, counting
        ' every move. Column 1 is the side: 0 for a ";B[" node and 1 otherwise.
        Dim Passi(0 To 361, 0 To 1) As Integer '361 punti, 2 informazioni:
        'Numero della mossa /
        'Tratto
        Dim Eliminazione(0 To 18, 0 To 18, 0 To 1) As Integer '19x19 intersezioni, 2 informazioni:
        ' Rows are filled from 0 and counted by NumeroRipetizioni. Columns 2 and 3 are copied from
        ' the point's existing Eliminazione mark.
        Dim Ripetizioni(0 To 361, 0 To 3) As Integer  '361 ripetizioni, 4 informazioni:
        'Numero della mossa /
        'Tratto /
        'Numero della mossa evidenziata /
        'Tratto evidenziato
        Dim DoveMettoPunto As String
        Dim LunghezzaKifu As Integer
        Dim AltezzaSpazioPass As Integer
        Dim AltezzaSpazioRipetizioni As Integer
        Dim Raggio As Integer
        Dim GrigliaRientro As Double

        ' ListaKifu(0) holds stones as 4-character groups, later drawn without a move number.
        ' ListaKifu(1) holds the moves as nodes that each start with ';'. Both are parsed below by
        ' fixed character offsets.
        ListaKifu = Lista2SGFRuotato()

        Me.Cursor = Cursors.WaitCursor
        ' Only the status wording changes at 3200 pixels; the same work runs either way.
        If Val(cboLarghezza.Tag) < 3200 Then
            BarraDiStato(D("Creating kifu.", -1), False, False)
        Else
            BarraDiStato(D("Creating kifu. Please wait...", -1), False, False)
        End If

        ' Example: a width of 800 gives MargineBordo = Int(37.2) = 37. Smaller results are raised
        ' to 13.
        LunghezzaKifu = Val(cboLarghezza.Tag)
        MargineBordo = Int(LunghezzaKifu / 21.5)
        If MargineBordo < 13 Then MargineBordo = 13
        'Per assicurarsi di avere un Margine intero (così che il kifu abbia i bordi allineati con la tavola) è necessario usare la funzione Int (che vuole un Single)
        PosteriorEstremita = MargineBordo / 22.5

        'Creazione dell'immagine vuota
        BoardFont = New System.Drawing.Font("Arial", 5 * MargineBordo / 17, System.Drawing.FontStyle.Bold)
        ' Both fonts scale with MargineBordo, so label size follows the grid spacing.
        CoordFont = New System.Drawing.Font("Arial", 25 * MargineBordo / 102, System.Drawing.FontStyle.Bold)

        BrushLightGrey = New SolidBrush(Color.FromArgb(224, 224, 224))
        BrushGrey = New SolidBrush(Color.FromArgb(128, 128, 128))
        ' The pen width is MargineBordo / 22.5, e.g. 37 / 22.5 ≈ 1.64 pixels. The same value sets
        ' the star-point size and the label offsets.
        PenGrid = New Pen(Color.Black, PosteriorEstremita)
        PenGrid.Alignment = Drawing2D.PenAlignment.Center

        ''IMPOSTAZIONE TESTI
        'Background
        If Not String.IsNullOrEmpty(ListaKifu(0)) Then
            ' Each 4-character group has its column letter at offset 2 and its row letter at
            ' offset 3, with 'a' giving 0. The mark (Y - DG1) * DG - X is not positive for rows up
            ' to DG1. The body loop draws only positive marks, so these stones are drawn
            ' separately later, while a nonzero mark makes a later move on that point a
            ' repetition.
            For Count = 1 To Len(ListaKifu(0)) \ 4
                X = AscW(Mid$(ListaKifu(0), (Count - 1) * 4 + 2, 1)) - 97
                Y = AscW(Mid$(ListaKifu(0), (Count - 1) * 4 + 3, 1)) - 97
                Eliminazione(X, Y, 0) = (Y - DG1) * DG - X
                Eliminazione(X, Y, 1) = 0
            Next
        End If
        'Ripetizioni
        MoveCount = 0
        NumeroRipetizioni = 0
        Count = 0
        ' The added ';' makes the last node end like the others. Trace: ";B[dd];W[]" becomes
        ' ";B[dd];W[];" and splits into ";B[dd]" and ";W[]". The leftover lone ";" has no second
        ' ';', so InStr returns 0 and the loop ends.
        KifuText = ListaKifu(1) & ";"
        Do Until String.IsNullOrEmpty(KifuText)
            ' Starting the search at position 2 skips the node's own leading ';' and finds where
            ' the next node begins.
            C1 = InStr(2, KifuText, ";")
            If C1 > 1 Then
                KifuLine = Strings.Left(KifuText, C1 - 1)
                ' The remainder keeps the ';' that opens the next node.
                KifuText = Strings.Right(KifuText, Len(KifuText) - Len(KifuLine))
                ' Any node not starting with ";B[" is counted as side 1.
                If Strings.Left(KifuLine, 3) = ";B[" Then
                    Tratto = 0
                Else
                    Tratto = 1
                End If
                ' A move with empty coordinates is a pass. Passes go to Passi and still
                ' advance MoveCount, so later move numbers count them.
                If Strings.Right(KifuLine, 2) = "[]" Then
                    Passi(Count, 0) = MoveCount + 1
                    Passi(Count, 1) = Tratto
                    Count += 1
                Else
                    ' Characters 4 and 5 are the column and row letters, so ";W[cd]" gives X = 2,
                    ' Y = 3.
                    X = AscW(Mid$(KifuLine, 4, 1)) - 97
                    Y = AscW(Mid$(KifuLine, 5, 1)) - 97
                    'Se c'è già una pietra non è possibile una ripetizione: bisogna cancellare prima
                    If Eliminazione(X, Y, 0) = 0 Then
                        ' Move numbers start at 1, so a positive mark always means a played stone.
                        Eliminazione(X, Y, 0) = MoveCount + 1
                        Eliminazione(X, Y, 1) = Tratto
                    Else
                        ' The point keeps its first mark, so every later move there is paired with
                        ' that first stone, not with an earlier repeat.
                        Ripetizioni(NumeroRipetizioni, 0) = MoveCount + 1
                        Ripetizioni(NumeroRipetizioni, 1) = Tratto
                        Ripetizioni(NumeroRipetizioni, 2) = Eliminazione(X, Y, 0)
                        Ripetizioni(NumeroRipetizioni, 3) = Eliminazione(X, Y, 1)
                        NumeroRipetizioni += 1
                    End If
                End If
            Else
                KifuText = ""
            End If
            MoveCount += 1
        Loop
        ' C1 starts one pixel above the bottom of the board area. Each section's height is added
        ' to it below, so it ends on the bitmap's last row. The repetition limit (DG*DG - 112*DG +
        ' 2127)\24 is 360\24 = 15 when DG is 19, or 10 when there are passes. Up to that many use
        ' 5 fixed columns: 7 entries with MargineBordo 20 take CInt(2.45 * 20) = 49 pixels. More
        ' entries switch to 8 columns sized by font height.
        C1 = MargineBordo * (3 + DG) - 1
        'Altezza dello spazio occupato dalle ripetizioni
        If NumeroRipetizioni <= (DG * DG - 112 * DG + 2127) \ 24 - 5 * Math.Sign(Count) Then
            'Spaziatura fissa tra le ripetizioni su 5 colonne
            AltezzaSpazioRipetizioni = CInt((1.2 + 1.25 * ((NumeroRipetizioni - 1) \ 5)) * MargineBordo) * Math.Sign(NumeroRipetizioni)
        Else
            'Spaziatura variabile tra le ripetizioni su 8 colonne
            AltezzaSpazioRipetizioni = 1.25 * ((NumeroRipetizioni - 1) \ 8 + 1.8 + Math.Sign(Count) / 2) * TextRenderer.MeasureText("0,", BoardFont).Height
        End If
        ' Passes go 14 to a row: 15 passes with MargineBordo 20 take (1.5 + 1.25 * 1) * 20 = 55
        ' pixels. Sign makes the height 0 when there are no passes.
        AltezzaSpazioPass = CInt((1.5 + 1.25 * ((Count - 1) \ 14)) * MargineBordo) * Math.Sign(Count)
        'Larghezza del Kifu
        KifuWidth = Int(21.5 * MargineBordo)
        ' KifuWidth is given the parity of the requested width so the leftover splits into two
        ' equal borders. Example: for 800 with MargineBordo 37, Int(795.5) = 795 becomes 796.
        ' LunghezzaKifu is then reused as the per-side border, (800 - 796) \ 2 = 2.
        If (KifuWidth And 1) <> (LunghezzaKifu And 1) Then KifuWidth += 1
        LunghezzaKifu = (LunghezzaKifu - KifuWidth) \ 2
        ' The height covers the board rows, 4.97 margins for the header band and both list
        ' sections, matching the C1 steps below.
        KifuBmp = New Bitmap(KifuWidth, CInt((3 + DG + 4.97) * MargineBordo + AltezzaSpazioRipetizioni + AltezzaSpazioPass))
        Grafica = Graphics.FromImage(KifuBmp)

        ''BACKGROUND
        'Sfondo (colorato)
        Grafica.Clear(Color.White)
        'Sfondo (abbellimenti)
        'Volano
        Grafica.FillRectangle(BrushLightGrey, CInt((KifuWidth - (1 + 4 * DG) * MargineBordo / 4) / 2), CInt(9 * MargineBordo / 8), CInt((1 + 4 * DG) * MargineBordo / 4), CInt((1 + 4 * DG) * MargineBordo / 4)) 'Volano sfondo
        ''GRIGLIA
        For X = 0 To DG1
            ' Lines start (45 - 2*DG)/4 margins in, which is 1.75 margins when DG is 19, and are
            ' one MargineBordo apart. The stone drawing below uses the same x and y origin
            ' formulas.
            Grafica.DrawLine(PenGrid, (45 - 2 * DG) * MargineBordo / 4 + X * MargineBordo, 7 * MargineBordo / 4, (45 - 2 * DG) * MargineBordo / 4 + X * MargineBordo, 7 * MargineBordo / 4 + DG1 * MargineBordo)
            Grafica.DrawLine(PenGrid, (45 - 2 * DG) * MargineBordo / 4, 7 * MargineBordo / 4 + X * MargineBordo, (45 - 2 * DG) * MargineBordo / 4 + DG1 * MargineBordo, 7 * MargineBordo / 4 + X * MargineBordo)
        Next X 'Giro griglia
        ''ELEMENTI DELLA LAVAGNA
        Raggio = (DG * DG - 12 * DG + 107) \ 40
        ' Raggio is (DG*DG - 12*DG + 107)\40: 6 for 19, 3 for 13, 2 for 9. The two loops visit a
        ' 3x3 pattern of points Raggio apart around the centre, which is 10.75 margins on both
        ' axes when DG is 19.
        For X = -Raggio To Raggio Step Raggio
            For Y = -Raggio To Raggio Step Raggio
                ' The test holds for the four corners and the centre; when DG is 19, all nine
                ' points are drawn.
                If (X = 0) = (Y = 0) Or DG = 19 Then
                    Grafica.FillEllipse(Brushes.Black, (43 + 4 * X) * MargineBordo / 4 - 2 * PosteriorEstremita, (5 + 2 * DG + 4 * Y) * MargineBordo / 4 - 2 * PosteriorEstremita, 4 * PosteriorEstremita, 4 * PosteriorEstremita) 'Stellina
                End If
            Next
        Next
        'Coordinate
        For X = 0 To DG1
            ' Row numbers of nine or less are shifted right by a quarter of PosteriorEstremita.
            ' The side labels count down from DG at the top row.
            If DG - X > 9 Then
                GrigliaRientro = 0
            Else
                GrigliaRientro = PosteriorEstremita / 4
            End If
            ' Coordinate supplies one character per column. Top labels are centred at 0.65 margins
            ' and bottom ones at DG + 1.85 margins, using each glyph's measured width.
            Grafica.DrawString(Mid$(Coordinate, X + 1, 1), BoardFont, Brushes.Black, PosteriorEstremita / 2 + (45 - 2 * DG + 4 * X) * MargineBordo / 4 - (TextRenderer.MeasureText(Mid$(Coordinate, X + 1, 1), BoardFont).Width / 2), 0.65 * MargineBordo - (TextRenderer.MeasureText(Coordinate, BoardFont).Height / 2)) 'Sopra
            Grafica.DrawString(Mid$(Coordinate, X + 1, 1), BoardFont, Brushes.Black, PosteriorEstremita / 2 + (45 - 2 * DG + 4 * X) * MargineBordo / 4 - (TextRenderer.MeasureText(Mid$(Coordinate, X + 1, 1), BoardFont).Width / 2), (1.85 + DG) * MargineBordo - (TextRenderer.MeasureText(Coordinate, BoardFont).Height / 2)) 'Sotto
            Grafica.DrawString(Format((DG - X), ""), BoardFont, Brushes.Black, GrigliaRientro + PosteriorEstremita / 2 + (20.3 - DG) * MargineBordo / 2 - (TextRenderer.MeasureText(Format((DG - X), ""), BoardFont).Width / 2), (1.75 + X) * MargineBordo - (TextRenderer.MeasureText("0123456789", BoardFont).Height / 2)) 'Sx
            Grafica.DrawString(Format((DG - X), ""), BoardFont, Brushes.Black, GrigliaRientro + PosteriorEstremita / 2 + (22.7 + DG) * MargineBordo / 2 - (TextRenderer.MeasureText(Format((DG - X), ""), BoardFont).Width / 2), (1.75 + X) * MargineBordo - (TextRenderer.MeasureText("0123456789", BoardFont).Height / 2)) 'Dx
        Next
        'Pietre al bordo
        If Not String.IsNullOrEmpty(ListaKifu(0)) Then
            ' MoveCount is reused here as a loop index. These stones are passed 0 for both the
            ' side and the number.
            For MoveCount = 1 To Len(ListaKifu(0)) \ 4
                X = AscW(Mid$(ListaKifu(0), (MoveCount - 1) * 4 + 2, 1)) - 97
                Y = AscW(Mid$(ListaKifu(0), (MoveCount - 1) * 4 + 3, 1)) - 97
                DisegnaPietra(Grafica, BoardFont, PenGrid, (45 - 2 * DG) * MargineBordo / 4 + X * MargineBordo, 7 * MargineBordo / 4 + Y * MargineBordo, MargineBordo / 2, 0, 0, PosteriorEstremita)
            Next
        End If
        'Pietre nel corpo
        For X = 0 To DG1
            For Y = 0 To DG1
                ' Only positive marks, i.e. played moves, are drawn here, each with the number and
                ' side of the first stone on that point.
                If Eliminazione(X, Y, 0) > 0 Then DisegnaPietra(Grafica, BoardFont, PenGrid, (45 - 2 * DG) * MargineBordo / 4 + X * MargineBordo, 7 * MargineBordo / 4 + Y * MargineBordo, MargineBordo / 2, Eliminazione(X, Y, 1), Eliminazione(X, Y, 0), PosteriorEstremita)
            Next
        Next
        'Ripetizioni
        If NumeroRipetizioni > 0 Then
            ' Rows are placed upward from the section's bottom edge at C1. The same test as in the
            ' height calculation picks the layout, so the two stay in step.
            C1 = C1 + AltezzaSpazioRipetizioni
            If NumeroRipetizioni <= (DG * DG - 112 * DG + 2127) \ 24 - 5 * Math.Sign(Count) Then
                Grafica.DrawString(D("Repetitions:", -1), BoardFont, Brushes.Black, 33 * MargineBordo / 32, C1 - ((0.5 + 1.25 * ((NumeroRipetizioni - 1) \ 5)) * MargineBordo) - TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Height)
                For X = 0 To NumeroRipetizioni - 1
                    ' Each entry spans 3.5 margins, shifted right past the label's width. The new
                    ' move's stone sits at 1.949, the arrow at 2.749 and the earlier stone it
                    ' landed on at 3.549 margins.
                    DisegnaPietra(Grafica, BoardFont, PenGrid, (1.94921875 + (X Mod 5) * 3.5) * MargineBordo + TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Width, C1 - ((0.5 + 1.25 * ((NumeroRipetizioni - 1) \ 5)) * MargineBordo) + 1.25 * (X \ 5) * MargineBordo - (TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Height / 2), MargineBordo / 2, Ripetizioni(X, 1), Ripetizioni(X, 0), PosteriorEstremita)
                    DisegnaPietra(Grafica, BoardFont, PenGrid, (3.54921875 + (X Mod 5) * 3.5) * MargineBordo + TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Width, C1 - ((0.5 + 1.25 * ((NumeroRipetizioni - 1) \ 5)) * MargineBordo) + 1.25 * (X \ 5) * MargineBordo - (TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Height / 2), MargineBordo / 2, Ripetizioni(X, 3), Ripetizioni(X, 2), PosteriorEstremita)
                    DisegnaFrecciaKifu(Grafica, BoardFont, (2.74921875 + (X Mod 5) * 3.5) * MargineBordo + TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Width, C1 - ((0.5 + 1.25 * ((NumeroRipetizioni - 1) \ 5)) * MargineBordo) + 1.25 * (X \ 5) * MargineBordo - (TextRenderer.MeasureText(D("Repetitions:", -1), BoardFont).Height / 2), PosteriorEstremita, False)
                Next
            Else
                ' A2 is the label's y. Each group of 8 entries sits one line step (1.25 font
                ' heights) below the previous one.
                A2 = C1 - (1.25 * ((NumeroRipetizioni - 1) \ 8 + 2 + Math.Sign(Count) / 2) * TextRenderer.MeasureText("0,", BoardFont).Height)
                Grafica.DrawString(D("Repetitions:", -1), BoardFont, Brushes.Black, 33 * MargineBordo / 32, A2)
                For X = 0 To NumeroRipetizioni - 1
                    ' Entries are separated by commas, and the last one ends with a period.
                    If X < NumeroRipetizioni - 1 Then DoveMettoPunto = "," Else DoveMettoPunto = "."
                    ' X And 7 equals X Mod 8 for these non-negative indexes, giving 8 columns
                    ' 2.3745 margins apart.
                    DisegnaRipetizioneText(Grafica, BoardFont, (843 * MargineBordo / 512) + 2.3745 * (X And 7) * MargineBordo, A2 + (1.25 * ((X \ 8) + 1) * TextRenderer.MeasureText("0,", BoardFont).Height), Ripetizioni(X, 1), Ripetizioni(X, 0), Ripetizioni(X, 3), Ripetizioni(X, 2), PosteriorEstremita, DoveMettoPunto)
                Next
            End If
        End If
        'Pass
        If Count > 0 Then
            C1 = C1 + AltezzaSpazioPass
            Grafica.DrawString(D("Passes:", -1), BoardFont, Brushes.Black, 33 * MargineBordo / 32, C1 - ((0.5 + 1.25 * ((Count - 1) \ 14)) * MargineBordo) - TextRenderer.MeasureText(D("Passes:", -1), BoardFont).Height)
            For X = 0 To Count - 1
                ' Pass stones sit 1.2893 margins apart, 14 to a row, each showing its move number
                ' and side.
                DisegnaPietra(Grafica, BoardFont, PenGrid, (1.75 + (X Mod 14) * 1.2893) * MargineBordo + TextRenderer.MeasureText(D("Passes:", -1), BoardFont).Width, C1 - ((0.5 + 1.25 * ((Count - 1) \ 14)) * MargineBordo) + 1.25 * (X \ 14) * MargineBordo - (TextRenderer.MeasureText(D("Passes:", -1), BoardFont).Height / 2), MargineBordo / 2, Passi(X, 1), Passi(X, 0), PosteriorEstremita) 'Pass
            Next
        End If
        'Linea tra goban e note
        C1 = C1 + 4.97 * MargineBordo
        Grafica.FillRectangle(Brushes.Black, CInt(0.25 * MargineBordo), CInt(C1 - (4.22 * MargineBordo)), CInt(21 * MargineBordo), CInt(0.525 * MargineBordo))
        'Titolo e nomi
        KifuText = txtTitolo.Text
        ' The title is drawn white on the black bar and centred across the full 21.5-margin width,
        ' using the width of the resized text.
        If Not String.IsNullOrEmpty(KifuText) Then Grafica.DrawString(Ridimensiona(KifuText, BoardFont, 20 * MargineBordo, False), BoardFont, Brushes.White, ((21.5 * MargineBordo) - TextRenderer.MeasureText(Ridimensiona(KifuText, BoardFont, 20 * MargineBordo, False), BoardFont).Width) / 2, C1 - (3.945 * MargineBordo) - TextRenderer.MeasureText(KifuText, BoardFont).Height / 2) 'Titolo
        ' The player text is the name, then " [rank]", then " (team)", each added only if filled.
        ' It is trimmed so a missing name leaves no leading space; if every part is empty, the
        ' label is drawn grey.
        If Not String.IsNullOrEmpty(txtBianco.Text) Then KifuText = txtBianco.Text Else KifuText = ""
        If Not String.IsNullOrEmpty(cboRankBianco.Text) Then KifuText &= " [" & cboRankBianco.Text & "]"
        If Not String.IsNullOrEmpty(txtTeamBianco.Text) Then KifuText &= " (" & txtTeamBianco.Text & ")"
        KifuText = Trim(KifuText)
        If Not String.IsNullOrEmpty(KifuText) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("White", -1) & ": " & KifuText, CoordFont, 8 * MargineBordo, True), CoordFont, BrushFont, 3 * MargineBordo / 4, C1 - (2.804 * MargineBordo)) 'Nome bianco

        ' Black's text is built the same way and drawn 9.25 margins in.
        If Not String.IsNullOrEmpty(txtNero.Text) Then KifuText = txtNero.Text Else KifuText = ""
        If Not String.IsNullOrEmpty(cboRankNero.Text) Then KifuText &= " [" & cboRankNero.Text & "]"
        If Not String.IsNullOrEmpty(txtTeamNero.Text) Then KifuText &= " (" & txtTeamNero.Text & ")"
        KifuText = Trim(KifuText)
        If Not String.IsNullOrEmpty(KifuText) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("Black", -1) & ": " & KifuText, CoordFont, 8 * MargineBordo, True), CoordFont, BrushFont, 9.25 * MargineBordo, C1 - (2.804 * MargineBordo)) 'Nome nero
        'Esito
        If Not String.IsNullOrEmpty(cboEsito.Text) Then
            KifuText = cboEsito.Text
            BrushFont = Brushes.Black
        Else
            KifuText = ""
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(SpaziResidui(Ridimensiona(D("Result:", -1) & " " & KifuText, CoordFont, 3 * MargineBordo, True)), CoordFont, BrushFont, 17.75 * MargineBordo, C1 - (2.804 * MargineBordo)) 'Esito

        'Komi
        If Not String.IsNullOrEmpty(cboKomi.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("Komi:", -1) & " " & cboKomi.Text, CoordFont, 2.5 * MargineBordo, True), CoordFont, BrushFont, 3 * MargineBordo / 4, C1 - (2.054 * MargineBordo)) 'Komi
        'Handicap
        If cboHandicap.SelectedIndex > 0 Then
            ' SelectedIndex 0 prints no number. Index n prints n + 1, so index 1 shows 2.
            KifuText = Format(cboHandicap.SelectedIndex + 1, "")
            BrushFont = Brushes.Black
        Else
            KifuText = ""
            BrushFont = BrushGrey
        End If
        ' Replace strips the '&' access-key marker from the caption text.
        Grafica.DrawString(Ridimensiona(D("&Handicap", -1).Replace("&", "") & ": " & KifuText, CoordFont, 2.5 * MargineBordo, True), CoordFont, BrushFont, 3.75 * MargineBordo, C1 - (2.054 * MargineBordo)) 'Handicap 
        'Regole
        If Not String.IsNullOrEmpty(Regole.Nome) Then
            KifuText = Regole.Nome
            BrushFont = Brushes.Black
        Else
            KifuText = ""
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("&Rules:", -1).Replace("&", "") & " " & KifuText, CoordFont, 4 * MargineBordo, True), CoordFont, BrushFont, 6.75 * MargineBordo, C1 - (2.054 * MargineBordo)) 'Regole
        'Tempo
        If Not String.IsNullOrEmpty(txtTempo.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        ' The time is read with Val, so non-numeric text becomes 0 before formatting.
        Grafica.DrawString(Ridimensiona(D("Time: ", -1) & FormattaTempo(Val(txtTempo.Text), True, False), CoordFont, 3 * MargineBordo, True), CoordFont, BrushFont, 11.25 * MargineBordo, C1 - (2.054 * MargineBordo)) 'Tempo

        'Byoyomi
        If Not String.IsNullOrEmpty(txtByoyomi.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(SpaziResidui(Ridimensiona(D("Byo-yomi:", -1) & " " & txtByoyomi.Text, CoordFont, 6 * MargineBordo, True)), CoordFont, BrushFont, 14.75 * MargineBordo, C1 - (2.054 * MargineBordo)) 'Ritmo
        'Luogo
        If Not String.IsNullOrEmpty(txtLuogo.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        ' The third header row (place, date, event, round) sits 1.304 margins above the bottom.
        Grafica.DrawString(Ridimensiona(D("Place:", -1) & " " & txtLuogo.Text, CoordFont, 5 * MargineBordo, True), CoordFont, BrushFont, 3 * MargineBordo / 4, C1 - (1.3039999999999998 * MargineBordo)) 'Luogo
        'Data
        If Not String.IsNullOrEmpty(txtData.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("Date: ", -1) & txtData.Text, CoordFont, 4.5 * MargineBordo, True), CoordFont, BrushFont, 6.25 * MargineBordo, C1 - (1.3039999999999998 * MargineBordo)) 'Data
        'Evento
        If Not String.IsNullOrEmpty(txtEvento.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(Ridimensiona(D("Event: ", -1) & txtEvento.Text, CoordFont, 5 * MargineBordo, True), CoordFont, BrushFont, 11.25 * MargineBordo, C1 - (1.3039999999999998 * MargineBordo)) 'Evento
        'Turno
        If Not String.IsNullOrEmpty(txtTurno.Text) Then
            BrushFont = Brushes.Black
        Else
            BrushFont = BrushGrey
        End If
        Grafica.DrawString(SpaziResidui(Ridimensiona(D("Round:", -1) & " " & txtTurno.Text, CoordFont, 4 * MargineBordo, True)), CoordFont, BrushFont, 16.75 * MargineBordo, C1 - (1.3039999999999998 * MargineBordo)) 'Turno

        'Barra verticale fine
        Grafica.FillRectangle(Brushes.White, CInt(20.75 * MargineBordo), CInt(C1 - 2.804 * MargineBordo), CInt(MargineBordo), CInt(2.804 * MargineBordo))

        'Inserimento del kifu nel picframe
        picFrame.Image = KifuBmp
        ' The Tag records what picFrame now shows. DoEvents lets it repaint before the slower
        ' conversion and save.
        picFrame.Tag = "Kifu"
        If picEquazione.Visible Then picEquazione.Visible = False
        Application.DoEvents()
        ' KifuBmp stays assigned to picFrame, so only the Graphics and the pens, brushes and fonts
        ' it drew with are released here.
        Grafica.Dispose()
        BoardFont.Dispose() : CoordFont.Dispose() : BrushLightGrey.Dispose() : BrushGrey.Dispose() : PenGrid.Dispose()
        BarraDiStato(D("Saving kifu.", -1), False, False)
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' From here to On Error GoTo 0 a failing statement is skipped, so the cursor is still
        ' reset; after a failed conversion or save the name comes back empty.
        On Error Resume Next
        'Caricamento del buffer (immagine di scambio)
        Dim KifuCV As New Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)(KifuBmp)
        ' The target is created at the final width, KifuBmp width plus twice LunghezzaKifu,
        ' prefilled with 255. The source conversion stores the diagram as 8-bit grayscale.
        Dim KifuCV_WithBorder As New Emgu.CV.Image(Of Emgu.CV.Structure.Gray, Byte)(KifuBmp.Width + 2 * LunghezzaKifu, KifuBmp.Height, New Emgu.CV.Structure.Gray(255))
        ' LunghezzaKifu white columns are added on each side and none above or below. In the 800
        ' example, 2 + 796 + 2 = 800.
        Emgu.CV.CvInvoke.CopyMakeBorder(KifuCV, KifuCV_WithBorder, 0, 0, LunghezzaKifu, LunghezzaKifu, Emgu.CV.CvEnum.BorderType.Constant, New Emgu.CV.Structure.MCvScalar(255))

        'Salvataggio del buffer
        SaveKifu = NomeFileCompleto("." & D("Move", -1) & Format(NumeroMossa(-1), "000") & ".png", True)
        KifuCV_WithBorder.Save(SaveKifu)
        ' Err.Number also stays set from a failure earlier in this block, not only from Save.
        If Err.Number <> 0 Then SaveKifu = ""
        KifuCV.Dispose()
        KifuCV_WithBorder.Dispose()
        On Error GoTo 0
        Me.Cursor = Cursors.Default

    End Function

    'Salvataggio del file di testo
    Public Shared Sub SaveTesto(ByVal NomeFile As String, ByVal Testo As String, Optional ByVal Intestazione As String = "", Optional ByVal Appendere As Boolean = True)
        ' Any exception is caught and ignored, so callers get no sign that the write failed.
        Try
            Dim file As IO.TextWriter
            ' Intestazione is written only when the file is newly created or replaced. With
            ' Appendere False, an existing file is overwritten.
            If IO.File.Exists(NomeFile) And Appendere Then
                file = IO.File.AppendText(NomeFile)
            Else
                file = IO.File.CreateText(NomeFile)
                If Not String.IsNullOrEmpty(Intestazione) Then file.WriteLine(Intestazione)
            End If
            ' Testo goes out as one line. Flush and Close commit it before the method returns.
            file.WriteLine(Testo)
            file.Flush()
            file.Close()
        Catch ex As Exception
            'Non fare niente
        End Try
    End Sub

End Class
