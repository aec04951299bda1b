''' <summary>
''' Edits the unsharp-mask amount, radius and threshold held in the shared USM object, keeping each
''' text box and its track bar in step. On the first activation after Tag is set, it copies the
''' current values into OldUSM, shows them in the text boxes, and calls txt_TextChanged with a
''' Nothing argument to position every bar. Scrolling a bar writes its text box, whose TextChanged
''' handler then stores the value into USM and refreshes frmMain.lblUSM, so changes apply live.
''' Cancel copies OldUSM back, while OK just closes and is enabled only while some value differs
''' from the snapshot.
''' </summary>
Public Class frmUSM

    ''' <summary>
    ''' Snapshot of USM taken on activation; Cancel restores from it and the OK button state is
    ''' computed against it.
    ''' </summary>
    Private OldUSM As UnSharpMasking           ' valori di Unsharp Masking

    '--- TRADUZIONE DELL'INTERFACCIA [IT] -------------------------------------
    Private Sub Traduzione()

        Me.Text = "VideoKifu - " & D("Unsharp mask")

        fraUSM.Text = D("&Parameters")
        lblFattore.Text = D("Amount (%):")
        lblRaggio.Text = D("Radius (pixels):")
        lblSoglia.Text = D("Threshold (levels):")

        cmdOK.Text = D("&OK")
        cmdAnnulla.Text = D("&Cancel")

    End Sub

    '--- EVENTI DELLA FORM ----------------------------------------------------
    Private Sub frmUSM_Activated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Activated

        ' Tag works as a one-shot flag, so later activations do not retake the snapshot or
        ' overwrite edits in progress.
        If Me.Tag Then

            Me.Tag = False

            '--- TRADUZIONE DELL'INTERFACCIA [IT] ---------------------------------
            Traduzione()

            OldUSM.Fattore = USM.Fattore
            OldUSM.Raggio = USM.Raggio
            OldUSM.Soglia = USM.Soglia

            txtFattore.Text = Format(USM.Fattore, "")
            ' Val reads only a period as decimal separator, so a comma produced by the local
            ' number format is swapped out.
            txtRaggio.Text = Format(USM.Raggio, "0.0").Replace(",", ".")
            txtSoglia.Text = Format(USM.Soglia, "")
            ' A Nothing argument makes every bar-positioning branch run; USM itself is written
            ' only by the branches keyed on focus.
            txt_TextChanged(Me, Nothing)

        End If

    End Sub
    Private Sub frmUSM_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Load

        cmdOK.Image = frmMain.imlIcone.Images("OK.png")
        cmdAnnulla.Image = frmMain.imlIcone.Images("Cancel.png")

    End Sub

    '--- EVENTI DEI CONTROLLI -------------------------------------------------
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdAnnulla.Click

        USM.Fattore = OldUSM.Fattore
        USM.Raggio = OldUSM.Raggio
        USM.Soglia = OldUSM.Soglia

        frmMain.lblUSM.Text = D("(#A#% - #R# pixels - #T# levels)").Replace("#A#", Format(USM.Fattore, "0")).Replace("#R#", Format(USM.Raggio, "0.0")).Replace("#T#", Format(USM.Soglia, "0"))

        Close()

    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdOK.Click

        ' No copying is needed here because USM was already updated as the user typed or scrolled.
        Close()

    End Sub
    Private Sub txtSoglia_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtSoglia.KeyPress

        If e.KeyChar = "," Then e.KeyChar = "."

    End Sub
    Private Sub txt_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtFattore.Leave, txtRaggio.Leave, txtSoglia.Leave

        Dim nVal As Integer

        ' Clamps amount to 1..1000, e.g. empty or "0" becomes 1 and "2000" becomes 1000; text is
        ' rewritten only when it differs, avoiding needless TextChanged events.
        nVal = Math.Max(1, Math.Min(CInt(Val(txtFattore.Text)), 1000))
        If txtFattore.Text <> Format(nVal, "") Then _
            txtFattore.Text = Format(nVal, "")

        ' Radius is handled in tenths 1..100, so "12.34" gives 123, clamped to 100, shown as
        ' "10.0"; "0" becomes 0.1.
        nVal = Math.Max(1, Math.Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100))
        If txtRaggio.Text <> Format(nVal / 10, "0.0").Replace(",", ".") Then _
            txtRaggio.Text = Format(nVal / 10, "0.0").Replace(",", ".")

        ' Threshold is clamped to 0..255.
        nVal = Math.Max(0, Math.Min(CInt(Val(txtSoglia.Text)), 255))
        If txtSoglia.Text <> Format(nVal, "") Then _
            txtSoglia.Text = Format(nVal, "")

    End Sub
    Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtFattore.TextChanged, txtRaggio.TextChanged, txtSoglia.TextChanged

        Dim a As Double, b As Double, c As Double, nVal1 As Integer, nVal As Integer

        If txtFattore.Focused Or IsNothing(e) Then

            ' SuperParabola: cerco il valore sulla barra in base a quello del relativo textbox (TextChanged)
            a = 0.040900383141762454
            b = 0.9590996168582375
            c = 1

            nVal = Math.Max(1, Math.Min(CInt(Val(txtFattore.Text)), 1000))
            ' Inverts the curve a·v²+b·v+c by the quadratic formula to find the bar position;
            ' amount 506 gives (√(0.9199+0.1636·505)−0.959)/0.0818 ≈ 100, then clamped to the bar
            ' range.
            nVal1 = Math.Max(trbFattore.Minimum, Math.Min(CInt((Math.Sqrt(b * b - 4 * a * (c - nVal)) - b) / (2 * a)), trbFattore.Maximum))
            If trbFattore.Value <> nVal1 Then trbFattore.Value = nVal1

        End If

        ' USM changes only when the user is editing this text box or bar, not when the text is set
        ' programmatically.
        If txtFattore.Focused Or trbFattore.Focused Then

            USM.Fattore = Math.Max(1, Math.Min(CInt(Val(txtFattore.Text)), 1000))

        End If

        If txtRaggio.Focused Or IsNothing(e) Then

            ' Line: cerco il valore sulla barra in base a quello del relativo textbox (TextChanged)
            nVal = Math.Max(1, Math.Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100))
            ' Linear map of tenths 1..100 onto 0..Maximum; radius 2.5 gives 25, so position
            ' 24·Maximum\99.
            nVal1 = Math.Max(trbRaggio.Minimum, Math.Min((nVal - 1) * trbRaggio.Maximum \ 99, trbRaggio.Maximum))
            If trbRaggio.Value <> nVal1 Then trbRaggio.Value = nVal1

        End If

        If txtRaggio.Focused Or trbRaggio.Focused Then

            USM.Raggio = Math.Max(1, Math.Min(CInt(10 * Val(txtRaggio.Text.Replace(",", "."))), 100)) / 10

        End If

        If txtSoglia.Focused Or IsNothing(e) Then

            ' Spline01
            a = 0.005268199233716475
            b = 0.9947318007662835
            c = 0

            nVal = Math.Max(0, Math.Min(CInt(Val(txtSoglia.Text)), 255))
            ' Same inversion as the amount with c = 0; since a+b = 1, bar 0 maps to 0 and bar 1 to
            ' 1.
            nVal1 = Math.Max(trbSoglia.Minimum, Math.Min(CInt((Math.Sqrt(b * b - 4 * a * (c - nVal)) - b) / (2 * a)), trbSoglia.Maximum))
            If trbSoglia.Value <> nVal1 Then trbSoglia.Value = nVal1

        End If

        If txtSoglia.Focused Or trbSoglia.Focused Then

            USM.Soglia = Math.Max(0, Math.Min(CInt(Val(txtSoglia.Text)), 255))

        End If

        frmMain.lblUSM.Text = D("(#A#% - #R# pixels - #T# levels)").Replace("#A#", Format(USM.Fattore, "0")).Replace("#R#", Format(USM.Raggio, "0.0")).Replace("#T#", Format(USM.Soglia, "0"))
        ' OK is enabled only while at least one text value differs from the snapshot.
        cmdOK.Enabled = CInt(Val(txtFattore.Text)) <> OldUSM.Fattore Or
                        Val(txtRaggio.Text.Replace(",", ".")) <> OldUSM.Raggio Or
                        CInt(Val(txtSoglia.Text)) <> OldUSM.Soglia

    End Sub

    Private Sub trb_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles trbFattore.Scroll, trbRaggio.Scroll, trbSoglia.Scroll

        Dim a As Double, b As Double, c As Double

        If trbFattore.Focused Then

            ' SuperParabola: cerco il valore nel relativo textbox in base a quello della barra
            a = 0.040900383141762454
            b = 0.9590996168582375
            c = 1

            ' Forward curve; since a+b = 1, bar 0 gives 1, bar 1 gives 2 and bar 100 about 506.
            c = (a * Val(trbFattore.Value) + b) * Val(trbFattore.Value) + c
            If txtFattore.Text <> Format(c, "0") Then txtFattore.Text = Format(c, "0")

        End If

        If trbRaggio.Focused Then

            ' Line
            c = CInt(1 + Val(trbRaggio.Value) * 99 / trbRaggio.Maximum)
            ' Bar position maps linearly to tenths 1..100; position 24 with Maximum 99 gives 25,
            ' shown as 2.5.
            c = c / 10
            If txtRaggio.Text <> Format(c, "0.0") Then txtRaggio.Text = Format(c, "0.0").Replace(",", ".")

        End If

        If trbSoglia.Focused Then

            ' Spline01
            a = 0.005268199233716475
            b = 0.9947318007662835
            c = 0

            ' Threshold curve with c = 0; bar 100 gives about 152.
            c = (a * Val(trbSoglia.Value) + b) * Val(trbSoglia.Value) + c
            If txtSoglia.Text <> Format(c, "0") Then txtSoglia.Text = Format(c, "0")

        End If

        ' Repeated here so the OK state follows a scroll even when the rounded text did not
        ' change.
        cmdOK.Enabled = CInt(Val(txtFattore.Text)) <> OldUSM.Fattore Or
                        Val(txtRaggio.Text.Replace(",", ".")) <> OldUSM.Raggio Or
                        CInt(Val(txtSoglia.Text)) <> OldUSM.Soglia

    End Sub

End Class
