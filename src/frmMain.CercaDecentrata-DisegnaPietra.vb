Option Explicit On

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Linq
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Media

Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function CercaDecentrata(ByVal x As Integer, ByVal y As Integer, ByVal Colore As Integer) As Integer
        ' A stone off its intersection: the disc is looked for a third of a cell away in eight
        ' directions, against the board colour (black under half its luma, white halfway to 255).
        ' The direction found, 1 to 8, or 0.
        Dim Scarto As Double = DimensionePietra(x, y, D_DimensioneMinSuGriglia) / 3
        Dim Luma As Double = 0.299 * GobanRGB.R + 0.587 * GobanRGB.G + 0.114 * GobanRGB.B
        If Scarto <= 0 Then Return 0
        For k As Integer = 1 To 8
            Dim Punto As New Point(CInt(Goban(x, y).X + Scarto * Math.Cos(k * Math.PI / 4)), CInt(Goban(x, y).Y - Scarto * Math.Sin(k * Math.PI / 4)))
            Dim L As Double = AnalizzaIncrocio(Punto, FileAttuale, FileHLS, 0, x, y)(1)
            If L > 0 AndAlso (Colore = 1 And L < Luma / 2 Or Colore = -1 And L > (Luma + 255) / 2) Then Return k
        Next
        Return 0
    End Function

    Private Function CheckCatture(ByVal x As Integer, ByVal y As Integer, ByVal n As Integer) As Integer
        ' Each neighbouring enemy group left without liberties comes off, and its stones go into
        ' Catturate with the position n they were taken in. A move that captures nothing and has
        ' no liberty is suicide: its own group comes off where the rules allow it, and is kept
        ' and flagged where they do not.
        Dim Colore As Integer = Partita.Posizione(x, y, n)
        Dim Prese As Boolean = False
        Dim Togli = Sub()
                        For i As Integer = 0 To DG1
                            For j As Integer = 0 To DG1
                                If Gruppo(i, j) = 1 Then
                                    Partita.Posizione(i, j, n) = 0
                                    Catturate.Add(New Point3D With {.P = New Point(i, j), .N = n})
                                End If
                            Next j
                        Next i
                    End Sub
        For Each V As Point In {New Point(x - 1, y), New Point(x + 1, y), New Point(x, y - 1), New Point(x, y + 1)}
            If V.X >= 0 AndAlso V.X <= DG1 AndAlso V.Y >= 0 AndAlso V.Y <= DG1 AndAlso
               Partita.Posizione(V.X, V.Y, n) = -Colore AndAlso LibGruppo(V.X, V.Y, n) = 0 Then
                Togli()
                Prese = True
            End If
        Next
        If Prese OrElse LibGruppo(x, y, n) <> 0 Then Return I_OK
        If Not Regole.SuicidioAmmesso Then Return I_SuicidioIllecito
        Togli()
        Return I_OK
    End Function

    Private Sub CheckDimensioneKifu()
        ' The inverse of DimensioniKifu: the width typed in cm, inches or pixels becomes the pixel
        ' width in Tag. A width that gives no pixel keeps the old one, and the fields are then
        ' shown again from Tag.
        If Val(txtDPI.Text) = 0 Then txtDPI.Text = "300"
        Dim Pixel As Integer
        Select Case cboLarghezza.SelectedIndex
            Case 0
                Pixel = CInt(Val(txtLarghezza.Text) * Val(txtDPI.Text) / 2.54)
            Case 1
                Pixel = CInt(Val(txtLarghezza.Text) * Val(txtDPI.Text))
            Case Else
                Pixel = CInt(Val(txtLarghezza.Text))
        End Select
        If Pixel > 0 Then cboLarghezza.Tag = Pixel
        DimensioniKifu()
    End Sub

    Private Function CheckDistribuzione() As String
        ' The user manuals are the files of a distribution that the program opens by name.
        Dim Mancanti As String = ""
        For Each Nome As String In {"ReadMe.EN.pdf", "ReadMe.IT.pdf"}
            If Not File.Exists(HomePath & Nome) Then Mancanti &= Nome & vbCrLf
        Next
        If String.IsNullOrEmpty(Mancanti) Then Return "OK"
        Return Mancanti
    End Function

    Private Function CheckKo(ByVal n As Integer) As Integer
        ' Position n must not repeat the earlier positions that Regole.Ko forbids. The Japanese
        ' style, short cycle and fixed ko forbid only taking back at once (position n - 2). The
        ' superko rules, Ing's and the long cycle forbid every earlier position; the situational
        ' ones only with the same player to move, and the natural one leaves out positions made
        ' by a pass.
        Dim Base As Boolean = Regole.Ko = K_Giapponese Or Regole.Ko >= K_CicloCorto
        Dim Situazionale As Boolean = Regole.Ko = K_SuperSituazionale Or Regole.Ko = K_SuperSituazionaleNaturale
        For k As Integer = Math.Max(If(Base, n - 2, 0), 0) To If(Base, n - 2, n - 1)
            If Regole.Ko = K_SuperSituazionaleNaturale AndAlso Partita.Mossa(k) = Passo Then Continue For
            If Situazionale AndAlso ColoreMossa(NumeroMossa(k)) <> ColoreMossa(NumeroMossa(n)) Then Continue For
            Dim Uguale As Boolean = True
            For i As Integer = 0 To DG1
                For j As Integer = 0 To DG1
                    If Partita.Posizione(i, j, k) <> Partita.Posizione(i, j, n) Then Uguale = False
                Next j
            Next i
            If Uguale Then Return I_InfrazioneKo
        Next k
        Return I_OK
    End Function

    Private Function CheckPresenzaPietre(ByVal Caratt(,,) As Double, ByVal Spostamento As Point, ByVal n As Integer) As Double
        ' The stones of position n, read through the grid moved by Spostamento - (1, 1): black ones
        ' darker and white ones brighter than the mean of the empty points score what they differ.
        Dim Vuoti As Integer = 0
        Dim Media As Double = 0
        Dim Punteggio As Double = 0
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                If Partita.Posizione(x, y, n) = 0 Then
                    Media += Caratt(1, x + Spostamento.X, y + Spostamento.Y)
                    Vuoti += 1
                End If
            Next
        Next
        If Vuoti = 0 Then Return 0
        Media /= Vuoti
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                Punteggio += Math.Max(0, (Media - Caratt(1, x + Spostamento.X, y + Spostamento.Y)) * Partita.Posizione(x, y, n))
            Next
        Next
        Return Punteggio
    End Function

    Private Function CheckSintassiLista() As Boolean
        ' Every move row must read as XY2Go writes it, a point of the board or a pass, after an
        ' optional colour prefix: the colour itself comes again from the row's place. "D5x",
        ' "Z9" or "X: D4" are refused.
        For I As Integer = 0 To lstMosse.Rows.Count - 2
            Dim s As String = UCase(Trim(CStr(lstMosse(1, I).Value)))
            If s Like "[" & D("B", -1) & D("W", -1) & "]:*" Then s = Trim(Mid(s, 3))
            Dim P As Point = Go2XY(s)
            If s <> UCase(XY2Go(P.X, P.Y)) Then Return False
        Next
        Return True
    End Function

    Private Function CheckSpostamentoGriglia(ByVal Soglia As Double, ByRef Nuovo(,) As Point, ByRef Vecchio(,) As Point, ByVal UsaMassimo As Boolean) As Boolean
        ' True when the grid has not moved: the mean shift of the intersections (with UsaMassimo, the
        ' largest one, as the start needs) stays under Soglia cells.
        If DG1 <= 0 Then Return False
        Dim Cella As Double = (Modulo(Nuovo(0, 0), Nuovo(DG1, 0)) + Modulo(Nuovo(DG1, 0), Nuovo(DG1, DG1)) +
                               Modulo(Nuovo(DG1, DG1), Nuovo(0, DG1)) + Modulo(Nuovo(0, DG1), Nuovo(0, 0))) / (4 * DG1)
        Dim Somma As Double = 0
        Dim Massimo As Double = 0
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                Dim d As Double = Modulo(Nuovo(x, y), Vecchio(x, y))
                Somma += d
                Massimo = Math.Max(Massimo, d)
            Next
        Next
        Return If(UsaMassimo, Massimo, Somma / (DG * DG)) < Soglia * Cella
    End Function

    Private Function CheckVuoto(ByVal p As Point, Optional ByVal Dati() As Double = Nothing) As Boolean
        ' Empty looks like the board: luma and chroma near those of GobanRGB, where the ring that
        ' AnalizzaIncrocio reads misses the lines (on the far edge, shifted with the stone's
        ' height), or near LetturaVuoto, the empty points that CheckVuotoGlobale reads on this
        ' frame, where the lines cross it. A stone of either colour has no chroma. Dati is the
        ' point's reading when the caller has it already.
        If p.X < 0 Or p.Y < 0 Or p.X > DG1 Or p.Y > DG1 Then Return False
        If Dati Is Nothing Then Dati = AnalizzaIncrocio(Goban(p.X, p.Y), FileAttuale, FileHLS, 0, p.X, p.Y)
        Dim Media As Double = (CInt(GobanRGB.R) + GobanRGB.G + GobanRGB.B) / 3
        Dim Croma As Double = Math.Sqrt((Media - GobanRGB.R) ^ 2 + (Media - GobanRGB.G) ^ 2 + (Media - GobanRGB.B) ^ 2)
        Dim Luma As Double = 0.299 * GobanRGB.R + 0.587 * GobanRGB.G + 0.114 * GobanRGB.B
        Return Math.Min(Math.Sqrt((Dati(1) - Luma) ^ 2 + (Dati(2) - Croma) ^ 2),
                        Math.Sqrt((Dati(1) - LetturaVuoto(1)) ^ 2 + (Dati(2) - LetturaVuoto(2)) ^ 2)) < 50
    End Function

    Private Function CheckVuotoGlobale(ByVal n As Integer) As Integer
        ' The points empty in position n that do not look empty, as a hand over the board makes.
        ' Their median luma and chroma on this frame, LetturaVuoto, is what an empty point
        ' looks like where the grid lines cross the ring that AnalizzaIncrocio reads.
        ' Each point is read once, for the median and then for its own check.
        Dim Letture(DG1, DG1)() As Double
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                If Partita.Posizione(x, y, n) = 0 Then Letture(x, y) = AnalizzaIncrocio(Goban(x, y), FileAttuale, FileHLS, 0, x, y)
            Next
        Next
        For c As Integer = 1 To 2
            Dim Valori As List(Of Double) = Letture.Cast(Of Double()).Where(Function(d) d IsNot Nothing).Select(Function(d) d(c)).OrderBy(Function(v) v).ToList()
            If Valori.Count > 0 Then LetturaVuoto(c) = Valori(Valori.Count \ 2)
        Next
        Dim Dubbi As Integer = 0
        For x As Integer = 0 To DG1
            For y As Integer = 0 To DG1
                If Letture(x, y) IsNot Nothing AndAlso Not CheckVuoto(New Point(x, y), Letture(x, y)) Then Dubbi += 1
            Next
        Next
        Return Dubbi
    End Function

    Private Sub ColoreMedioGoban()
        ' The median colour of the cell centres, where neither lines nor (mostly) stones lie; the
        ' mini-board is then made in it.
        Dim Canali(2) As List(Of Byte)
        For c As Integer = 0 To 2
            Canali(c) = New List(Of Byte)
        Next
        For x As Integer = 0 To DG1 - 1
            For y As Integer = 0 To DG1 - 1
                Dim Centro As New Point((Goban(x, y).X + Goban(x + 1, y).X + Goban(x, y + 1).X + Goban(x + 1, y + 1).X) \ 4,
                                        (Goban(x, y).Y + Goban(x + 1, y).Y + Goban(x, y + 1).Y + Goban(x + 1, y + 1).Y) \ 4)
                If PuntoInterno(Centro) Then
                    For c As Integer = 0 To 2
                        Canali(c).Add(FileAttuale.Data(Centro.Y, Centro.X, c))
                    Next
                End If
            Next
        Next
        If Canali(0).Count = 0 Then Exit Sub
        For c As Integer = 0 To 2
            Canali(c).Sort()
        Next
        Dim m As Integer = Canali(0).Count \ 2
        GobanRGB = Color.FromArgb(Canali(2)(m), Canali(1)(m), Canali(0)(m))
        InizializzaMiniMediGoban()
    End Sub

    Private Function ColoreMossa(ByVal n As Integer) As String
        ' n counts moves as NumeroMossa does. White moves from its first move on every second
        ' move, and Black plays the rest: in an even game (or after one stone) White's first move
        ' is 2, after handicap stones on hoshi (not numbered) it is 1, after free handicap stones
        ' (numbered 1 to H.Pietre) it is H.Pietre + 1.
        Dim PrimaBianca As Integer = If(H.Pietre = 0, 2, If(Regole.HandicapInHoshi And H.InHoshi, 1, H.Pietre + 1))
        Return If(n >= PrimaBianca AndAlso (n - PrimaBianca) Mod 2 = 0, D("W", -1), D("B", -1))
    End Function

    Private Function ColoriCella(ByVal Riga As Integer, ByVal IgnoraSelezione As Boolean) As StileCella
        ' The current row takes the selection colours, unless IgnoraSelezione. Otherwise the
        ' warnings choose: any bit outside I_MascheraBitAvvisi (illegal move, suicide, ko, bad
        ' colour or coordinates, occupied point) red, the doubts to verify yellow, a certain move
        ' green, none the list's own colours.
        Dim A As Integer = Partita.Avvisi(Riga)
        Dim C As New StileCella With {.Sfondo = lstMosse.DefaultCellStyle.BackColor, .Testo = SystemColors.ControlText}
        If Not IgnoraSelezione AndAlso lstMosse.CurrentCell IsNot Nothing AndAlso lstMosse.CurrentCell.RowIndex = Riga Then
            C.Sfondo = SystemColors.Highlight
            C.Testo = SystemColors.HighlightText
        ElseIf (A And Not I_MascheraBitAvvisi) <> 0 Then
            C.Sfondo = Color.Red
            C.Testo = Color.Yellow
        ElseIf (A And I_MascheraBitAvvisi And Not I_MossaAffidabile) <> 0 Then
            C.Sfondo = Color.Yellow
        ElseIf A <> 0 Then
            C.Sfondo = Color.LightGreen
        End If
        Return C
    End Function

    Private Sub CompletaRitaglio(ByRef Img As Image(Of Bgr, Byte), ByVal Lato As Integer, ByVal E As PointF)
        ' Near the frame edge the crop comes out short: it is padded to Lato with black on the sides
        ' that fell outside, so the zoom stays centred on the pointer.
        If Img.Width >= Lato And Img.Height >= Lato Then Exit Sub
        Dim P As Point
        P.X = E.X * picFrame.Image.Width / picFrame.Width
        P.Y = E.Y * picFrame.Image.Height / picFrame.Height
        Dim Raggio As Integer = (Lato \ Zoom - 1) \ 2
        Dim Sinistra As Integer = Math.Min(Lato - Img.Width, Zoom * Math.Max(0, Raggio - P.X))
        Dim Sopra As Integer = Math.Min(Lato - Img.Height, Zoom * Math.Max(0, Raggio - P.Y))
        Dim Bordata As New Image(Of Bgr, Byte)(Lato, Lato)
        CvInvoke.CopyMakeBorder(Img, Bordata, Sopra, Lato - Img.Height - Sopra, Sinistra, Lato - Img.Width - Sinistra, BorderType.Constant, New MCvScalar())
        Img = Bordata
    End Sub

    Private Function CoordinateHoshi() As String
        ' The points the mini-board marks (InizializzaMiniMediGoban), in SGF as "[dd]": around the
        ' centre n lines apart, the corners and centre only, or all nine on 19x19.
        Dim n As Integer = (DG * DG - 12 * DG + 107) \ 40
        Dim S As String = ""
        For X0 As Integer = -n To n Step n
            For Y0 As Integer = -n To n Step n
                If (X0 = 0) = (Y0 = 0) Or DG = 19 Then S &= "[" & ChrW(97 + DG1 \ 2 + X0) & ChrW(97 + DG1 \ 2 + Y0) & "]"
            Next Y0
        Next X0
        Return S
    End Function

    Private Sub CopiaGoban(ByVal Da(,) As Point, ByRef A(,) As Point)
        ' A new array each time, since the destination may never have been allocated.
        A = CType(Da.Clone(), Point(,))
    End Sub

    Private Sub CopiaPartitaSenzaPosizione(ByVal Da As Integer, ByVal A As Integer)
        ' All that a row carries moves with it; the positions are rebuilt from the moves.
        Partita.Avvisi(A) = Partita.Avvisi(Da)
        Partita.Fotogramma(A) = Partita.Fotogramma(Da)
        Partita.Mossa(A) = Partita.Mossa(Da)
        For X As Integer = 0 To UBound(Partita.SpaziHT, 1)
            For Y As Integer = 0 To UBound(Partita.SpaziHT, 2)
                Partita.SpaziHT(X, Y, A) = Partita.SpaziHT(X, Y, Da)
            Next Y
        Next X
        For X As Integer = 0 To 1
            For Y As Integer = 0 To 1
                Partita.Vertici(X, Y, A) = Partita.Vertici(X, Y, Da)
            Next Y
        Next X
    End Sub

    Private Sub CopiaPosizione(ByVal Da As Integer, ByVal A As Integer)
        For X As Integer = 0 To UBound(Partita.Posizione, 1)
            For Y As Integer = 0 To UBound(Partita.Posizione, 2)
                Partita.Posizione(X, Y, A) = Partita.Posizione(X, Y, Da)
            Next Y
        Next X
    End Sub

    Private Function CreazioneElencoAvvisi(ByVal Prefisso As String) As String()
        ' One line per move left with a warning, as the list shows it, e.g. "  005. W: A9 (suicide
        ' move)"; a certain move is no warning. Element 0 holds them all for the SGF comment,
        ' element 1 the first ten for the message box.
        Dim Elenco As String = "", Breve As String = "", n As Integer = 0
        For i As Integer = 0 To lstMosse.Rows.Count - 2
            Dim A As Integer = Partita.Avvisi(i) And Not I_MossaAffidabile
            If A <> 0 Then
                Dim Riga As String = vbCrLf & Prefisso & CStr(lstMosse(0, i).Value) & CStr(lstMosse(1, i).Value) & AvvisiTestuali(A, " (", ")")
                Elenco &= Riga
                n += 1
                If n <= 10 Then
                    Breve &= Riga
                ElseIf n = 11 Then
                    Breve &= vbCrLf & D("  [...] Look the complete list up in the SGF file.", -1)
                End If
            End If
        Next
        If n = 0 Then Return {"", ""}
        Return {D("Warning list:", -1) & Elenco, D("Warning list:", -1) & Breve}
    End Function

    Private Function CreazioneKifuSGF() As String
        ' Both outputs are rotated to Black's side, so it is chosen first. A writer that fails
        ' names no file, and the report looks for the files they name.
        BarraDiStato(D("Selecting point of view for SGF file and/or kifu.", -1), False, False)
        SceltaPosizioneNero()
        Dim Nome As String = CalcolaFileSGF(False)(0)
        Dim Esito As String = If(File.Exists(Nome), D("SGF file saved at the address:", -1) & vbCrLf & Nome, D("The SGF file can not be saved.", -1))
        If chkKifu.Checked Then
            Nome = SaveKifu()
            Esito &= vbCrLf & vbCrLf & If(File.Exists(Nome), D("Kifu saved at the address:", -1) & vbCrLf & Nome, D("The kifu can not be saved.", -1))
        End If
        Return Esito
    End Function

    Private Sub CreazionePopupGoban(ByVal p As Point)
        ' The board's menu for intersection p, on the position the mini-board shows: an empty
        ' point takes a stone, a stone can be removed, shifted, swapped or marked. While a shift
        ' or a swap waits for its second click, only that step is offered. Cancel ends it.
        cmsPopup.Items.Clear()
        If p.X < 0 Or p.Y < 0 Or p.X > DG1 Or p.Y > DG1 Or cmdConfermaGriglia.Visible Or Not (Status = S_Run Or Status = S_Pause Or Status = S_End) Then Exit Sub
        Dim Voce = Sub(Testo As String, Icona As String, Azione As EventHandler, Tag As Object)
                       cmsPopup.Items.Add(Testo, imlIcone.Images(Icona), Azione).Tag = Tag
                   End Sub
        Dim Mossa = Function(R As Integer) Trim(CStr(lstMosse(0, R).Value) & CStr(lstMosse(1, R).Value))
        ' J is the row that put the stone on p, the latest one up to the position shown; -1 if p
        ' is empty there.
        Dim J As Integer = Math.Min(CInt(Val(picStones.Tag)), lstMosse.Rows.Count - 2)
        If J >= 0 AndAlso Partita.Posizione(p.X, p.Y, J) = 0 Then J = -1
        Do While J >= 0 AndAlso Partita.Mossa(J) <> p
            J -= 1
        Loop
        Voce(D("&Cancel", -1).Replace("&", ""), "Cancel.png", AddressOf PopupAnnulla, Nothing)
        cmsPopup.Items.Add(New ToolStripSeparator)
        If Popup.AttesoSecondoClick Then
            If Popup.TipoSecondoClick = P_Spostare And J < 0 Then
                Voce(D("Shift move ""?1?"" here (?2?)", -1).Replace("?1?", Mossa(Popup.IndicePrimaMossa)).Replace("?2?", XY2Go(p.X, p.Y)), "Move.png", AddressOf PopupAMossa, p)
            ElseIf Popup.TipoSecondoClick <> P_Spostare And J >= 0 And J <> Popup.IndicePrimaMossa Then
                Voce(D("Swap move ""?1?"" with move ""?2?""", -1).Replace("?1?", Mossa(Popup.IndicePrimaMossa)).Replace("?2?", Mossa(J)), "Swap.png", AddressOf PopupAMossa, J)
            End If
        ElseIf J < 0 Then
            Voce(D("Add stone here (???)...", -1).Replace("???", XY2Go(p.X, p.Y)), "", AddressOf PopupAggiungi, p)
        Else
            Voce(D("Remove this move (???)...", -1).Replace("???", Mossa(J)), "Delete.png", AddressOf PopupTogli, J)
            Voce(D("Shift this move (???) to [right click again to select destination]", -1).Replace("???", Mossa(J)), "Move.png", AddressOf PopupDaMossa, New Point(J, P_Spostare))
            Voce(D("Swap this move (???) with [right click again to select the other move]", -1).Replace("???", Mossa(J)), "Swap.png", AddressOf PopupDaMossa, New Point(J, P_ScambiareNera))
            If (Partita.Avvisi(J) And I_MossaAffidabile) = 0 Then
                Voce(D("Mark this move (???) as certain", -1).Replace("???", Mossa(J)), "OK.png", AddressOf PopupMossaAffidabile, J)
            Else
                Voce(D("Unmark this move (???) as certain", -1).Replace("???", Mossa(J)), "NotOK.png", AddressOf PopupMossaAffidabile, J)
            End If
        End If
    End Sub

    Private Sub CV_Autogamma(ByRef Img As Image(Of Bgr, Byte))
        ' The gamma that brings the mean grey level to mid-range, applied through a lookup table.
        Dim Grigio As Image(Of Gray, Byte) = Img.Convert(Of Gray, Byte)()
        Dim Somma As Double = 0
        Dim Campioni As Integer = 0
        For y As Integer = 0 To Grigio.Height - 1 Step 4
            For x As Integer = 0 To Grigio.Width - 1 Step 4
                Somma += Grigio.Data(y, x, 0)
                Campioni += 1
            Next
        Next
        Dim Media As Double = Math.Max(1, Math.Min(254, Somma / Campioni))
        Dim Gamma As Double = Math.Log(0.5) / Math.Log(Media / 255)
        Dim Tabella As New Matrix(Of Byte)(256, 1)
        For i As Integer = 0 To 255
            Tabella(i, 0) = CByte(255 * (i / 255) ^ Gamma)
        Next
        CvInvoke.LUT(Img, Tabella, Img)
    End Sub

    Private Function CV_DifferenceOfGaussians(ByVal Img As Image(Of Bgr, Byte)) As Image(Of Gray, Byte)
        ' Thin dark lines and edges: a wide blur minus a narrow one is positive on them, and the
        ' difference above a few grey levels becomes white on black.
        Dim Grigio As Image(Of Gray, Byte) = Img.Convert(Of Gray, Byte)()
        Dim Stretta As New Image(Of Gray, Byte)(Grigio.Width, Grigio.Height)
        Dim Larga As New Image(Of Gray, Byte)(Grigio.Width, Grigio.Height)
        CvInvoke.GaussianBlur(Grigio, Stretta, New Size(0, 0), 1)
        CvInvoke.GaussianBlur(Grigio, Larga, New Size(0, 0), 3)
        CvInvoke.AddWeighted(Larga, 1, Stretta, -1, 0, Larga)
        Return Larga.ThresholdBinary(New Gray(8), New Gray(255))
    End Function

    Private Sub CV_UnSharpMasking(ByRef Img As Image(Of Bgr, Byte), ByVal Fattore As Double, ByVal Raggio As Double, ByVal Soglia As Integer)
        ' Img + Fattore * (Img - blurred Img), with Raggio as the blur's sigma; where the detail is
        ' under Soglia the pixel is left as it was.
        Dim Sfocata As New Image(Of Bgr, Byte)(Img.Width, Img.Height)
        Dim Nitida As New Image(Of Bgr, Byte)(Img.Width, Img.Height)
        CvInvoke.GaussianBlur(Img, Sfocata, New Size(0, 0), Raggio)
        CvInvoke.AddWeighted(Img, 1 + Fattore, Sfocata, -Fattore, 0, Nitida)
        If Soglia > 0 Then
            For y As Integer = 0 To Img.Height - 1
                For x As Integer = 0 To Img.Width - 1
                    For c As Integer = 0 To 2
                        If Math.Abs(CInt(Img.Data(y, x, c)) - Sfocata.Data(y, x, c)) < Soglia Then Nitida.Data(y, x, c) = Img.Data(y, x, c)
                    Next
                Next
            Next
        End If
        Img = Nitida
    End Sub

    Public Function Decrypt(ByVal inputInString As String, Optional ByVal Password As String = "") As String
        ' TripleDES takes a 24-byte key and an 8-byte IV, one 64-bit block.
        Dim key() As Byte = New Byte(23) {}
        Dim iv() As Byte = New Byte(7) {}
        InizializzaTDES(Password, key, iv)
        ' Invalid Base64 throws here, outside the Try, so it reaches the caller.
        Dim encryptedBytes As Byte() = Convert.FromBase64String(inputInString)
        Dim bytesToBeDecrypted As Byte() = encryptedBytes
        Dim unicode As New UTF8Encoding
        Dim tripleDES As New TripleDESCryptoServiceProvider()
        Dim transform As ICryptoTransform = tripleDES.CreateDecryptor(key, iv)
        Dim destStream As New MemoryStream()
        Dim destStreamCrypto As New CryptoStream(destStream, transform, CryptoStreamMode.Write)
        'tutto in try così se la chiave è sbagliata si blocca
        Try
            destStreamCrypto.Write(bytesToBeDecrypted, 0, bytesToBeDecrypted.Length)
            ' A wrong password usually fails here on padding. Every exception inside the Try
            ' returns an empty string.
            destStreamCrypto.FlushFinalBlock()
            destStream.Position = 0
            ' In VB the bound is the last index, so the array has exactly Length bytes. An empty
            ' result gives bound -1 and an empty array.
            Dim decryptedBytes(CInt(destStream.Length - 1)) As Byte
            destStream.Read(decryptedBytes, 0, CInt(destStream.Length))
            ' Closing the CryptoStream also closes destStream, so the read must come first.
            destStreamCrypto.Close()

            Return New UTF8Encoding().GetString(decryptedBytes)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Sub DeMassimizzaForm()
        ' FormStatus holds state, left, top, width and height, in that order, saved earlier.
        If (chkMassimizza.Checked And (WindowState <> FormStatus(0))) Then
            WindowState = FormStatus(0)
            Left = FormStatus(1)
            Top = FormStatus(2)
            Width = FormStatus(3)
            Height = FormStatus(4)
            ' Lets the restored size take effect before the caller continues.
            Application.DoEvents()
        End If
    End Sub

    Private Function DimensionePietra(ByVal x As Integer, ByVal y As Integer, Optional ByVal Tipo As Integer = D_LarghezzaEllittica) As Double
        'x e y in notazione SGF
        'restituisce la dimensione orizzontale oppure verticale di una pietra oppure dell'angolo tra due linee del goban
        Dim D1 As Double, D2 As Double
        Dim x1 As Integer, y1 As Integer


        ' Every failure returns -1 instead of throwing. Callers that add sizes must allow for it,
        ' as the Math.Max(..., 5) radius below does.
        If (DG <= 0) Or (x < 0) Or (y < 0) Or (x > DG1) Or (y > DG1) Then Return -1
        ' The neighbour is always taken toward the board centre so x + x1 stays within 0..DG1.
        ' With DG1 = 18, x = 3 uses column 4 and x = 9 or more uses the column before.
        If (x < DG1 \ 2) Then x1 = 1 Else x1 = -1
        If (y < DG1 \ 2) Then y1 = 1 Else y1 = -1
        If (Not PuntoInterno(Goban(x, y))) Or (Not PuntoInterno(Goban(x + x1, y))) Or (Not PuntoInterno(Goban(x, y + y1))) Then Return -1

        Select Case Tipo
            Case D_DimensioneMaxSuGriglia
                D1 = Modulo(Goban(x, y), Goban(x + x1, y))
                D2 = Modulo(Goban(x, y), Goban(x, y + y1))
                If D1 > D2 Then Return D1 Else Return D2
            Case D_DimensioneMinSuGriglia
                D1 = Modulo(Goban(x, y), Goban(x + x1, y))
                D2 = Modulo(Goban(x, y), Goban(x, y + y1))
                If D1 < D2 Then Return D1 Else Return D2
            Case D_LarghezzaSuGriglia
                Return Modulo(Goban(x, y), Goban(x + x1, y))
            Case D_AltezzaSuGriglia
                Return Modulo(Goban(x, y), Goban(x, y + y1))
            Case D_LarghezzaEllittica
                Dim DL As Double, DA As Double
                DL = Math.Abs(Goban(x, y + y1).X - Goban(x, y).X)
                DA = Math.Abs(Goban(x, y + y1).Y - Goban(x, y).Y)
                D1 = Math.Abs(Goban(x + x1, y).X - Goban(x, y).X)
                D2 = Math.Abs(Goban(x + x1, y).Y - Goban(x, y).Y)
                If 4 * Math.Abs(D2 - DA) > D2 + DA Then 'le rette y=Dy e x=Dx sono molto divergenti
                    ' The two neighbour offsets (D1,D2) and (DL,DA) are taken as points of one
                    ' axis-aligned ellipse x²/w² + y²/h² = 1 centred on the intersection, and this
                    ' returns its horizontal semi-axis w. The test above keeps D2² − DA² clear of
                    ' zero.
                    Return Math.Sqrt(Math.Abs((D2 * D2 * DL * DL - D1 * D1 * DA * DA) / (D2 * D2 - DA * DA)))
                Else
                    ' When D2 and DA differ by no more than a quarter of their sum, for example 10
                    ' and 9, the ellipse formula is ill-conditioned, so the two horizontal offsets
                    ' are combined instead.
                    Return (D1 + DL) / Math.Sqrt(2)
                End If
            Case D_AltezzaEllittica
                Dim DL As Double, DA As Double
                DL = Math.Abs(Goban(x, y + y1).X - Goban(x, y).X)
                DA = Math.Abs(Goban(x, y + y1).Y - Goban(x, y).Y)
                D1 = Math.Abs(Goban(x + x1, y).X - Goban(x, y).X)
                D2 = Math.Abs(Goban(x + x1, y).Y - Goban(x, y).Y)
                If 4 * Math.Abs(D1 - DL) > D1 + DL Then  'le rette y=Dy e x=Dx sono molto divergenti
                    ' Same ellipse as in the D_LarghezzaEllittica case, solved for the vertical semi-axis h, with
                    ' the roles of the X and Y offsets swapped.
                    Return Math.Sqrt(Math.Abs((D1 * D1 * DA * DA - D2 * D2 * DL * DL) / (D1 * D1 - DL * DL)))
                Else
                    Return (D2 + DA) / Math.Sqrt(2)
                End If
            Case D_AngoloAscissaGriglia
                If Not (PuntoInterno(Goban(0, y))) Or (Not PuntoInterno(Goban(DG1, y))) Then Return -1
                D1 = Goban(DG1, y).X - Goban(0, y).X
                D2 = Goban(DG1, y).Y - Goban(0, y).Y
                If D1 = 0 Then
                    Return PiQuarti(2)
                Else
                    ' Image Y grows downward, so D2 is negated to give a mathematical angle. A
                    ' vertical line returns PiQuarti(2) instead of dividing by zero.
                    Return Math.Atan(-D2 / D1)
                End If
            Case D_AngoloOrdinataGriglia
                If Not (PuntoInterno(Goban(x, 0))) Or (Not PuntoInterno(Goban(x, DG1))) Then Return -1
                D1 = Goban(x, 0).X - Goban(x, DG1).X
                D2 = Goban(x, 0).Y - Goban(x, DG1).Y
                If D1 <> 0 Then
                    D1 = Math.Atan(-D2 / D1)
                Else
                    D1 = PiQuarti(2)
                End If
                ' Atan gives a value in (−π/2, π/2). Negative results are moved up by π, so this
                ' angle always lies in [0, π).
                If D1 < 0 Then Return D1 + Math.PI Else Return D1
            Case D_LarghezzaSuAsseX
                Return Math.Abs(Goban(x, y).X - Goban(x + x1, y).X)
            Case D_AltezzaSuAsseY
                Return Math.Abs(Goban(x, y).Y - Goban(x, y + y1).Y)
            Case Else
                Return -1
        End Select
    End Function
    Private Sub DimensioniKifu()
        ' DPI only matters for the converted units, so index 2, which shows Tag as it is, disables
        ' it.
        If chkKifu.Checked And (cboLarghezza.SelectedIndex <> 2) Then
            lblDPI.Enabled = True
            txtDPI.Enabled = True
        Else
            lblDPI.Enabled = False
            txtDPI.Enabled = False
        End If

        Select Case cboLarghezza.SelectedIndex
            Case 0
                ' An empty or non-numeric DPI is reset to 300 before dividing.
                If Val(txtDPI.Text) = 0 Then txtDPI.Text = "300"
                ' Tag is a pixel width. 1200 px at 300 DPI gives 10.16 cm here and 4 inches in
                ' case 1.
                Dim Larg As String = Format(Val(cboLarghezza.Tag) * 2.54 / Val(txtDPI.Text), "0.###")
                ' Format follows the current culture, so a decimal comma is turned into a dot.
                If InStr(Larg, ",") > 0 Then Mid(Larg, InStr(Larg, ","), 1) = "."
                txtLarghezza.Text = Larg
            Case 1
                If Val(txtDPI.Text) = 0 Then txtDPI.Text = "300"
                Dim Larg As String = Format(Val(cboLarghezza.Tag) / Val(txtDPI.Text), "0.###")
                If InStr(Larg, ",") > 0 Then Mid(Larg, InStr(Larg, ","), 1) = "."
                txtLarghezza.Text = Larg
            Case 2
                txtLarghezza.Text = CStr(cboLarghezza.Tag)
        End Select
    End Sub

    Private Function Direzione(x As Integer, y As Integer) As Integer
        'x,y in coordinate sgf
        'torna la direzione del vettore
        'non si puo` lavorare in coord. immagine perchè le dimensioni x e y non sono confrontabili
        '8 1 2
        '7 0 3
        '6 5 4

        Dim Ang As Single

        ' Offsets with a squared length under 3, such as (1,1), count as no movement and return 0.
        If (x * x + y * y) < 3 Then
            Return 0
        Else
            ' SGF y grows downward. It is negated so Atan2 measures angles counterclockwise.
            y = -y
            Ang = Math.Atan2(y, x)
            ' The bounds are odd multiples of π/8, giving 45° sectors centred on each compass
            ' direction. A value exactly on a bound takes the first matching test.
            If Ang >= -0.3926991F AndAlso Ang <= 0.3926991F Then Return 3
            If Ang >= 0.3926991F AndAlso Ang <= 1.1780972F Then Return 2
            If Ang >= 1.1780972F AndAlso Ang <= 1.9634954F Then Return 1
            If Ang >= 1.9634954F AndAlso Ang <= 2.7488935F Then Return 8
            If Ang >= 2.7488935F AndAlso Ang <= 3.1415927F Then Return 7

            If Ang >= -3.1415927F AndAlso Ang <= -2.7488935F Then Return 7
            If Ang >= -2.7488935F AndAlso Ang <= -1.9634954F Then Return 6
            If Ang >= -1.9634954F AndAlso Ang <= -1.1780972F Then Return 5
            If Ang >= -1.1780972F AndAlso Ang <= -0.3926991F Then Return 4

            Return 0
        End If
    End Function

    Private Sub DisegnaCoordinate(ByVal PN As String, ByVal FStyle As FontStyle, ByRef gr As Graphics)
        Dim CoordinateTesto As Point
        Dim F As Font, X As Integer, C As String
        Dim FD As Double
        ' With DG1 = 18 this gives 1.25, and with DG1 = 8 it gives 1.05.
        FD = (89 + 2 * DG1) / 100
        C = " "
        ' The factor is clamped to 0.6..1 and scaled from display to image height. With a 700 px
        ' box the clamp gives 1. While minimized the previous value is kept.
        If WindowState <> FormWindowState.Minimized Then FontRatio = 1.6 * Math.Min(Math.Max((2 * picFrame.Height + 393) / 1765, 0.6), 1) * CDbl(picFrame.Image.Height) / picFrame.Height

        For X = 0 To DG1
            Select Case PN
                Case "N"
                    C = Format(X + 1, "")
                Case "S"
                    C = Format(DG - X, "")
                Case "E"
                    ' The letter string has no I, so DG - X indexes column letters from the far
                    ' side.
                    C = Mid(Coordinate, DG - X, 1)
                Case "W"
                    C = Mid(Coordinate, X + 1, 1)
            End Select

            If chkRettifica.Checked Then
                F = New Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                ' Without rectification the size grows from 8.5 to 11.5 times FontRatio across the
                ' edge.
                F = New Font("Arial", (3 * X / DG1 + 8.5) * FontRatio, FStyle, GraphicsUnit.Pixel)
            End If
            CoordinateTesto = CalcolaCoordinateTesto(0, X, 1, 0, FD, F, C)
            OutlinedPrint(gr, F, C, CoordinateTesto, True)

            CoordinateTesto = CalcolaCoordinateTesto(DG1, X, -1, 0, FD, F, C)
            OutlinedPrint(gr, F, C, CoordinateTesto, True)
            F.Dispose()

            Select Case PN
                Case "N"
                    C = Mid(Coordinate, DG - X, 1)
                Case "S"
                    C = Mid(Coordinate, X + 1, 1)
                Case "E"
                    C = Format(DG - X, "")
                Case "W"
                    C = Format(X + 1, "")
            End Select
            If chkRettifica.Checked Then
                F = New Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                F = New Font("Arial", 12 * FontRatio, FStyle, GraphicsUnit.Pixel)
            End If
            CoordinateTesto = CalcolaCoordinateTesto(X, DG1, 0, -1, FD, F, C)
            OutlinedPrint(gr, F, C, CoordinateTesto, True)
            F.Dispose()

            If chkRettifica.Checked Then
                F = New Font("Arial", 10 * FontRatio, FStyle, GraphicsUnit.Pixel)
            Else
                F = New Font("Arial", 8 * FontRatio, FStyle, GraphicsUnit.Pixel)
            End If
            CoordinateTesto = CalcolaCoordinateTesto(X, 0, 0, 1, FD, F, C)
            OutlinedPrint(gr, F, C, CoordinateTesto, True)
            F.Dispose()
        Next
    End Sub
    Sub DisegnaIconaBroadcast()
        If VKTV.OGSEnabled Or VKTV.FTPEnabled Then
            lblBroadcast.Image = imlIcone.Images("BroadcastON.png")
        Else
            lblBroadcast.Image = imlIcone.Images("BroadcastOFF.png")
        End If
    End Sub
    Sub DisegnaDecorazioniGoban(Coordinate As Boolean, Interno As Boolean, Optional FStyle As FontStyle = FontStyle.Bold, Optional PietraEvidenziata As Integer = -1, Optional ForzaRettRosso As Boolean = False)
        'costruisce il goban virtuale disegnato su frame
        Dim X As Integer, Y As Integer, Mossa As Integer, DR As Single
        Dim FR As Single
        Dim Grafica As Graphics, IlRaggio As Integer, Pn As Pen
        Dim PG As Point

        FR = 0.92  'rapporto raggio pietra
        picFrame.Tag = ""
        If DG < 0 Then Exit Sub
        ' A zero coordinate at the last intersection means the grid has no points yet, so nothing
        ' is drawn.
        If Me.Goban(DG1, DG1).X = 0 Or Me.Goban(DG1, DG1).Y = 0 Then Exit Sub
        ' If the conversion fails, bmpFrame keeps its previous bitmap.
        Try
            'Grafica come immagine di salvataggio
            If ForzaRettRosso Then
                bmpFrame = CType(picFrame.Image, Bitmap)
            ElseIf chkRettifica.Checked Then
                bmpFrame = FileAttualeQ.ToBitmap()
            Else
                bmpFrame = FileAttuale.ToBitmap()
            End If
        Catch ex As Exception
        End Try
        ' In replay or review, when not analysing, the position after move Numero is shown.
        ' Otherwise the previous one is shown, never below 0.
        If ((Status = S_End) Or (Status = S_Pause)) And (Analisi = 0) Then
            Mossa = Numero
        Else
            Mossa = Math.Max(Numero - 1, 0)
        End If
        Grafica = Graphics.FromImage(bmpFrame)

        If chkDecorazioni.Checked Or Coordinate Or (Status = S_End) Or (Status = S_Pause) Then
            DisegnaCoordinate("S", FStyle, Grafica)
        End If

        'disegno pietre
        If chkDecorazioni.Checked Or Interno Or (Status = S_End) Or (Status = S_Pause) Then
            If chkRettifica.Checked Then
                ' The Integer assignment rounds 10/3 to 3, and DR becomes 2. Stones here sit on a
                ' fixed DQ = 25 pixel lattice offset by one square, and their diameter is FR*25 =
                ' 23.
                IlRaggio = Math.Max(10 / 3, 3)
                DR = Math.Max(2 * IlRaggio / 5, 2) 'raggio evidenziazione pietre ultima mossa
                For X = 0 To DG1
                    For Y = 0 To DG1
                        Select Case Partita.Posizione(X, Y, Mossa)
                            Case 1
                                Pn = New Pen(Color.Black, DR)
                            Case -1
                                Pn = New Pen(Color.White, DR)
                            Case Else
                                Pn = New Pen(Color.Red, DR)
                        End Select
                        ' Points are indexed as X + Y*DG, the same encoding DisegnaPietra uses for
                        ' negative n.
                        If PietraEvidenziata = X + Y * DG Then
                            Pn.Dispose()
                            Pn = New Pen(SystemColors.Highlight, 2 * DR)
                        End If
                        Pn.Alignment = PenAlignment.Center
                        If Partita.Posizione(X, Y, Mossa) = 0 Then
                            PG = QDaFrame(Me.Goban(X, Y))
                            Grafica.DrawLine(Pn, PG.X - IlRaggio, PG.Y, PG.X + IlRaggio + 1, PG.Y)
                            Grafica.DrawLine(Pn, PG.X, PG.Y - IlRaggio, PG.X, PG.Y + IlRaggio + 1)
                        Else
                            PG = New Point((X + 1) * DQ, (Y + 1) * DQ)
                            Grafica.DrawEllipse(Pn, PG.X - FR * DQ / 2, PG.Y - FR * DQ / 2, FR * DQ, FR * DQ)
                        End If
                        Pn.Dispose()
                    Next
                Next
            Else

                '4-5 diametro pietre
                '6-7 pendenza retta goban
                IlRaggio = Math.Max((DimensionePietra(DG1 \ 2, DG1 \ 2, D_LarghezzaEllittica) + DimensionePietra(DG1 \ 2, DG1 \ 2, D_AltezzaEllittica)) / 15, 5)
                DR = Math.Max(2 * IlRaggio / 5, 2) 'raggio evidenziazione pietre ultima mossa
                For X = 0 To DG1
                    For Y = 0 To DG1
                        Select Case Partita.Posizione(X, Y, Mossa)
                            Case 1
                                Pn = New Pen(Color.Black, DR)
                            Case -1
                                Pn = New Pen(Color.White, DR)
                            Case Else
                                Pn = New Pen(Color.Red, DR)
                        End Select
                        If PietraEvidenziata = X + Y * DG Then
                            Pn.Dispose()
                            Pn = New Pen(SystemColors.Highlight, 2 * DR)
                        End If
                        Pn.Alignment = PenAlignment.Center
                        If Partita.Posizione(X, Y, Mossa) = 0 Then
                            ' Empty points get a short cross whose arms follow the local
                            ' horizontal and vertical grid angles, so it lines up with the filmed
                            ' board.
                            Grafica.DrawLine(Pn, CInt(Me.Goban(X, Y).X - IlRaggio * Math.Cos(DimensionePietra(X, Y, D_AngoloAscissaGriglia))), CInt(Me.Goban(X, Y).Y + IlRaggio * Math.Sin(DimensionePietra(X, Y, D_AngoloAscissaGriglia))), CInt(Me.Goban(X, Y).X + IlRaggio * Math.Cos(DimensionePietra(X, Y, D_AngoloAscissaGriglia))), CInt(Me.Goban(X, Y).Y - IlRaggio * Math.Sin(DimensionePietra(X, Y, D_AngoloAscissaGriglia))))
                            'linea che congiunge bordi opposti
                            Grafica.DrawLine(Pn, CInt(Me.Goban(X, Y).X - IlRaggio * Math.Cos(DimensionePietra(X, Y, D_AngoloOrdinataGriglia))), CInt(Me.Goban(X, Y).Y + IlRaggio * Math.Sin(DimensionePietra(X, Y, D_AngoloOrdinataGriglia))), CInt(Me.Goban(X, Y).X + IlRaggio * Math.Cos(DimensionePietra(X, Y, D_AngoloOrdinataGriglia))), CInt(Me.Goban(X, Y).Y - IlRaggio * Math.Sin(DimensionePietra(X, Y, D_AngoloOrdinataGriglia))))

                            If VisualizzareSG Then
                                Grafica.DrawEllipse(Pens.Yellow, Me.Goban(X, Y).X + SG(X, Y).Width - 2, Me.Goban(X, Y).Y + SG(X, Y).Height - 2, 4, 4)
                            End If
                        Else
                            ' The ellipse is centred on the intersection shifted by SG, with axes
                            ' FR times the local spacing on each axis.
                            Grafica.DrawEllipse(Pn, Me.Goban(X, Y).X + SG(X, Y).Width - CInt(FR * DimensionePietra(X, Y, D_LarghezzaEllittica) / 2), _
                                                  CInt(Me.Goban(X, Y).Y + SG(X, Y).Height - FR * DimensionePietra(X, Y, D_AltezzaEllittica) / 2), _
                                                  CInt(FR * DimensionePietra(X, Y, D_LarghezzaEllittica)), _
                                                  CInt(FR * DimensionePietra(X, Y, D_AltezzaEllittica)))
                        End If
                        Pn.Dispose()
                    Next
                Next
            End If
        End If
        If lstMosse.Rows.Count > 1 Then
            If chkMostraFotogramma.Checked Or (Status = S_End) Or (Status = S_Pause) Then
                ' problema: la variabile immagine deve essere globale altrimenti troppe variabili
                FrameRettRosso.Bitmap = bmpFrame
                DisegnaQuadrilateroRosso(Mossa)
            End If
        Else
            If Fase = F_AttesaPrimaBianca Then
                picFrame.Image = bmpFrame
                If picEquazione.Visible Then picEquazione.Visible = False
                picFrame.Refresh()
            End If
        End If

        Grafica.Dispose()
    End Sub
    Private Sub DisegnaFrecciaKifu(ByRef Kifu As Graphics, ByRef f As Font, X As Single, Y As Single, Spessore As Single, Optional Testo As Boolean = False)
        ' freccia come contorno di → messa a cavallo di G
        Dim Ss As Integer, cs As Integer, rs As Integer
        Ss = CInt(Spessore / 2)
        If Ss < 1 Then Ss = 1
        If Not Testo Then
            ' Unless Testo is set, X,Y is the arrow centre and is moved to the text origin.
            X = CSng(X - TextRenderer.MeasureText("→", f).Width / 2 + Spessore * 0.65)
            Y = CSng(Y - TextRenderer.MeasureText("→", f).Height / 2 - Spessore * 0.7)
        End If
        ' The arrow is thickened by drawing it at every integer offset inside a disc of diameter
        ' Spessore. Spessore = 4 gives Ss = 2 and 13 draws.
        For rs = -Ss To Ss
            For cs = -Ss To Ss
                If rs * rs + cs * cs <= Spessore * Spessore / 4 Then Kifu.DrawString("→", f, Brushes.Black, X + rs, Y + cs)
            Next
        Next
    End Sub
    Private Sub DisegnaGrigliaCalibrazione(Mostra As Boolean, Optional Variazione As Boolean = True)
        Dim A As Integer, SpessoreRetta As Integer
        ' The grid is drawn on a clone so FileAttuale stays untouched for later redraws.
        FrameTemporaneo = FileAttuale.Clone()
        If Mostra Then
            ' The yellow button marks a grid that has changed and is not yet confirmed.
            If Variazione Then cmdConfermaGriglia.BackColor = Color.Yellow
            For A = 0 To DG1
                ' Border lines are drawn three pixels thick, inner lines one.
                If A = 0 Or A = DG1 Then SpessoreRetta = 3 Else SpessoreRetta = 1
                CvInvoke.Line(FrameTemporaneo, Goban(A, DG1), Goban(A, 0), New Bgr(Color.Red).MCvScalar, SpessoreRetta)
                CvInvoke.Line(FrameTemporaneo, Goban(0, A), Goban(DG1, A), New Bgr(Color.Red).MCvScalar, SpessoreRetta)
            Next
        End If
        picFrame.Image = FrameTemporaneo.ToBitmap()
        If picEquazione.Visible Then picEquazione.Visible = False
        picFrame.Refresh()
        Application.DoEvents()
    End Sub
    Sub DisegnaMiniGoban(n As Integer, Optional Px As Integer = -1, Optional Py As Integer = -1, Optional EvidenziaLista As Boolean = True)
        Dim W As Integer, X As Integer, Y As Integer, OffsetX As Integer, OffsetY As Integer
        Dim g As Integer, W0 As Integer, Nc As Integer, W1 As Integer
        Nc = 0
        W = 0
        W0 = 0
        W1 = 0
        ' Tag keeps the shown move, never below 0.
        picStones.Tag = Math.Max(0, n)
        ' 247 = 13*19, so boards of 19 and 13 fill the width exactly. With DG = 9, W = 27 and the
        ' 4 leftover pixels are split to centre the grid.
        W = 247 \ DG
        OffsetX = 20 + (247 - DG * W) \ 2
        OffsetY = 20
        ' Each call starts again from a copy of MG(1), so stones from earlier moves do not pile
        ' up.
        MG(2) = MG(1).Clone
        ' Boards of 9 and 13 shift the markers by one pixel.
        If DG = 9 Then W0 = 1
        If DG = 13 Then W1 = 1

        If n >= 0 Then
            For X = 0 To DG1
                For Y = 0 To DG1
                    If Partita.Posizione(X, Y, n) <> 0 Then
                        ' The ROI limits CopyTo to one cell. It must be cleared before the
                        ' rectangles below, which use whole-image coordinates.
                        MG(2).ROI = New Rectangle(OffsetX + X * W, OffsetY + Y * W, W, W)
                        ' Posizione 1 selects MGPietre(1) and -1 selects MGPietre(0).
                        MGPietre((Partita.Posizione(X, Y, n) + 1) \ 2 + Nc).CopyTo(MG(2))
                    End If
                Next
            Next
            MG(2).ROI = Rectangle.Empty
            For g = 0 To ElencoPietreContemporanee(n, True) 'disegazione coppie pietre contemporanee nel minigoban
                CvInvoke.Rectangle(MG(2), New Rectangle(OffsetX + W0 + W1 + ELP(g).X * W + W \ 4, OffsetY + ELP(g).Y * W + W \ 3, 2 * (W \ 4), 2 * (W \ 6)), New Bgr(Color.Red).MCvScalar, -1)
            Next

            If EvidenziaLista Then
                If n >= 0 Then
                    MostraCella(n)
                End If
            End If
        End If
        ' The highlight circle is drawn only when Py is given.
        If Py >= 0 Then
            CvInvoke.Circle(MG(2), New Point(OffsetX + Px * W + W \ 2, OffsetY + Py * W + W \ 2), W \ 2 - 1, New Bgr(SystemColors.Highlight).MCvScalar, 2)
        End If

        picStones.Image = MG(2).ToBitmap
        picStones.Refresh()
    End Sub
    Private Sub DisegnaPietra(ByRef Kifu As Graphics, ByRef f As Font, ByRef Penna As Pen, X As Single, Y As Single, R As Single, col As Integer, n As Integer, Spessore As Single)
        Dim P As String
        Dim B As Brush

        ' col 0 draws a black stone. Any other value draws a white one, with the label in the
        ' opposite colour.
        If col = 0 Then B = Brushes.Black Else B = Brushes.White
        Kifu.FillEllipse(B, X - R, Y - R, 2 * R, 2 * R)
        Kifu.DrawEllipse(Penna, X - R, Y - R, 2 * R, 2 * R)

        If n <> 0 Then
            If n > 0 Then
                P = Format(n, "")
            Else
                ' A negative n encodes a point as x + y*DG. With DG = 19, n = -22 gives column 22
                ' Mod 19 = 3, letter "D", and row 1 + 22 \ 19 = 2, so the label is "D2".
                P = Mid(Coordinate, 1 + (-n Mod DG), 1) & Format(1 + (-n \ DG), "")
            End If
            If col = 0 Then B = Brushes.White Else B = Brushes.Black
            Kifu.DrawString(P, f, B, CSng(X - TextRenderer.MeasureText(P, f).Width / 2 + Spessore / 2), CSng(Y - TextRenderer.MeasureText(P, f).Height / 2))
        End If
    End Sub
End Class
