' Event handlers of the main form: a one-shot timer that runs VKTVstarter on its own thread, the
' move trackbar that maps a video frame to a move and redraws the board from that move's stored
' corners, and the unsharp-mask controls, where each trackbar and its text box drive each other
' through a quadratic curve and its inverse before the values land in USM. Most remaining handlers
' filter game-info text boxes: select all on entry, screen keys and pasted text, trim or normalise
' on leave. The shared state they touch includes Partita, Goban, Numero, USM and LiveIP.
Imports System.ComponentModel
Imports System.Math
Imports System.Net.Http
Imports System.Numerics
Imports System.Text.Json
Imports DirectShowLib
Imports Emgu.CV
Imports Emgu.CV.CvInvoke
Imports Emgu.CV.Structure
Imports VideoKifu.modVideoKifu
Imports VideoKifu.My.Resources

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    Private Sub tmrVKTV_Tick(sender As Object, e As EventArgs) Handles tmrVKTV.Tick
        ' The timer is switched off before anything else, so each enabling of it yields a single
        ' tick and a single VKTVstarter thread.
        tmrVKTV.Enabled = False
        Dim tVKTV As New Threading.Thread(Sub()
                                              VKTVstarter()
                                          End Sub)
        tVKTV.Start()
    End Sub

    ''' <summary>
    ''' Finds the move shown at the trackbar's frame, loads that frame and rebuilds the board grid
    ''' from the four corners stored for that move.
    ''' </summary>
    Private Sub trbMosse_Scroll(ByVal sender As Object,
                ByVal e As System.EventArgs) _
                Handles trbMosse.Scroll
        Dim A As Integer

        ' Numero stops at the first A whose next move starts at or after the frame. Example:
        ' Fotogramma(1)=100, Fotogramma(2)=250, value 200 gives A=0 (100<200), then A=1
        ' (250>=200), so Numero=1. With no match A ends at Rows.Count-1.
        A = 0
        Do Until A > lstMosse.Rows.Count - 2
            If Partita.Fotogramma(A + 1) >= trbMosse.Value Then
                Exit Do
            End If
            A += 1
        Loop
        Numero = A
        MostraCella(Numero)
        Enabler(True, False, False)
        ' Moving away from OldFrame enables cmd0, but the check at the end disables it again when
        ' the trackbar sits at its maximum.
        If trbMosse.Value <> OldFrame Then
            cmd0.Enabled = True
        End If
        EvitareAMR = True

        ' A failed load only beeps; the grid and mini board below are still redrawn.
        If Not LoadFrame(trbMosse.Value) Then Beep()

        ' False only when the list is empty: Rows.Count=0 makes the loop exit with A=0 and 0 <= -1
        ' fails, so the mini board is drawn with -1.
        If Numero <= lstMosse.Rows.Count - 1 Then
            For I1 = 0 To 1
                For I2 = 0 To 1
                    ' Only the corner cells at index 0 and DG1 are set; CalcolaGrigliaDaVertici
                    ' derives the rest of the grid from them.
                    Goban(I1 * DG1, I2 * DG1) = Partita.Vertici(I1, I2, Numero)
                Next
            Next
            CalcolaGrigliaDaVertici(Goban, True, True)
            ' Copying after the recalculation makes GobanAsync receive the rebuilt grid, not the
            ' previous one.
            CopiaGoban(Goban, GobanAsync)
            InizializzaBirapporti()
            BirapportoVerticiConfermato = BirapportoVertici
            InizializzaRitagli()

            PdV7D = PdV()
            DisegnaDecorazioniGoban(True, True, FontStyle.Bold, -1, False)
            DisegnaMiniGoban(Numero, -1, -1, True)
        Else
            DisegnaMiniGoban(-1, -1, -1, True)
        End If

        If trbMosse.Value = trbMosse.Maximum Then
            cmd0.Enabled = False
        End If
    End Sub

    Private Sub trbMosse_ValueChanged(ByVal sender As Object,
                                      ByVal e As EventArgs) Handles trbMosse.ValueChanged
        ' The tooltip shows the frame position only while analysing a file; other modes clear it.
        ' ### and #T# in the translated text become the current value and the maximum.
        If Analisi = A_File Then
            tipInfo.SetToolTip(trbMosse, D("Frame ### (out of #T#)", -1).Replace("###", Format(trbMosse.Value)).Replace("#T#", Format(trbMosse.Maximum)))
        Else
            tipInfo.SetToolTip(trbMosse, "")
        End If
    End Sub

    ''' <summary>
    ''' Trackbar to text: only the focused trackbar writes its box, and text is written only when it
    ''' differs, so the TextChanged handler below, which reacts to focused boxes, does not echo
    ''' back.
    ''' </summary>
    Private Sub trbUSM_Scroll(ByVal sender As Object, e As EventArgs) Handles trbFattore.Scroll, trbRaggio.Scroll, trbSoglia.Scroll
        Dim aB As Double
        Dim bB As Double
        Dim cB As Double
        Dim Valore As Double

        If trbFattore.Focused Then
            ' Fattore = (aB*v + bB)*v + 1; aB+bB is 1, so v=0 gives 1 and v=1 gives 2. v=10 gives
            ' 14.68, shown as "15"; v=145 gives 1000, the upper clamp used for the text.
            aB = 0.040900383141762454
            bB = 0.9590996168582375
            cB = 1
            Valore = (aB * Val(trbFattore.Value) + bB) * Val(trbFattore.Value) + cB
            If txtFattore.Text <> Format(Valore, "0") Then txtFattore.Text = Format(Valore, "0")
        End If

        If trbRaggio.Focused Then
            ' Linear in tenths: v=0 gives 0.1 and v=Maximum gives 10.0; the comma is replaced
            ' because "0.0" follows the current culture.
            Valore = CInt(1 + Val(trbRaggio.Value) * 99 / trbRaggio.Maximum) / 10
            If txtRaggio.Text <> Format(Valore, "0.0") Then
                txtRaggio.Text = Format(Valore, "0.0").Replace(",", ".")
            End If
        End If

        If trbSoglia.Focused Then
            ' Same curve shape with offset 0: v=10 gives 10.47, shown as "10", and v=145 gives
            ' 255, the threshold's upper clamp.
            aB = 0.005268199233716475
            bB = 0.9947318007662835
            cB = 0
            Valore = (aB * Val(trbSoglia.Value) + bB) * Val(trbSoglia.Value) + cB
            If txtSoglia.Text <> Format(Valore, "0") Then txtSoglia.Text = Format(Valore, "0")
        End If
    End Sub

    Private Sub txtBianco_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBianco.Enter
        txtBianco.SelectAll()
    End Sub

    Private Sub txtBianco_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBianco.KeyPress
        ' Each typed character goes through NoCaratteriVietati; the TextChanged handler repeats
        ' the filtering on the whole string to catch pasted text.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtBianco_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBianco.Leave
        txtBianco.Text = Trim(txtBianco.Text)
    End Sub

    Private Sub txtBianco_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBianco.TextChanged
        Dim Testo As String

        ' Rewriting Text raises TextChanged again, but the second pass finds nothing to strip, so
        ' the recursion stops after one round.
        Testo = NoCaratteriVietatiDaStringa(txtBianco.Text, "")
        If Testo <> txtBianco.Text Then
            txtBianco.Text = Testo
            txtBianco.SelectAll()
        End If
    End Sub

    Private Sub txtByoyomi_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtByoyomi.Enter
        txtByoyomi.SelectAll()
    End Sub

    Private Sub txtByoyomi_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtByoyomi.KeyPress
        ' Square brackets are cancelled by replacing the key with Chr(0).
        If e.KeyChar = "[" Or e.KeyChar = "]" Then
            e.KeyChar = Chr(0)
        End If
    End Sub

    Private Sub txtByoyomi_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtByoyomi.Leave
        txtByoyomi.Text = Trim(txtByoyomi.Text)
    End Sub

    Private Sub txtData_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtData.DoubleClick
        If String.IsNullOrEmpty(txtData.Text) Then
            ' Double-clicking an empty date fills in today's date as yyyy-MM-dd.
            txtData.Text = Format(Now, "yyyy-MM-dd")
            txtData.SelectAll()
        End If
    End Sub

    Private Sub txtData_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtData.Enter
        txtData.SelectAll()
    End Sub

    Private Sub txtData_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtData.KeyPress
        ' Backspace passes untouched; every other key must be a digit, comma or hyphen.
        If e.KeyChar <> Chr(8) Then
            ' Enter on an empty box fills today's date; the Enter key itself is then swallowed by
            ' the next test, since it is not an allowed character.
            If e.KeyChar = Chr(13) And (String.IsNullOrEmpty(txtData.Text)) Then
                txtData.Text = Format(Now, "yyyy-MM-dd")
                txtData.SelectAll()
            End If
            If e.KeyChar <> "," And e.KeyChar <> "-" And (e.KeyChar < "0"c Or e.KeyChar > "9"c) Then
                e.KeyChar = Chr(0)
            End If
        End If
    End Sub

    Private Sub txtData_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles txtData.Leave
        Dim B As DateTime
        Dim Errore As Boolean = False

        txtData.Text = Trim(txtData.Text)
        If Not String.IsNullOrEmpty(txtData.Text) Then
            ' Tests whether the first four characters are digits; the padding with four spaces
            ' gives Mid a character even for short text, and a space counts as a non-digit, so
            ' "12" is sent to parsing.
            For A As Integer = 1 To 4
                If AscW(Mid$(txtData.Text & "    ", A, 1)) < Asc("0") Or AscW(Mid$(txtData.Text & "    ", A, 1)) > Asc("9") Then
                    Errore = True
                End If
            Next
            If Errore Then
                ' Text not starting with four digits is parsed by the current culture and
                ' rewritten as yyyy-MM-dd; unparsable text stays as typed, with a beep.
                If DateTime.TryParse(txtData.Text, B) Then
                    txtData.Text = Format(B, "yyyy-MM-dd")
                Else
                    Beep()
                End If
            Else
                ' Text starting with four digits, such as "2021-03-05", is kept and only has its
                ' spaces removed.
                txtData.Text = txtData.Text.Replace(" ", "")
            End If
        End If
    End Sub

    Private Sub txtDPI_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDPI.Enter
        txtDPI.SelectAll()
    End Sub

    Private Sub txtDPI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDPI.KeyPress
        ' Only digits and backspace reach the box.
        If e.KeyChar <> Chr(8) Then
            If e.KeyChar < "0"c Or e.KeyChar > "9"c Then
                e.KeyChar = Chr(0)
            End If
        End If
    End Sub

    Private Sub txtDPI_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDPI.Leave
        ' Val/Format normalise the number ("007" becomes "7", empty becomes "0") before
        ' CheckDimensioneKifu uses it.
        txtDPI.Text = Format(Val(txtDPI.Text))
        CheckDimensioneKifu()
    End Sub

    Private Sub txtDestinazione_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestinazione.DoubleClick
        ' Double-clicking the destination box behaves as the destination button.
        cmdDestinazione_Click(sender, e)
    End Sub

    Private Sub txtDestinazione_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestinazione.Enter
        txtDestinazione.SelectAll()
    End Sub

    Private Sub txtDestinazione_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestinazione.Leave
        txtDestinazione.Text = Trim(txtDestinazione.Text)
    End Sub

    Private Sub txtEvento_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEvento.Enter
        txtEvento.SelectAll()
    End Sub

    Private Sub txtEvento_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEvento.KeyPress
        ' Same filtering pattern as the white player's box: per key, then on the whole text.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtEvento_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEvento.Leave
        txtEvento.Text = Trim(txtEvento.Text)
    End Sub

    Private Sub txtEvento_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEvento.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtEvento.Text, "")
        If Testo <> txtEvento.Text Then
            txtEvento.Text = Testo
            txtEvento.SelectAll()
        End If
    End Sub

    Private Sub txtFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.DoubleClick
        ' Double-clicking the file box behaves as the file button.
        cmdFile_Click(sender, e)
    End Sub

    Private Sub txtFile_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.Enter
        txtFile.SelectAll()
    End Sub

    Private Sub txtLarghezza_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLarghezza.Enter
        txtLarghezza.SelectAll()
    End Sub

    Private Sub txtLarghezza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLarghezza.KeyPress
        If e.KeyChar <> Chr(8) Then
            ' Digits, comma and point only; a comma becomes a point, and a second point is
            ' rejected, so at most one decimal mark exists.
            If e.KeyChar <> "," And e.KeyChar <> "." And (e.KeyChar < "0"c Or e.KeyChar > "9"c) Then
                e.KeyChar = Chr(0)
            End If
            If e.KeyChar = "," Then e.KeyChar = "."c
            If e.KeyChar = "." And (InStr(txtLarghezza.Text, ".") > 0) Then e.KeyChar = Chr(0)
        End If
    End Sub

    Private Sub txtLarghezza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLarghezza.Leave
        ' Val reads the point as decimal mark; Format may emit a comma in some cultures, so it is
        ' turned back into a point ("3,5" typed ends as "3.5").
        txtLarghezza.Text = Format(Val(txtLarghezza.Text)).Replace(",", ".")
        CheckDimensioneKifu()
    End Sub

    Private Sub txtLuogo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLuogo.Enter
        txtLuogo.SelectAll()
    End Sub

    Private Sub txtLuogo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLuogo.KeyPress
        ' Place text follows the same per-key and whole-text filtering.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtLuogo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLuogo.Leave
        txtLuogo.Text = Trim(txtLuogo.Text)
    End Sub

    Private Sub txtLuogo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLuogo.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtLuogo.Text, "")
        If Testo <> txtLuogo.Text Then
            txtLuogo.Text = Testo
            txtLuogo.SelectAll()
        End If
    End Sub

    Private Sub txtNero_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNero.Enter
        txtNero.SelectAll()
    End Sub

    Private Sub txtNero_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNero.KeyPress
        ' Black player's name follows the same per-key and whole-text filtering.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtNero_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNero.Leave
        txtNero.Text = Trim(txtNero.Text)
    End Sub

    Private Sub txtNero_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNero.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtNero.Text, "")
        If Testo <> txtNero.Text Then
            txtNero.Text = Testo
            txtNero.SelectAll()
        End If
    End Sub

    Private Sub txtSoglia_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSoglia.KeyPress
        ' A typed comma becomes a point in the threshold box; txtUSM_Leave later reduces it to an
        ' integer in 0..255.
        If e.KeyChar = "," Then e.KeyChar = "."c
    End Sub

    Private Sub txtTeamBianco_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamBianco.Enter
        txtTeamBianco.SelectAll()
    End Sub

    Private Sub txtTeamBianco_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTeamBianco.KeyPress
        ' Team name for white follows the same filtering pattern.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtTeamBianco_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamBianco.Leave
        txtTeamBianco.Text = Trim(txtTeamBianco.Text)
    End Sub

    Private Sub txtTeamBianco_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamBianco.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtTeamBianco.Text, "")
        If Testo <> txtTeamBianco.Text Then
            txtTeamBianco.Text = Testo
            txtTeamBianco.SelectAll()
        End If
    End Sub

    Private Sub txtTeamNero_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamNero.Enter
        txtTeamNero.SelectAll()
    End Sub

    Private Sub txtTeamNero_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTeamNero.KeyPress
        ' Team name for black follows the same filtering pattern.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtTeamNero_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamNero.Leave
        txtTeamNero.Text = Trim(txtTeamNero.Text)
    End Sub

    Private Sub txtTeamNero_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTeamNero.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtTeamNero.Text, "")
        If Testo <> txtTeamNero.Text Then
            txtTeamNero.Text = Testo
            txtTeamNero.SelectAll()
        End If
    End Sub

    Private Sub txtTempo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTempo.Enter
        txtTempo.SelectAll()
    End Sub

    Private Sub txtTempo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTempo.KeyPress
        If e.KeyChar <> Chr(8) Then
            ' Time accepts digits and backspace only.
            If e.KeyChar < "0"c Or e.KeyChar > "9"c Then
                e.KeyChar = Chr(0)
            End If
        End If
    End Sub

    Private Sub txtTempo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTempo.Leave
        txtTempo.Text = Format(Val(txtTempo.Text))
        ' Empty or zero time both end as an empty box, since Val of empty text is 0.
        If txtTempo.Text = "0" Then
            txtTempo.Text = ""
        End If
    End Sub

    Private Sub txtTitolo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitolo.Enter
        txtTitolo.SelectAll()
    End Sub

    Private Sub txtTitolo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTitolo.KeyPress
        ' Title follows the same per-key and whole-text filtering.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtTitolo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitolo.Leave
        txtTitolo.Text = Trim(txtTitolo.Text)
    End Sub

    Private Sub txtTitolo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitolo.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtTitolo.Text, "")
        If Testo <> txtTitolo.Text Then
            txtTitolo.Text = Testo
            txtTitolo.SelectAll()
        End If
    End Sub

    Private Sub txtTurno_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.Enter
        txtTurno.SelectAll()
    End Sub

    Private Sub txtTurno_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTurno.KeyPress
        ' Round text follows the same per-key and whole-text filtering.
        e.KeyChar = NoCaratteriVietati(e.KeyChar, False)
    End Sub

    Private Sub txtTurno_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.Leave
        txtTurno.Text = Trim(txtTurno.Text)
    End Sub

    Private Sub txtTurno_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTurno.TextChanged
        Dim Testo As String

        Testo = NoCaratteriVietatiDaStringa(txtTurno.Text, "")
        If Testo <> txtTurno.Text Then
            txtTurno.Text = Testo
            txtTurno.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' On leaving any of the three boxes all three are clamped: factor 1..1000, radius 0.1..10.0 in
    ''' tenths, threshold 0..255; text is rewritten only when it differs.
    ''' </summary>
    Private Sub txtUSM_Leave(ByVal sender As Object, e As EventArgs) Handles txtFattore.Leave, txtRaggio.Leave, txtSoglia.Leave
        Dim Valore As Integer

        Valore = Max(1, Min(CInt(Val(txtFattore.Text)), 1000))
        If txtFattore.Text <> Format(Valore) Then txtFattore.Text = Format(Valore)
        Valore = Max(1, Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100))
        If txtRaggio.Text <> Format(Valore / 10, "0.0").Replace(",", ".") Then txtRaggio.Text = Format(Valore / 10, "0.0").Replace(",", ".")
        Valore = Max(0, Min(CInt(Val(txtSoglia.Text)), 255))
        If txtSoglia.Text <> Format(Valore) Then txtSoglia.Text = Format(Valore)
    End Sub

    Private Sub txtUSM_TextChanged(ByVal sender As Object, e As EventArgs) Handles txtFattore.TextChanged, txtRaggio.TextChanged, txtSoglia.TextChanged
        Dim Fattore As Integer
        Dim aB As Double
        Dim bB As Double
        Dim cB As Double
        Dim Valore As Integer

        ' Text to trackbar: only the focused box drives its trackbar; passing Nothing as e forces
        ' all three to sync.
        If txtFattore.Focused Or IsNothing(e) Then
            aB = 0.040900383141762454
            bB = 0.9590996168582375
            cB = 1
            Fattore = Max(1, Min(CInt(Val(txtFattore.Text)), 1000))
            ' Inverts the quadratic with the positive root of aB*v^2 + bB*v + (cB-F) = 0. For F=15
            ' the root is 10.18, so v=10, which maps forward to "15" again.
            Valore = Max(trbFattore.Minimum, Min(CInt((Sqrt(bB * bB - 4 * aB * (cB - Fattore)) - bB) / (2 * aB)), trbFattore.Maximum))
            If trbFattore.Value <> Valore Then trbFattore.Value = Valore
        End If

        If txtRaggio.Focused Or IsNothing(e) Then
            ' The radius is turned into tenths (2.5 gives 25).
            Fattore = Max(1, Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100))
            ' Inverse of the linear radius map with integer division. With Maximum 198, a radius
            ' of 2.5 (25) gives 24*198\99 = 48, and 48 maps forward to 2.5.
            Valore = Max(trbRaggio.Minimum, Min((Fattore - 1) * trbRaggio.Maximum \ 99, trbRaggio.Maximum))
            If trbRaggio.Value <> Valore Then trbRaggio.Value = Valore
        End If

        If txtSoglia.Focused Or IsNothing(e) Then
            aB = 0.005268199233716475
            bB = 0.9947318007662835
            cB = 0
            Fattore = Max(0, Min(CInt(Val(txtSoglia.Text)), 255))
            ' Same inversion with offset 0; threshold 10 gives a root near 9.6, so v=10.
            Valore = Max(trbSoglia.Minimum, Min(CInt((Sqrt(bB * bB - 4 * aB * (cB - Fattore)) - bB) / (2 * aB)), trbSoglia.Maximum))
            If trbSoglia.Value <> Valore Then trbSoglia.Value = Valore
        End If
        ' USM is the one setting that LoadFrame and frmUSM use: typed values are clamped, the radius
        ' takes a comma as decimal mark ("2,5" gives 2.5), and non-numeric text falls to the minimum.
        USM.Fattore = Max(1, Min(CInt(Val(txtFattore.Text)), 1000))
        USM.Raggio = Max(1, Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100)) / 10
        USM.Soglia = Max(0, Min(CInt(Val(txtSoglia.Text)), 255))
    End Sub

    Private Sub txtWebcam_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtWebcam.KeyPress
        ' Enter confirms a non-empty address: Handled suppresses the default key handling,
        ' Tag=True marks the text as confirmed, and the webcam selection handler runs with LiveIP
        ' set.
        If (e.KeyChar = Chr(13)) And Not String.IsNullOrEmpty(txtWebcam.Text) Then
            e.Handled = True
            txtWebcam.Tag = True
            LiveIP = txtWebcam.Text
            cboWebcam_SelectedIndexChanged(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub txtWebcam_TextChanged(ByVal sender As Object, e As EventArgs) Handles txtWebcam.TextChanged
        ' Any edit after confirmation clears the mark, so Tag is True only while the text is
        ' unchanged since the last Enter.
        txtWebcam.Tag = False
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Child components are released only on an explicit dispose; the Finally makes the base
        ' Dispose run even if that throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
