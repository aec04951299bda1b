' Settings dialog for the live capture source: for a camera opened in CaptureZ it sets focus, zoom
' and frame size, and for any source it sets a crop rectangle with four trackbars mirrored by text
' boxes. The field initializers take a snapshot of the camera values and of the shared Ritaglio
' and Offset when the form is built. Aggiorna is the single refresh point: every input change ends
' up calling it to recompute labels, ranges, button states and the warning text, and to write the
' crop back to Ritaglio and Offset. Camera properties are written as soon as a value is applied,
' so closing without OK restores the snapshot in FormClosing. OK keeps the changes and, for the
' screenshot source, copies them into frmMain.WCD.
Imports System.Math
Public Class frmWebcam
    ''' <summary>
    ''' Read once at construction, before Load. For the screenshot source, or when no capture is
    ''' open, focus and zoom are 0 and the size is that of frmMain.WinRect. These values are both
    ''' the restore point on cancel and the baseline that enables OK.
    ''' </summary>
    Private ReadOnly InitFocus As Double = GetFocus(), InitZoom As Double = GetZoom(), InitLarghezza As Double = GetWidth(), InitAltezza As Double = GetHeight()
    ''' <summary>
    ''' Crop and offset at construction; Load clamps the trackbars to them and FormClosing puts them
    ''' back on cancel.
    ''' </summary>
    Private ReadOnly InitRitaglio As Size = Ritaglio, InitOffset As Point = Offset
    ''' <summary>
    ''' Stays True unless OK is clicked, so every other way of closing restores the snapshot.
    ''' </summary>
    Private Ripristinare As Boolean = True
    ''' <summary>
    ''' The size is read back from the camera on each call, so the bracketed values show what the
    ''' camera accepted, not what was typed. A Set button is enabled only while its box differs from
    ''' that actual value; for example, typing 40 while the camera reports 35 enables cmdFocus.
    ''' </summary>
    Private Sub Aggiorna()
        Dim Dimensioni As Size = New Size(GetWidth(), GetHeight())
        '...Crea oggetti---------------------------------------------------------------------
        lblFocus.Text = D("&Focal length [") & Format(GetFocus()) & "]:"
        lblZoom.Text = D("&Zoom [") & Format(GetZoom()) & "]:"
        lblRisoluzione.Text = D("&Resolution [") & Format(Dimensioni.Width) & "×" & Format(Dimensioni.Height) & "]:"
        '...Stabilisce gli stati del Mouse---------------------------------------------------
        cmdFocus.Enabled = Not Val(cboFocus.Text) = GetFocus()
        cmdZoom.Enabled = Not Val(cboZoom.Text) = GetZoom()
        ' A difference in either dimension enables the single resolution button, which writes
        ' both.
        cmdRisoluzione.Enabled = Not Val(cboLarghezza.Text) = Dimensioni.Width Or Not Val(cboAltezza.Text) = Dimensioni.Height
        '...Aggiorna lo stato dei controlli di controllo della finestra di ritaglio----------
        trbWidth.Maximum = Max(trbWidth.Minimum, Dimensioni.Width)
        trbWidth.TickFrequency = Max(4, (trbWidth.Maximum - trbWidth.Minimum) \ 10)
        lblWidth.Text = D("Width (###):").Replace("###", GetRange(trbWidth))
        ' The Left range shrinks as the crop widens, so the offset plus the width never passes the
        ' frame width. For example, a 1280 frame with a 1000 crop gives a maximum of 280 and ticks
        ' every 28, while a 1260 crop gives 20 and ticks every 4, because 20\10=2 is raised to 4.
        trbLeft.Maximum = Max(0, Dimensioni.Width - trbWidth.Value)
        trbLeft.TickFrequency = Max(4, trbLeft.Maximum \ 10)
        lblLeft.Text = D("Left (###):").Replace("###", GetRange(trbLeft))
        ' A crop side above LatoMax gets a label shifted 3 pixels and highlighted, matching the
        ' reduction warning built further down.
        If trbWidth.Value > LatoMax Then
            lblWidth.Left = lblLeft.Left + 3
            lblWidth.BackColor = Drawing.SystemColors.Highlight
            lblWidth.ForeColor = Drawing.SystemColors.HighlightText
        Else
            lblWidth.Left = lblLeft.Left
            lblWidth.BackColor = Drawing.SystemColors.Control
            lblWidth.ForeColor = Drawing.SystemColors.ControlText
        End If
        '---------------------------------------------------------------------------------------------------
        lblWidth.Enabled = trbWidth.Maximum > trbWidth.Minimum
        trbWidth.Enabled = lblWidth.Enabled
        txtWidth.Enabled = lblWidth.Enabled
        lblLeft.Enabled = trbLeft.Maximum > trbLeft.Minimum
        trbLeft.Enabled = lblLeft.Enabled
        txtLeft.Enabled = lblLeft.Enabled
        trbHeight.Maximum = Max(trbHeight.Minimum, Dimensioni.Height)
        trbHeight.TickFrequency = Max(4, (trbHeight.Maximum - trbHeight.Minimum) \ 10)
        lblHeight.Text = D("Height (###):").Replace("###", GetRange(trbHeight))
        trbTop.Maximum = Max(0, Dimensioni.Height - trbHeight.Value)
        trbTop.TickFrequency = Max(4, trbTop.Maximum \ 10)
        lblTop.Text = D("Top (###):").Replace("###", GetRange(trbTop))
        '---------------------------------------------------------------------------------------------------
        If trbHeight.Value > LatoMax Then
            lblHeight.Left = lblTop.Left + 3
            lblHeight.BackColor = Drawing.SystemColors.Highlight
            lblHeight.ForeColor = Drawing.SystemColors.HighlightText
        Else
            lblHeight.Left = lblTop.Left
            lblHeight.BackColor = Drawing.SystemColors.Control
            lblHeight.ForeColor = Drawing.SystemColors.ControlText
        End If
        '---------------------------------------------------------------------------------------------------
        lblHeight.Enabled = trbHeight.Maximum > trbHeight.Minimum
        trbHeight.Enabled = lblHeight.Enabled
        txtHeight.Enabled = lblHeight.Enabled
        lblTop.Enabled = trbTop.Maximum > trbTop.Minimum
        trbTop.Enabled = lblTop.Enabled
        txtTop.Enabled = lblTop.Enabled
        ' The shared crop and offset are rewritten on every refresh, so the capture follows the
        ' trackbars live; cancelling undoes this in FormClosing.
        Ritaglio = New Size(trbWidth.Value, trbHeight.Value)
        Offset = New Point(trbLeft.Value, trbTop.Value)
        '...Stato del pulsante OK------------------------------------------------------------
        cmdOK.Enabled = Not GetFocus() = InitFocus Or
                        Not GetZoom() = InitZoom Or
                        Not Dimensioni.Width = InitLarghezza Or
                        Not Dimensioni.Height = InitAltezza Or
                        Ritaglio <> InitRitaglio Or
                        Offset <> InitOffset
        '...Aggiorna lo stato del messaggio di avviso----------------------------------------
        If trbWidth.Value > LatoMax Or trbHeight.Value > LatoMax Then
            txtAvviso.Text = D("Frames will be automatically reduced to a maximum side of ### pixels.").Replace("###", Format(LatoMax))
        Else
            txtAvviso.Text = ""
        End If
        ' fraSettings is enabled only for a camera source (see Load), so the camera disclaimer is
        ' appended only then, separated by a blank line from any crop warning.
        If fraSettings.Enabled Then
            If Not String.IsNullOrEmpty(txtAvviso.Text) Then txtAvviso.Text &= vbCrLf & vbCrLf
            txtAvviso.Text &= D("Warning: depending on camera type and driver, this interface may not work." & vbCrLf &
                                "Values between square brackets are the actual ones set in the camera (usually only a very small set of values are accepted). If a value seems to vary randomly, it is likely not modifiable. The values suggested in drop-down lists are hypothetical: they may not work and they may be incomplete.")
        End If
        '...Aggiorna etichetta Webcam (frmMain)----------------------------------------------
        If frmMain.optWebcam.Checked And Not String.IsNullOrEmpty(frmMain.SelectedWebcam) Then
            ' For a camera, the label shows the crop limited to the real frame size. For example,
            ' a 1600×1200 crop on a 1280×720 frame shows " (1280×720):". With no camera open, and
            ' for a screenshot, it shows the crop. The Tag holds this suffix, which replaces the
            ' colon in the label.
            If frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") AndAlso Not IsNothing(CaptureZ) Then
                frmMain.optWebcam.Tag = " (" & Format(Min(Ritaglio.Width, CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth)))) & "×" & Format(Min(Ritaglio.Height, CInt(CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight)))) & "):"
            Else
                frmMain.optWebcam.Tag = " (" & Format(Ritaglio.Width) & "×" & Format(Ritaglio.Height) & "):"
            End If
            ' The Tag suffix replaces the colon of the label text, turning it into, for example,
            ' "Live feed (1280×720):".
            frmMain.optWebcam.Text = D("&Live feed:").Replace(":", frmMain.optWebcam.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for the screenshot source or when no capture is open; If() evaluates only the
    ''' chosen branch, so CaptureZ is not touched when it is Nothing.
    ''' </summary>
    Private Function GetFocus() As Double
        GetFocus = If(frmMain.SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") Or IsNothing(CaptureZ), 0, CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.Focus))
    End Function

    ''' <summary>
    ''' Falls back to the WinRect height for the screenshot source or with no capture; for example,
    ''' Top 100 and Bottom 820 give 720.
    ''' </summary>
    Private Function GetHeight() As Double
        GetHeight = If(frmMain.SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") Or IsNothing(CaptureZ), frmMain.WinRect.Bottom - frmMain.WinRect.Top, CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight))
    End Function

    ''' <summary>
    ''' Returns "min" alone when the range is empty, otherwise "min-max"; for example, 0 and 280
    ''' give "0-280".
    ''' </summary>
    Private Function GetRange(ByRef trb As TrackBar) As String
        GetRange = Format(trb.Minimum)
        If trb.Maximum > trb.Minimum Then GetRange = GetRange & "-" & Format(trb.Maximum)
    End Function

    ''' <summary>
    ''' Same fallback as GetHeight, using the WinRect width.
    ''' </summary>
    Private Function GetWidth() As Double
        GetWidth = If(frmMain.SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") Or IsNothing(CaptureZ), frmMain.WinRect.Right - frmMain.WinRect.Left, CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth))
    End Function

    ''' <summary>
    ''' Same rule as GetFocus, for the zoom property.
    ''' </summary>
    Private Function GetZoom() As Double
        GetZoom = If(frmMain.SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") Or IsNothing(CaptureZ), 0, CaptureZ.GetCaptureProperty(Emgu.CV.CvEnum.CapProp.Zoom))
    End Function

    ''' <summary>
    ''' Sets the captions through D; the group caption reuses the settings text with the ellipsis
    ''' and the ampersand removed.
    ''' </summary>
    Private Sub Traduzione()
        fraSettings.Text = D("S&ettings...").Replace("...", "").Replace("&", "")
        Text = D("VideoKifu - Live feed settings")
        cmdFocus.Text = D("Set")
        cmdZoom.Text = D("Set")
        cmdRisoluzione.Text = D("Set")
        fraRitaglio.Text = D("Crop")
        cmdOK.Text = D("&OK")
        cmdAnnulla.Text = D("&Cancel")
    End Sub

    ''' <summary>
    ''' Runs on every activation, so captions and states are refreshed whenever the dialog regains
    ''' focus.
    ''' </summary>
    Private Sub frmWebcam_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Traduzione()
        Aggiorna()
    End Sub

    Private Sub frmWebcam_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        frmMain.tabContenitore.Enabled = True
    End Sub

    ''' <summary>
    ''' Cancel path: the camera properties are written back first, then the crop. On OK with a
    ''' camera, the camera keeps its applied settings and Ritaglio and Offset keep what Aggiorna
    ''' last wrote.
    ''' </summary>
    Private Sub frmWebcam_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Ripristinare Then
            If frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") And Not IsNothing(CaptureZ) Then
                CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.Focus, InitFocus)
                CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.Zoom, InitZoom)
                CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth, InitLarghezza)
                CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight, InitAltezza)
            End If
            Ritaglio = InitRitaglio
            Offset = InitOffset
        ElseIf frmMain.SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") Then
            frmMain.WCD.Clipping = Ritaglio
            frmMain.WCD.Offset = Offset
            frmMain.WCD.WindowName = frmMain.cboFinestre.Text
        End If
    End Sub

    Private Sub frmWebcam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i, j As Integer
        '...Imposta i controlli di impostazione della messa a fuoco/zoom/risoluzione - Focus---
        j = -1
        cboFocus.Items.Clear()
        Dim Valore As Double = GetFocus()
        ' Offers the current value scaled by powers of two from 1/16 to 16, keeping only whole
        ' results below 65536. For example, focus 40 drops 2.5 and lists 5, 10, 20, 40, 80, 160,
        ' 320 and 640, selecting 40 at index 3. A value of zero or less gets no list.
        If Valore > 0 Then
            For i = -4 To 4
                If Valore * 2 ^ i = CInt(Valore * 2 ^ i) And Valore * 2 ^ i < 65536.0 Then
                    cboFocus.Items.Add(CStr(Valore * 2 ^ i))
                    If i = 0 Then j = cboFocus.Items.Count - 1
                End If
            Next i
        End If
        ' A value that is not in the list, such as a fractional reading or 0, is shown as plain
        ' text.
        If j >= 0 Then
            cboFocus.SelectedIndex = j
        Else
            cboFocus.Text = CStr(Valore)
        End If
        '...Imposta i controlli di impostazione della messa a fuoco/zoom/risoluzione - Zoom----
        j = -1
        cboZoom.Items.Clear()
        Valore = GetZoom()
        If Valore > 0 Then
            For i = -4 To 4
                If Valore * 2 ^ i = CInt(Valore * 2 ^ i) And Valore * 2 ^ i < 65536.0 Then
                    cboZoom.Items.Add(CStr(Valore * 2 ^ i))
                    If i = 0 Then j = cboZoom.Items.Count - 1
                End If
            Next i
        End If
        If j >= 0 Then
            cboZoom.SelectedIndex = j
        Else
            cboZoom.Text = CStr(Valore)
        End If
        '...Imposta i controlli di impostazione della messa a fuoco/zoom/risoluzione - Risoluz.-
        cboLarghezza.Text = Format(GetWidth())
        cboAltezza.Text = Format(GetHeight())
        '...Imposta i controlli di controllo della finestra di ritaglio-----------------------
        trbWidth.Value = Max(trbWidth.Minimum, Min(InitRitaglio.Width, trbWidth.Maximum))
        trbHeight.Value = Max(trbHeight.Minimum, Min(InitRitaglio.Height, trbHeight.Maximum))
        trbLeft.Value = Max(trbLeft.Minimum, Min(InitOffset.X, trbLeft.Maximum))
        trbTop.Value = Max(trbTop.Minimum, Min(InitOffset.Y, trbTop.Maximum))
        '...Definisce lo stato del controllo fraSettings-------------------------------------
        fraSettings.Enabled = frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)")
        '...Imposta i pulsanti---------------------------------------------------------------
        cmdOK.Image = frmMain.imlIcone.Images("OK.png")
        cmdAnnulla.Image = frmMain.imlIcone.Images("Cancel.png")
    End Sub

    ''' <summary>
    ''' Selecting everything on entry lets typing replace the old value.
    ''' </summary>
    Private Sub cbo_Enter(sender As Object, e As EventArgs) Handles cboAltezza.Enter, cboLarghezza.Enter, cboFocus.Enter, cboZoom.Enter
        CType(sender, ComboBox).SelectAll()
    End Sub

    ''' <summary>
    ''' Enter applies the value as its Set button would, but only while that button is enabled; both
    ''' resolution boxes share cmdRisoluzione. Handled stops the key from being processed further.
    ''' </summary>
    Private Sub cbo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboAltezza.KeyPress, cboLarghezza.KeyPress, cboFocus.KeyPress, cboZoom.KeyPress
        If e.KeyChar = vbCr Then   '...Tasto Invio premuto....
            e.Handled = True
            Select Case CType(sender, ComboBox).Name
                Case "cboFocus"
                    If cmdFocus.Enabled Then
                        cmdFocus_Click(Me, EventArgs.Empty)
                    End If
                Case "cboZoom"
                    If cmdZoom.Enabled Then
                        cmdZoom_Click(Me, EventArgs.Empty)
                    End If
                Case Else
                    If cmdRisoluzione.Enabled Then
                        cmdRisoluzione_Click(Me, EventArgs.Empty)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the text through Val, so "12abc" becomes 12 and an empty box becomes 0.
    ''' </summary>
    Private Sub cbo_Leave(sender As Object, e As EventArgs) Handles cboAltezza.Leave, cboLarghezza.Leave, cboFocus.Leave, cboZoom.Leave
        CType(sender, ComboBox).Text = Format(Val(CType(sender, ComboBox).Text))
    End Sub

    ''' <summary>
    ''' Picking a suggestion applies it at once, with the same enabled check as the Enter key.
    ''' </summary>
    Private Sub cboZoom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboFocus.SelectedIndexChanged, cboZoom.SelectedIndexChanged, cboLarghezza.SelectedIndexChanged, cboAltezza.SelectedIndexChanged
        Select Case CType(sender, ComboBox).Name
            Case "cboFocus"
                If cmdFocus.Enabled Then
                    cmdFocus_Click(Me, EventArgs.Empty)
                End If
            Case "cboZoom"
                If cmdZoom.Enabled Then
                    cmdZoom_Click(Me, EventArgs.Empty)
                End If
            Case Else
                If cmdRisoluzione.Enabled Then
                    cmdRisoluzione_Click(Me, EventArgs.Empty)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Typing only refreshes the button states; nothing is applied until Set, Enter or a list
    ''' choice.
    ''' </summary>
    Private Sub cbo_TextChanged(sender As Object, e As EventArgs) Handles cboAltezza.TextChanged, cboLarghezza.TextChanged, cboFocus.TextChanged, cboZoom.TextChanged
        Aggiorna()
    End Sub

    Private Sub cmdAnnulla_Click(sender As Object, e As EventArgs) Handles cmdAnnulla.Click
        Close()
    End Sub

    ''' <summary>
    ''' The camera may round or ignore the value; Aggiorna then shows what it actually holds, and
    ''' focus returns to the box for further edits.
    ''' </summary>
    Private Sub cmdFocus_Click(sender As Object, e As EventArgs) Handles cmdFocus.Click
        If frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") And Not IsNothing(CaptureZ) Then
            CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.Focus, Val(cboFocus.Text))
        End If
        Aggiorna()
        cboFocus.Select()
    End Sub

    ''' <summary>
    ''' Clearing the flag before Close makes FormClosing keep the changes instead of restoring them.
    ''' </summary>
    Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Ripristinare = False
        Close()
    End Sub

    ''' <summary>
    ''' Writes the width, then the height. Focus moves back only when the button itself was clicked,
    ''' not when it was reached through Enter or a list choice.
    ''' </summary>
    Private Sub cmdRisoluzione_Click(sender As Object, e As EventArgs) Handles cmdRisoluzione.Click
        If frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") And Not IsNothing(CaptureZ) Then
            CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameWidth, Val(cboLarghezza.Text))
            CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.FrameHeight, Val(cboAltezza.Text))
        End If
        Aggiorna()
        If cmdRisoluzione.Focused Then cboLarghezza.Select()
    End Sub

    ''' <summary>
    ''' Same flow as cmdFocus_Click, for the zoom property.
    ''' </summary>
    Private Sub cmdZoom_Click(sender As Object, e As EventArgs) Handles cmdZoom.Click
        If frmMain.SelectedWebcam <> D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)") And Not IsNothing(CaptureZ) Then
            CaptureZ.SetCaptureProperty(Emgu.CV.CvEnum.CapProp.Zoom, Val(cboZoom.Text))
        End If
        Aggiorna()
        cboZoom.Select()
    End Sub

    ''' <summary>
    ''' Copies all four trackbars into the text boxes. Each copy re-enters txt_TextChanged, which
    ''' writes the same values back without further change.
    ''' </summary>
    Private Sub trb_ValueChanged(sender As Object, e As EventArgs) Handles trbWidth.ValueChanged, trbTop.ValueChanged, trbLeft.ValueChanged, trbHeight.ValueChanged
        '...Aggiorna i TextBox---------------------------------------------------------------
        txtWidth.Text = Format(trbWidth.Value)
        txtLeft.Text = Format(trbLeft.Value)
        txtHeight.Text = Format(trbHeight.Value)
        txtTop.Text = Format(trbTop.Value)
        '...Aggiorna gli stati dei controlli-------------------------------------------------
        Aggiorna()
    End Sub

    ''' <summary>
    ''' Text that is out of range or still being typed is ignored and leaves the trackbar as it was.
    ''' Val yields a Double that is rounded when stored in the Integer, so "12.6" gives 13.
    ''' </summary>
    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtWidth.TextChanged, txtTop.TextChanged, txtLeft.TextChanged, txtHeight.TextChanged
        '...Quando il testo cambia aggiorna le barre di selezione, ma lascia che chi lo ha modificato completi l'operazione.
        Dim i As Integer
        i = Val(txtWidth.Text)
        If i >= trbWidth.Minimum And i <= trbWidth.Maximum Then trbWidth.Value = i
        i = Val(txtLeft.Text)
        If i >= trbLeft.Minimum And i <= trbLeft.Maximum Then trbLeft.Value = i
        i = Val(txtHeight.Text)
        If i >= trbHeight.Minimum And i <= trbHeight.Maximum Then trbHeight.Value = i
        i = Val(txtTop.Text)
        If i >= trbTop.Minimum And i <= trbTop.Maximum Then trbTop.Value = i
    End Sub

    ''' <summary>
    ''' Leaving a box rewrites all four from the trackbars, discarding any text that was rejected.
    ''' </summary>
    Private Sub txt_Leave(sender As Object, e As EventArgs) Handles txtWidth.Leave, txtTop.Leave, txtLeft.Leave, txtHeight.Leave
        '...Aggiorna gli stati dei controlli-------------------------------------------------
        trb_ValueChanged(Me, EventArgs.Empty)
    End Sub
End Class
