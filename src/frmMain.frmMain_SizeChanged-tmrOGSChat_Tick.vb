' Handles the main form's events. Resizing lays out picIcona, and a window title typed into
' cboFinestre is looked up to a handle. The move grid lets moves be copied, loaded, edited and
' given warnings through a context menu and a hover label, and mouse positions over picFrame and
' picStones are mapped to image pixels and board intersections. Several handlers share form state:
' Status limits editing to S_Pause or S_End, Pframe and ToolTipP carry the last mouse point into
' click, popup and tooltip code, Evidenzia turns hover highlighting off during a cell edit, and
' lstMosse.Tag passes the pressed button from CellMouseDown to CellContentClick. Tooltips take two
' steps: the mouse-move handlers store ToolTipP and enable tmrHover, whose tick shows it once.
Imports System.Net.Http
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Dnn
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Text.Json
Imports System.Drawing.Imaging
Imports DirectShowLib
Imports System.Numerics
Imports System.Media
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out picIcona in the space between fraPartita and tabContenitore on every resize, and
    ''' refreshes FontRatio.
    ''' </summary>
    Private Sub frmMain_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        Dim SollevamentoIcona As Integer = 0

        If Me.WindowState <> FormWindowState.Minimized And (Status = S_Run Or Status = S_Pause Or Status = S_End) Then
            ' The factor (2·H+393)/1765, with H the control height, is clamped to 0.6..1,
            ' multiplied by 1.6, then scaled by image height over control height. H = 686 gives
            ' 1765/1765 = 1, so 1.6. H = 300 gives 993/1765 ≈ 0.56, clamped to 0.6, so 0.96. The
            ' image is read here, so picFrame.Image must be set whenever Status is Run, Pause or
            ' End and the window is not minimised.
            FontRatio = 1.6 * Math.Min(Math.Max((2 * picFrame.Height + 393) / 1765, 0.6), 1) * picFrame.Image.Height / picFrame.Height
        End If

        'GRAFICA/IconaGrandeAdattaMargine
        Dim LatoIcona As Integer = tabContenitore.Top - fraPartita.Top - fraPartita.Height - 3 * picIcona.MinimumSize.Height \ 4 'Amplio di qualche pixel per ridurre il problema dell'opacità-alfa con DrawToBitmap

        ' LatoIcona is the gap below fraPartita less three quarters of the icon's
        ' MinimumSize.Height, with the product taken before the integer division, so 16 gives 12.
        ' A gap of 24 px or less hides the icon instead.
        If LatoIcona > 24 Then
            ' Both statements after Then are conditional: above 96 px, and with Analisi not
            ' negative, the icon grows by 2 px and is lifted by one.
            If LatoIcona > 96 And Analisi >= 0 Then SollevamentoIcona = 1 : LatoIcona += 2
            picIcona.Width = LatoIcona : picIcona.Height = LatoIcona
            ' Centres the icon horizontally under fraPartita, one pixel to the left.
            picIcona.Left = fraPartita.Left + (fraPartita.Width - picIcona.Width) \ 2 - 1
            ' The middle term is zero unless the control clamped Width or Height to its
            ' MinimumSize or MaximumSize. SollevamentoIcona lifts the enlarged icon by one pixel.
            picIcona.Top = fraPartita.Top + fraPartita.Height + (LatoIcona - picIcona.Height) \ 2 + picIcona.MinimumSize.Height - SollevamentoIcona
            ' VisualizzaTachimetro runs only when the icon is at least LatoTachimetroMinimo wide;
            ' a narrower icon shows the PictureBox's InitialImage.
            If picIcona.Width >= LatoTachimetroMinimo Then
                VisualizzaTachimetro(0)
            Else
                picIcona.Image = picIcona.InitialImage
            End If
            ' Visible is written only when it changes, here and in the hide branch.
            If Not picIcona.Visible Then picIcona.Visible = True
        Else
            If picIcona.Visible Then picIcona.Visible = False
        End If

        BarraDiStato("", True, False)
    End Sub

    ''' <summary>
    ''' Looks up a window handle with FindWindow from the title alone, since no class is given. A
    ''' zero handle, from empty text or no match, skips the rest, and CalcolaRitaglio runs either
    ''' way.
    ''' </summary>
    Private Sub cboFinestre_TextChanged(sender As Object, e As EventArgs) Handles cboFinestre.TextChanged

        If String.IsNullOrEmpty(Me.cboFinestre.Text) Then
            Me.hWnd = IntPtr.Zero
        Else
            Me.hWnd = FindWindow(Nothing, Me.cboFinestre.Text)
        End If

        If Me.hWnd <> IntPtr.Zero Then
            LiveForm = Me.cboFinestre.Text
            ' Only the window saved in WCD gets its stored clipping and offset back; any other
            ' title keeps the current Ritaglio and Offset.
            If Me.LiveForm = WCD.WindowName Then
                Ritaglio = WCD.Clipping
                Offset = WCD.Offset
            End If
            ' The source restarts after this text's own handling: run inside it, its DoEvents
            ' take the next typed key into Mono's completion, which then reads a match list emptied
            ' meanwhile and ends the program.
            Me.BeginInvoke(New EventHandler(AddressOf cboWebcam_SelectedIndexChanged), Me, EventArgs.Empty)
        End If

        CalcolaRitaglio()

    End Sub

    ''' <summary>
    ''' Hover colour for the label, put back to ControlText by MouseLeave.
    ''' </summary>
    Private Sub lblBroadcast_MouseEnter(sender As Object, e As EventArgs) Handles lblBroadcast.MouseEnter
        lblBroadcast.ForeColor = SystemColors.HotTrack

    End Sub

    Private Sub lblBroadcast_MouseLeave(sender As Object, e As EventArgs) Handles lblBroadcast.MouseLeave
        lblBroadcast.ForeColor = SystemColors.ControlText

    End Sub

    Private Sub lblIngrandimento_Click(sender As Object, e As EventArgs) Handles lblIngrandimento.Click

        IngrandimentoFrame(False, False)

    End Sub

    ''' <summary>
    ''' An unset fraFrame.Tag converts to 0 and so selects the "+" image; 2 or more selects "-". The
    ''' Blu images are used on hover and the Nero ones, in MouseLeave, at rest.
    ''' </summary>
    Private Sub lblIngrandimento_MouseEnter(sender As Object, e As EventArgs) Handles lblIngrandimento.MouseEnter
        If CInt(fraFrame.Tag) < 2 Then
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu+.png")
        Else
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoBlu-.png")
        End If

    End Sub

    Private Sub lblIngrandimento_MouseLeave(sender As Object, e As EventArgs) Handles lblIngrandimento.MouseLeave
        If CInt(fraFrame.Tag) < 2 Then
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero+.png")
        Else
            lblIngrandimento.Image = imlIcone.Images("lblIngrandimentoNero-.png")
        End If

    End Sub

    ''' <summary>
    ''' Hover highlighting is turned off while a cell is edited, so CellEnter and CellMouseEnter
    ''' leave other rows alone. The row being edited stays highlighted, and CellEndEdit turns
    ''' highlighting back on.
    ''' </summary>
    Private Sub lstMosse_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles lstMosse.CellBeginEdit
        Evidenzia = False
        EvidenziaCella(e.RowIndex, True)

    End Sub

    ''' <summary>
    ''' A header click (row index below 0) copies the whole list. A click on a move row, allowed
    ''' only in S_Pause or S_End, decorates the board and mini board for that move. When Analisi is
    ''' A_File, it also loads the move's frame first.
    ''' </summary>
    Private Sub lstMosse_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellClick

        Dim I, B As Integer
        Dim M As String = ""
        Dim ADG As Point

        If e.RowIndex < 0 Then
            ' The bound Count - 2 leaves out the last row, the grid's new-row line. Each line is
            ' the move number right-aligned in four characters, then the move text, so "7" becomes
            ' "   7".
            For I = 0 To lstMosse.Rows.Count - 2 'Copia negli appunti di tutte le mosse
                M = M & Strings.Right("    " & Trim(lstMosse.Item(0, I).Value), 4) & lstMosse.Item(1, I).Value & vbCrLf
            Next
            Try
                ' Clipboard.SetText throws on an empty string, so an empty list copies nothing;
                ' any other clipboard failure gives a beep.
                If Not String.IsNullOrEmpty(M) Then
                    Clipboard.SetText(M)
                End If
            Catch ex As Exception
                Beep()
            End Try
            Exit Sub
        End If

        ' The new-row line has no move behind it, and outside S_Pause and S_End a click does
        ' nothing.
        If e.RowIndex = lstMosse.Rows.Count - 1 Or (Status <> S_Pause And Status <> S_End) Then Exit Sub

        ' When Analisi is A_File, a click on the number column loads the frame stored for that
        ' move and puts back the vertices recorded with it.
        If e.ColumnIndex = 0 And Analisi = A_File Then
            Numero = e.RowIndex
            If Not LoadFrame(Partita.Fotogramma(Numero)) Then Beep()
            ' IndiceFotogramma may fall outside the trackbar range, so it is clamped; assigning an
            ' out-of-range Value would throw.
            trbMosse.Value = Math.Min(Math.Max(IndiceFotogramma(), trbMosse.Minimum), trbMosse.Maximum)
            ' Copies the four corner entries, (0,0), (0,DG1), (DG1,0) and (DG1,DG1), from
            ' Partita.Vertici for move Numero.
            For I = 0 To 1
                For B = 0 To 1
                    Goban(I * DG1, B * DG1) = Partita.Vertici(I, B, Numero)
                Next B
            Next I
            ' The grid is rebuilt from those corners before it is copied to GobanAsync.
            ' BirapportoVertici is taken as confirmed only after InizializzaBirapporti has run.
            CalcolaGrigliaDaVertici(Goban, True, True)
            CopiaGoban(Goban, GobanAsync)
            InizializzaBirapporti()
            BirapportoVerticiConfermato = BirapportoVertici
            InizializzaRitagli()
            PdV7D = PdV()
        End If

        ' The move text becomes board coordinates, which the decoration call takes as one index X
        ' + Y·DG; with DG = 19, (3,15) gives 3 + 285 = 288.
        ADG = Go2XY(lstMosse.Rows(e.RowIndex).Cells(1).Value)
        DisegnaDecorazioniGoban(True, True, FontStyle.Bold, ADG.X + ADG.Y * DG, False)
        ' Numero changes only in the A_File branch above; otherwise the mini board is drawn for
        ' the move number it already held.
        DisegnaMiniGoban(Numero, ADG.X, ADG.Y, False)
        Enabler(True, False, False)

    End Sub

    ''' <summary>
    ''' Only the move column of a real row starts an edit, and only in S_Pause or S_End. The cell's
    ''' ReadOnly is cleared first so BeginEdit can open it.
    ''' </summary>
    Private Sub lstMosse_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellContentClick

        If e.ColumnIndex = 0 Or e.RowIndex < 0 Then Exit Sub
        ' Mono raises this for the right button too, whose menu must leave the text as it is.
        If sender Is lstMosse AndAlso Equals(lstMosse.Tag, MouseButtons.Right) Then Exit Sub

        If (Status = S_Pause Or Status = S_End) Then
            lstMosse.Item(e.ColumnIndex, e.RowIndex).ReadOnly = False
            lstMosse.BeginEdit(True)
        End If

    End Sub

    Private Sub lstMosse_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellEndEdit

        ' An emptied cell becomes a pass in the colour of that move number and is flagged
        ' I_PassoDaVerificare; any other text clears every warning on the row.
        If String.IsNullOrEmpty(Trim(lstMosse.Item(e.ColumnIndex, e.RowIndex).Value)) Then
            lstMosse.Item(e.ColumnIndex, e.RowIndex).Value = " " & ColoreMossa(NumeroMossa(e.RowIndex)) & ": " & D("Pass", -1)
            Partita.Avvisi(e.RowIndex) = I_PassoDaVerificare
        Else
            Partita.Avvisi(e.RowIndex) = 0
        End If

        ' A text that fails the syntax check is refused: the row's move is written back.
        If Not CheckSintassiLista() Then Beep() : lstMosse.Item(1, e.RowIndex).Value = " " & XY2Go(Partita.Mossa(e.RowIndex).X, Partita.Mossa(e.RowIndex).Y, NumeroMossa(e.RowIndex))

        ' The position and the list are rebuilt only when the parsed point differs from the stored
        ' move, so re-entering the same move rebuilds nothing.
        Dim ADG As Point = Go2XY(lstMosse.Item(1, e.RowIndex).Value)
        If Partita.Mossa(e.RowIndex) <> ADG Then
            Partita.Mossa(e.RowIndex) = ADG
            RicostruzionePosizioneELista(True)
        End If

        ' Every edit reruns HandicapDaLista, HandicapSet and RicoloraLista, whether or not the
        ' move changed.
        H = HandicapDaLista(True)
        HandicapSet(H)
        RicoloraLista(True)
        ' The rebuild shows the new-row line as current, and Mono, which takes the current cell
        ' for the edited one, would then commit that line as a move: the edited row comes back.
        lstMosse.CurrentCell = lstMosse.Item(1, e.RowIndex)

        ' Highlighting is switched back on, matching CellBeginEdit, for the row made current
        ' above.
        Evidenzia = True
        EvidenziaCella(lstMosse.CurrentCell.RowIndex, True)

    End Sub

    ''' <summary>
    ''' CellEnter needs Evidenzia but CellLeave does not, so leaving a cell clears its highlight
    ''' even during an edit.
    ''' </summary>
    Private Sub lstMosse_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellEnter

        If (Status = S_Pause Or Status = S_End) AndAlso Evidenzia Then EvidenziaCella(e.RowIndex, True)

    End Sub

    Private Sub lstMosse_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellLeave

        If (Status = S_Pause Or Status = S_End) Then EvidenziaCella(e.RowIndex, False)

    End Sub

    ''' <summary>
    ''' Runs for every button: it empties the popup and stores the button in lstMosse.Tag, which
    ''' CellContentClick reads. The menu is filled only for a right click on a move row, rows 0 to
    ''' Count - 2.
    ''' </summary>
    Private Sub lstMosse_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles lstMosse.CellMouseDown

        cmsPopup.Items.Clear()
        lstMosse.Tag = e.Button
        If e.Button = MouseButtons.Right AndAlso
              Not (e.RowIndex < 0 Or e.RowIndex > lstMosse.Rows.Count - 2) Then
            Dim I As Integer
            cmsPopup.Items.Add(D("&Cancel", -1).Replace("&", ""), imlIcone.Images("Cancel.png"))
            cmsPopup.Items.Add(New ToolStripSeparator)
            ' The loop stops one short of UBound, so the last split element never becomes an item.
            ' If AvvisiTestuali returns "A|B|", the split has three elements and two items are
            ' added; with UBound 2, "Remove all warnings" is offered too. A single warning gives
            ' UBound 1: one item, a separator and no such entry.
            Dim Avvisi() As String = AvvisiTestuali(Partita.Avvisi(e.RowIndex), D("Remove warning: ", -1), "|").Split("|")
            For I = 0 To UBound(Avvisi) - 1
                ' The "certain move" warning gets the NotOK icon and every other warning the
                ' DeleteWarning icon; all of them call EliminaAvvisi.
                If Avvisi(I) = D("Remove warning: ", -1) & D("certain move", -1) Then
                    cmsPopup.Items.Add(Avvisi(I), imlIcone.Images("NotOK.png"), AddressOf EliminaAvvisi)
                Else
                    cmsPopup.Items.Add(Avvisi(I), imlIcone.Images("DeleteWarning.png"), AddressOf EliminaAvvisi)
                End If
                ' The row index is stored in the item's Tag for the handler it calls.
                cmsPopup.Items.Item(cmsPopup.Items.Count - 1).Tag = e.RowIndex
            Next
            If UBound(Avvisi) > 0 Then cmsPopup.Items.Add(New ToolStripSeparator)
            If UBound(Avvisi) > 1 Then
                cmsPopup.Items.Add(D("Remove all warnings", -1), imlIcone.Images("Delete.png"), AddressOf EliminaAvvisi)
                cmsPopup.Items.Item(cmsPopup.Items.Count - 1).Tag = e.RowIndex
                cmsPopup.Items.Add(New ToolStripSeparator)
            End If
            ' The mark-as-certain entry appears only while the row lacks the I_MossaAffidabile
            ' bit.
            If (Partita.Avvisi(e.RowIndex) And I_MossaAffidabile) = 0 Then
                cmsPopup.Items.Add(New ToolStripSeparator)
                cmsPopup.Items.Add(D("Mark this move (???) as certain", -1).Replace(" (???)", ""), imlIcone.Images("OK.png"), AddressOf PopupMossaAffidabile)
                cmsPopup.Items.Item(cmsPopup.Items.Count - 1).Tag = e.RowIndex
            End If
            ' A last, disabled item shows the move number and text as a caption.
            cmsPopup.Items.Add(Trim(lstMosse.Rows(e.RowIndex).Cells(0).Value.ToString & lstMosse.Rows(e.RowIndex).Cells(1).Value.ToString))
            cmsPopup.Items.Item(cmsPopup.Items.Count - 1).Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Shows lblToolTip to the left of the grid, level with the hovered row, only for a move with
    ''' warnings; a row without any hides and resets the label. It returns early for header cells
    ''' and for a grid holding only the new-row line.
    ''' </summary>
    Private Sub lstMosse_CellMouseEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellMouseEnter

        If (e.RowIndex < 0) Or (lstMosse.Rows.Count() < 2) Then Exit Sub
        If Evidenzia And (Status = S_Pause Or Status = S_End) Then EvidenziaCella(e.RowIndex, True)
        Dim Avviso As Integer = Partita.Avvisi(e.RowIndex)
        If Avviso <> 0 Then
            Dim S As String = Trim(CStr(lstMosse.Rows(e.RowIndex).Cells(0).Value) & CStr(lstMosse.Rows(e.RowIndex).Cells(1).Value))
            ' Short colour prefixes such as "W:" are replaced by the full colour name.
            S = S.Replace(D("W", -1) & ":", D("White", -1) & ":").Replace(D("B", -1) & ":", D("Black", -1) & ":")
            S = S & AvvisiTestuali(Avviso, vbCrLf, ";")
            ' The Mid statement replaces the final ";" with "." in place.
            If S.EndsWith(";") Then Mid(S, Len(S), 1) = "."
            If lblToolTip.TextAlign <> ContentAlignment.MiddleLeft Then lblToolTip.TextAlign = ContentAlignment.MiddleLeft
            If lblToolTip.Text <> S Then lblToolTip.Text = S
            ' The label's right edge overlaps the grid's left edge by one pixel, and it takes the
            ' hovered cell's colours.
            lblToolTip.Left = lstMosse.Left - lblToolTip.Width + 1
            lblToolTip.Top = lstMosse.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False).Top - 2
            lblToolTip.BackColor = ColoriCella(e.RowIndex, True).Sfondo : lblToolTip.ForeColor = ColoriCella(e.RowIndex, True).Testo
            If Not lblToolTip.Visible Then lblToolTip.Visible = True
        Else
            If lblToolTip.Visible Then
                lblToolTip.Visible = False
                If Not String.IsNullOrEmpty(lblToolTip.Text) Then lblToolTip.Text = ""
                If lblToolTip.TextAlign <> ContentAlignment.MiddleCenter Then lblToolTip.TextAlign = ContentAlignment.MiddleCenter
            End If
        End If

    End Sub

    ''' <summary>
    ''' Highlight removal is gated as in CellLeave. The label is hidden and its text and centred
    ''' alignment are restored, the same reset as in CellMouseEnter.
    ''' </summary>
    Private Sub lstMosse_CellMouseLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellMouseLeave

        If Status = S_Pause Or Status = S_End Then EvidenziaCella(e.RowIndex, False)

        If lblToolTip.Visible Then
            lblToolTip.Visible = False
            If lblToolTip.TextAlign <> ContentAlignment.MiddleCenter Then lblToolTip.TextAlign = ContentAlignment.MiddleCenter
            If Not String.IsNullOrEmpty(lblToolTip.Text) Then lblToolTip.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Any change of a value or of the row count reruns EnablerPostBianca.
    ''' </summary>
    Private Sub lstMosse_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstMosse.CellValueChanged

        EnablerPostBianca()

    End Sub

    Private Sub lstMosse_RowsAdded(sender As Object, e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles lstMosse.RowsAdded

        EnablerPostBianca()

    End Sub

    Private Sub lstMosse_RowsRemoved(sender As Object, e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles lstMosse.RowsRemoved

        EnablerPostBianca()

    End Sub

    Private Sub lstMosse_SelectionChanged(sender As Object, e As System.EventArgs) Handles lstMosse.SelectionChanged

        EnablerAddDel()

    End Sub

    ''' <summary>
    ''' One handler serves both buttons, so a single switch can run it twice. Traduzione gets the
    ''' chosen value (it or en) and the previous one before L is updated; a second run passes the
    ''' same value twice.
    ''' </summary>
    Private Sub optLingua_CheckedChanged(sender As Object, e As EventArgs) Handles optIT.CheckedChanged, optEN.CheckedChanged

        Dim Lingua As Integer
        If optIT.Checked Then Lingua = it Else Lingua = en

        Traduzione(Lingua, L)
        L = Lingua
        EnablerPostBianca()

    End Sub

    ''' <summary>
    ''' Acts only for the button that became checked, so the pair's two events cause a single
    ''' update. cmdWebcam is enabled only when optWebcam is checked and cboWebcam has a selection.
    ''' </summary>
    Private Sub optVideo_CheckedChanged(sender As Object, e As EventArgs) Handles optWebcam.CheckedChanged, optFile.CheckedChanged

        If CType(sender, RadioButton).Checked Then
            If optFile.Checked Then cmdWebcam.Enabled = False Else cmdWebcam.Enabled = cboWebcam.SelectedIndex >= 0
            SorgenteVideo(optFile.Checked Or optWebcam.Checked)
        End If

    End Sub

    ''' <summary>
    ''' While cmdPosizioneNero is shown, the click picks the side nearest Pframe, the point stored
    ''' by MouseDown. The midpoints of the top, bottom, right and left board edges stand for N, S, E
    ''' and W. The comparison is strict, so a tie keeps the earlier side in that order.
    ''' </summary>
    Private Sub picFrame_Click(sender As Object, e As EventArgs) Handles picFrame.Click

        IngrandimentoFrame(True, False)
        If cmdPosizioneNero.Visible Then
            Dim Dist, Min As Double
            Min = Modulo(Pframe, Goban(DG1 \ 2, 0))
            PosN = "N"
            Dist = Modulo(Pframe, Goban(DG1 \ 2, DG1))
            If Dist < Min Then Min = Dist : PosN = "S"
            Dist = Modulo(Pframe, Goban(DG1, DG1 \ 2))
            If Dist < Min Then Min = Dist : PosN = "E"
            Dist = Modulo(Pframe, Goban(0, DG1 \ 2))
            If Dist < Min Then PosN = "W"
            DisegnaPosN(False)
        End If

    End Sub

    ''' <summary>
    ''' Control coordinates are scaled per axis to image pixels: a 1280-pixel-wide image in a
    ''' 640-pixel control turns e.X = 100 into 200. ToolTipP is computed only when DG &gt; 0, and it
    ''' goes through FrameDaQ first when chkRettifica is checked.
    ''' </summary>
    Private Sub picFrame_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picFrame.MouseDown

        If Object.Equals(picFrame.Image, Nothing) Then Exit Sub
        Pframe.X = e.X * picFrame.Image.Width / picFrame.Width
        Pframe.Y = e.Y * picFrame.Image.Height / picFrame.Height
        If (DG > 0) Then
            If chkRettifica.Checked Then
                ToolTipP = PdVGobanDaFrame(FrameDaQ(New Point(Pframe.X, Pframe.Y)), LatoOrtogonale)
            Else
                ToolTipP = PdVGobanDaFrame(Pframe, LatoOrtogonale)
            End If
        End If

        If Not Object.Equals(picFrame.Image, Nothing) Then
            If Pframe.X < 0 Or Pframe.Y < 0 Then 'Per il menù contestuale viene doppiamente settato, prima qua e poi nel MouseClick dell'immagine
                Pframe.X = e.X * picFrame.Image.Width / picFrame.Width
                Pframe.Y = e.Y * picFrame.Image.Height / picFrame.Height
            End If
            ' While cmdConfermaGriglia is shown, the click calls Ricalibra at the rounded pixel,
            ' draws the zoom and moves the cursor onto the centre of picStones.
            ' AnnullaRipristinoMiniGoban stops the MouseLeave raised by that jump from calling
            ' RipristinaMiniGoban.
            If cmdConfermaGriglia.Visible Then
                Ricalibra(Point.Round(Pframe))
                DisegnaZoom(New Point(e.X, e.Y), True, True)
                lblToolTip.Left = fraPartita.Left + picStones.Left + picStones.Width \ 2 + 8
                lblToolTip.Top = fraPartita.Top + picStones.Top + picStones.Height \ 2 + 18
                AnnullaRipristinoMiniGoban = True
                ' Half the width difference between form and client is taken as the side border.
                ' The client top is Top plus the whole height difference less that border, so
                ' differences of 16 and 39 put the client 8 px right of Left and 31 px below Top.
                Cursor.Position = New Point(Left + (Width - ClientSize.Width) \ 2 + fraPartita.Left + picStones.Left + picStones.Width \ 2,
                                            Top + Height - ClientSize.Height - (Width - ClientSize.Width) \ 2 + fraPartita.Top + picStones.Top + picStones.Height \ 2)
            Else
                ' Otherwise a click opens the board popup for the point under the mouse.
                If DG > 0 Then CreazionePopupGoban(Point.Round(ToolTipP))
            End If
        End If

    End Sub

    ''' <summary>
    ''' The flag covers one leave only and is cleared every time.
    ''' </summary>
    Private Sub picFrame_MouseLeave(sender As Object, e As EventArgs) Handles picFrame.MouseLeave

        If cmdConfermaGriglia.Visible Then
            If Not AnnullaRipristinoMiniGoban Then RipristinaMiniGoban()
        Else
            EliminaToolTip()
        End If
        AnnullaRipristinoMiniGoban = False

    End Sub

    ''' <summary>
    ''' Returns while the wait cursor is shown, when there is no image, or when DG is negative; a DG
    ''' of zero passes. Pframe is refreshed even when Status is S_Kifu, before that check returns.
    ''' </summary>
    Private Sub picFrame_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picFrame.MouseMove
        If Me.Cursor = Cursors.WaitCursor Or Object.Equals(picFrame.Image, Nothing) Or DG < 0 Then Exit Sub
        Pframe.X = e.X * picFrame.Image.Width / picFrame.Width
        Pframe.Y = e.Y * picFrame.Image.Height / picFrame.Height
        If Status = S_Kifu Or CStr(Me.picFrame.Tag) = "Kifu" Then Exit Sub

        ' The zoom follows the mouse while cmdConfermaGriglia is shown, and only while e.X is
        ' inside the control width.
        If cmdConfermaGriglia.Visible AndAlso (DG > 0 And e.X < picFrame.Width) Then DisegnaZoom(New Point(e.X, e.Y), False, False)

        ' With the label's Tag at "Show", the label is placed 8 px right of and 18 px below the
        ' pointer, ToolTipP is recomputed and tmrHover is enabled; its tick shows the tooltip.
        If CStr(Me.lblToolTip.Tag) = "Show" Then
            lblToolTip.Left = fraFrame.Left + picFrame.Left + e.X + 8
            lblToolTip.Top = fraFrame.Top + picFrame.Top + e.Y + 18
            If chkRettifica.Checked Then
                ToolTipP = PdVGobanDaFrame(FrameDaQ(New Point(Pframe.X, Pframe.Y)), LatoOrtogonale)
            Else
                ToolTipP = PdVGobanDaFrame(Pframe, LatoOrtogonale)
            End If
            tmrHover.Enabled = True
        Else
            EliminaToolTip()
        End If

    End Sub

    ''' <summary>
    ''' picEquazione keeps the aspect of frmAbout's equation image within two thirds of the frame
    ''' width or one third of its height, whichever binds, plus 4 px. With a 300×100 image and a
    ''' 782×507 frame, 521 is not below 507, so the height is 4 + 169 = 173 and the width 4 + 507 =
    ''' 511. In VB, * binds tighter than \, so products are taken before the integer division.
    ''' </summary>
    Private Sub picFrame_SizeChanged(sender As Object, e As EventArgs) Handles picFrame.SizeChanged

        'Dimensioni iniziali: 507,782 o Width = 1.54 * Height
        If 2 * picFrame.Width \ 3 < picFrame.Height * frmAbout.picEquazione.Image.Width \ (3 * frmAbout.picEquazione.Image.Height) Then
            picEquazione.Width = 4 + 2 * picFrame.Width \ 3
            picEquazione.Height = 4 + picEquazione.Width * frmAbout.picEquazione.Image.Height \ frmAbout.picEquazione.Image.Width
        Else
            picEquazione.Height = 4 + picFrame.Height \ 3
            picEquazione.Width = 4 + picFrame.Height * frmAbout.picEquazione.Image.Width \ (3 * frmAbout.picEquazione.Image.Height)
        End If
        picEquazione.Left = 2 + (picFrame.Width - picEquazione.Width) \ 2
        picEquazione.Top = 7 + (picFrame.Height - picEquazione.Height) \ 2

        ' Both buttons are centred on the frame.
        cmdPosizioneNero.Top = (picFrame.Height - cmdPosizioneNero.Height) \ 2
        cmdPosizioneNero.Left = (picFrame.Width - cmdPosizioneNero.Width) \ 2

        cmdAvviso.Top = (picFrame.Height - cmdAvviso.Height) \ 2
        cmdAvviso.Left = (picFrame.Width - cmdAvviso.Width) \ 2

    End Sub

    ''' <summary>
    ''' The mini board spreads 247 pixels over DG lines after a 20-pixel margin. With DG = 19, Lato
    ''' = 13 and Offset = 26, so x = 60 gives (60 - 26)/13 ≈ 2.6, rounded to intersection 3 when the
    ''' Point is built.
    ''' </summary>
    Private Sub picStones_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picStones.MouseDown

        Dim Lato, Offset As Integer
        Dim ADG As Integer, PZG As Point
        Lato = 247 / DG
        Offset = 20 + Lato \ 2 'is the center of the top left intersection in an empty goban
        CreazionePopupGoban(New Point((e.X - Offset) / Lato, (e.Y - Offset) / Lato))

        ' While cmdConfermaGriglia is shown, a click in the zoom is mapped back to the image. Its
        ' offset from the centre of picStones, divided by Zoom, is added to the vertex nearest
        ' UltimoZoom, and each axis is clamped to the frame size. With Zoom 4, a click 20 px right
        ' of centre lands 5 px right of that vertex.
        If cmdConfermaGriglia.Visible AndAlso (UltimoZoom.X >= 0 And UltimoZoom.Y >= 0) Then
            ADG = VerticeVicino(UltimoZoom)
            PZG.X = Math.Max(0, Math.Min(CType(FileAttuale, CvArray(Of Byte)).Width - 1, CInt((e.X - picStones.Width \ 2) / Zoom + VerticeGobanDaInteger(ADG).X)))
            PZG.Y = Math.Max(0, Math.Min(CType(FileAttuale, CvArray(Of Byte)).Height - 1, CInt((e.Y - picStones.Height \ 2) / Zoom + VerticeGobanDaInteger(ADG).Y)))
            Ricalibra(PZG)
            ' The zoom is redrawn at the control position of the new point, the inverse of
            ' MouseDown's scaling. The cursor returns to the centre so the next click is again
            ' relative to it.
            DisegnaZoom(New PointF(PZG.X * picFrame.Width / picFrame.Image.Width,
                                   PZG.Y * picFrame.Height / picFrame.Image.Height), True, True)
            Cursor.Position = New Point(Left + (Width - ClientSize.Width) \ 2 + fraPartita.Left + picStones.Left + picStones.Width \ 2,
                                            Top + Height - ClientSize.Height - (Width - ClientSize.Width) \ 2 + fraPartita.Top + picStones.Top + picStones.Height \ 2)
        End If

    End Sub

    Private Sub picStones_MouseLeave(sender As Object, e As EventArgs) Handles picStones.MouseLeave

        EliminaToolTip()

    End Sub

    ''' <summary>
    ''' While cmdConfermaGriglia is hidden, ToolTipP is the intersection under the pointer, using
    ''' the same mapping as MouseDown; otherwise it keeps the value set over picFrame.
    ''' </summary>
    Private Sub picStones_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles picStones.MouseMove
        If Me.Cursor = Cursors.WaitCursor Then Exit Sub

        If Not cmdConfermaGriglia.Visible Then
            Dim Lato, Offset As Integer
            Lato = 247 / DG
            Offset = 20 + Lato \ 2 'is the center of the top left intersection in an empty goban
            ToolTipP.X = (e.X - Offset) / Lato
            ToolTipP.Y = (e.Y - Offset) / Lato
        End If

        If CStr(Me.lblToolTip.Tag) = "Show" Then
            lblToolTip.Left = fraPartita.Left + picStones.Left + e.X + 8
            lblToolTip.Top = fraPartita.Top + picStones.Top + e.Y + 18
            tmrHover.Enabled = True
        Else
            EliminaToolTip()
        End If

    End Sub

    ''' <summary>
    ''' cmdArresta shows a countdown as a negative number raised by one per tick, so "-3" stops the
    ''' timer on the third tick. Val reads an empty text as 0, so that stops on the first tick.
    ''' </summary>
    Private Sub tmrArresta_Tick(sender As Object, e As EventArgs) Handles tmrArresta.Tick

        cmdArresta.Text = Format(Val(cmdArresta.Text) + 1)
        If Val(cmdArresta.Text) >= 0 Then
            tmrArresta.Enabled = False : cmdArresta.Enabled = False : cmdArresta.Text = ""
            If Status = S_Kifu Then
                ' While Status is S_Kifu the tick waits, pumping messages every Pausa ms so other
                ' handlers can change Status; Semaforo is set only after that.
                While Status = S_Kifu
                    Application.DoEvents()
                    Thread.Sleep(Pausa)
                End While
            End If
            Semaforo = -1
        End If

    End Sub

    ''' <summary>
    ''' The timer is switched off first, so each enabling yields one tooltip.
    ''' </summary>
    Private Sub tmrHover_Tick(sender As Object, e As EventArgs) Handles tmrHover.Tick

        tmrHover.Enabled = False
        ToolTipFrame(ToolTipP)

    End Sub

    ''' <summary>
    ''' Builds "label: value | label: value" from the non-empty fields in a fixed order, and any
    ''' exception empties the whole text. A rank without a name still appears: B becomes " [3d]",
    ''' trimmed to "[3d]".
    ''' </summary>
    Private Sub tmrOGSChat_Tick(sender As Object, e As EventArgs) Handles tmrOGSChat.Tick

        Dim DatiPartita As String = ""
        Dim B, N As String

        Try
            If Not String.IsNullOrEmpty(txtBianco.Text) Then B = txtBianco.Text Else B = ""
            If Not String.IsNullOrEmpty(cboRankBianco.Text) Then B = B & " [" & cboRankBianco.Text & "]"
            If Not String.IsNullOrEmpty(B) Then DatiPartita = DatiPartita & VKTV.OGSWhiteUsername & ": " & Trim(B) & " | "
            If Not String.IsNullOrEmpty(txtTeamBianco.Text) Then DatiPartita = DatiPartita & D("White team", -1) & ": " & txtTeamBianco.Text & " | "
            If Not String.IsNullOrEmpty(txtNero.Text) Then N = txtNero.Text Else N = ""
            If Not String.IsNullOrEmpty(cboRankNero.Text) Then N = N & " [" & cboRankNero.Text & "]"
            If Not String.IsNullOrEmpty(N) Then DatiPartita = DatiPartita & VKTV.OGSBlackUsername & ": " & Trim(N) & " | "
            If Not String.IsNullOrEmpty(txtTeamNero.Text) Then DatiPartita = DatiPartita & D("Black team", -1) & ": " & txtTeamNero.Text & " | "
            If Not String.IsNullOrEmpty(cboRegoleV.Text) Then DatiPartita = DatiPartita & D("&Rules:", -1).Replace("&", "") & " " & cboRegoleV.Text & " | "
            If Not String.IsNullOrEmpty(cboKomi.Text) Then DatiPartita = DatiPartita & D("Komi:", -1) & " " & cboKomi.Text & " | "
            If Not String.IsNullOrEmpty(cboHandicap.Text) Then DatiPartita = DatiPartita & D("&Handicap", -1).Replace("&", "") & ": " & cboHandicap.Text & " | "
            If Not String.IsNullOrEmpty(txtTempo.Text) Then DatiPartita = DatiPartita & D("Main time (seconds):", -1) & " " & txtTempo.Text & " | "
            If Not String.IsNullOrEmpty(txtByoyomi.Text) Then DatiPartita = DatiPartita & D("Byo-yomi:", -1) & " " & txtByoyomi.Text & " | "
            If Not String.IsNullOrEmpty(txtLuogo.Text) Then DatiPartita = DatiPartita & D("Place:", -1) & " " & txtLuogo.Text & " | "
            If Not String.IsNullOrEmpty(txtData.Text) Then DatiPartita = DatiPartita & D("Date (yyyy-mm-dd):", -1) & " " & txtData.Text & " | "
            If Not String.IsNullOrEmpty(txtEvento.Text) Then DatiPartita = DatiPartita & D("Event: ", -1) & txtEvento.Text & " | "
            If Not String.IsNullOrEmpty(txtTurno.Text) Then DatiPartita = DatiPartita & D("Round:", -1) & " " & txtTurno.Text & " | "
            If Not String.IsNullOrEmpty(txtTitolo.Text) Then DatiPartita = DatiPartita & D("Game name:", -1) & " " & txtTitolo.Text & " | "
            If Not String.IsNullOrEmpty(cboEsito.Text) Then DatiPartita = DatiPartita & D("Result:", -1) & " " & cboEsito.Text & " | "
        Catch ex As Exception
            DatiPartita = ""
        End Try
        ' The header prefix is added only when some field was filled, so an empty form gives an
        ' empty message.
        If Not String.IsNullOrEmpty(DatiPartita) Then DatiPartita = "[" & D("Game details", -1) & "] " & DatiPartita
        If DatiPartita.EndsWith(" | ") Then DatiPartita = Strings.Left(DatiPartita, Len(DatiPartita) - 3) 'Toglie il separatore
        ' The message is replaced only when the text changed. A changed non-empty text is marked
        ' unsent, and an empty one counts as sent.
        If VKTV.OGSChat.Message <> DatiPartita Then VKTV.OGSChat.Message = DatiPartita : VKTV.OGSChat.Sent = String.IsNullOrEmpty(DatiPartita)

    End Sub

End Class
