Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text.Json
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Partial Public Class frmMain

    Private Sub cboEsito_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEsito.Leave

        Dim Stringa As String

        ' Spaces are dropped and case folded, so "b + 3" and "B+3" are read the same way.
        Stringa = Trim(cboEsito.Text.ToLower.Replace(" ", ""))
        If String.IsNullOrEmpty(Stringa) Then Exit Sub
        ' "?" and "0" are accepted and the text is left exactly as typed.
        If Stringa = D("?", -1) Or Stringa = D("0", -1) Then Exit Sub
        ' Only the first letter is compared, so any word starting like the Draw text becomes Draw.
        If Strings.Left(Stringa, 1) = LCase(Strings.Left(D("Draw", -1), 1)) Then
            cboEsito.Text = D("Draw", -1)
            Exit Sub
        ElseIf Strings.Left(Stringa, 1) = LCase(Strings.Left(D("Void", -1), 1)) Then
            cboEsito.Text = D("Void", -1)
            Exit Sub
        ElseIf UCase(Strings.Left(Stringa, 2)) = D("B", -1) & "+" Or UCase(Strings.Left(Stringa, 2)) = D("W", -1) & "+" Then
            If Len(Stringa) = 2 Then
                cboEsito.Text = UCase(Stringa)
                Exit Sub
            Else
                Dim Punti As Double

                ' Val reads the leading number after the sign. For example, "b+6.5" gives 6.5 and
                ' is written as "B+6.5".
                Punti = Val(Strings.Right(Stringa, Len(Stringa) - 2))
                If Punti > 0 Then
                    cboEsito.Text = UCase(Strings.Left(Stringa, 2)) & Format(Int(Punti), "")
                    ' Any fractional part is written as .5, so "w+3.2" becomes "W+3.5".
                    If Punti <> Int(Punti) Then cboEsito.Text = cboEsito.Text & ".5"
                    Exit Sub
                End If
                ' A single letter after the sign is matched against the third character of the
                ' W+F, W+R and W+T texts.
                If Len(Stringa) = 3 Then
                    If Strings.Right(Stringa, 1) = LCase(Mid(D("W+F", -1), 3, 1)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2) & Mid(D("W+F", -1), 3, 1))
                        Exit Sub
                    ElseIf Strings.Right(Stringa, 1) = LCase(Mid(D("W+R", -1), 3, 1)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2) & Mid(D("W+R", -1), 3, 1))
                        Exit Sub
                    ElseIf Strings.Right(Stringa, 1) = LCase(Mid(D("W+T", -1), 3, 1)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2) & Mid(D("W+T", -1), 3, 1))
                        Exit Sub
                    End If
                Else
                    ' Longer text is matched on its first two letters after the sign. For example,
                    ' "b+re" becomes "B+" plus the rest of the W+Resign text.
                    If Mid(Stringa, 3, 2) = LCase(Mid(D("W+Forfeit", -1), 3, 2)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2)) & Strings.Right(D("W+Forfeit", -1), Len(D("W+Forfeit", -1)) - 2)
                        Exit Sub
                    ElseIf Mid(Stringa, 3, 2) = LCase(Mid(D("W+Resign", -1), 3, 2)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2)) & Strings.Right(D("W+Resign", -1), Len(D("W+Resign", -1)) - 2)
                        Exit Sub
                    ElseIf Mid(Stringa, 3, 2) = LCase(Mid(D("W+Time", -1), 3, 2)) Then
                        cboEsito.Text = UCase(Strings.Left(Stringa, 2)) & Strings.Right(D("W+Time", -1), Len(D("W+Time", -1)) - 2)
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' Unrecognised input is cleared and focus goes back to the box, so a bad result is never
        ' left in the field.
        Beep()
        cboEsito.Text = ""
        cboEsito.Select()

    End Sub

    Private Sub cboFPS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFPS.SelectedIndexChanged

        If cboFPS.SelectedIndex >= 0 Then VFPindex = cboFPS.SelectedIndex

    End Sub

    Private Sub cboHandicap_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHandicap.Leave

        ' Choosing the first entry leaves the box with no selection.
        If cboHandicap.SelectedIndex = 0 Then cboHandicap.SelectedIndex = -1

    End Sub

    Private Sub cboKomi_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboKomi.Enter

        cboKomi.SelectAll()

    End Sub

    Private Sub cboKomi_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboKomi.KeyPress

        ' Only digits, comma, minus, point and backspace get through. Chr(0) cancels the key.
        If e.KeyChar <> ControlChars.Back And e.KeyChar <> "," And e.KeyChar <> "-" And e.KeyChar <> "." And (e.KeyChar < "0"c Or e.KeyChar > "9"c) Then e.KeyChar = Chr(0)
        ' A comma is turned into a point before the checks below, so a comma is also refused when
        ' a point is already present.
        If e.KeyChar = "," Then e.KeyChar = "."c
        If e.KeyChar = "-" And InStr(cboKomi.Text, "-") > 0 Then e.KeyChar = Chr(0)
        If e.KeyChar = "." And InStr(cboKomi.Text, ".") > 0 Then e.KeyChar = Chr(0)
        ' A minus is only accepted in the first position.
        If e.KeyChar = "-" And cboKomi.SelectionStart <> 0 Then e.KeyChar = Chr(0)

    End Sub

    Private Sub cboKomi_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboKomi.Leave

        If String.IsNullOrEmpty(cboKomi.Text) Then Exit Sub
        ' Rounds to the nearest half. For example, 6.3 * 2 = 12.6, CInt gives 13, and 13 / 2 =
        ' 6.5. CInt rounds halves to even, so 6.25 gives 12.5, then 12, then 6. Val reads only a
        ' point as the decimal separator, so the separator is forced back to a point.
        cboKomi.Text = Format(CInt(Val(cboKomi.Text) * 2) / 2, "0.#").Replace(",", ".")
        ' Whole values must not keep a trailing separator.
        If cboKomi.Text.EndsWith(".") Then cboKomi.Text = Strings.Left(cboKomi.Text, Len(cboKomi.Text) - 1)

    End Sub

    Private Sub cboLarghezza_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLarghezza.SelectedIndexChanged

        DimensioniKifu()

    End Sub

    Private Sub cboRankBianco_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboRankBianco.KeyPress

        ' Square brackets delimit SGF property values, so they are refused in rank fields.
        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = Chr(0)

    End Sub

    Private Sub cboRankBianco_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRankBianco.Leave

        cboRankBianco.Text = Trim(cboRankBianco.Text)

    End Sub

    Private Sub cboRankNero_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboRankNero.KeyPress

        If e.KeyChar = "[" Or e.KeyChar = "]" Then e.KeyChar = Chr(0)

    End Sub

    Private Sub cboRankNero_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRankNero.Leave

        cboRankNero.Text = Trim(cboRankNero.Text)

    End Sub

    Private Sub cboRegoleV_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRegoleV.SelectedIndexChanged

        ' Each index sets a complete rule set, named as the combo lists it: a language switch
        ' refills the combo before L changes. Any index past the fixed ones takes the custom rules.
        Select Case cboRegoleV.SelectedIndex
            Case R_AGA
                Regole.Nome = cboRegoleV.Text
                Regole.ConteggioTerritorio = False
                Regole.SuicidioAmmesso = False
                Regole.Ko = K_SuperSituazionale
                Regole.HandicapInHoshi = False
                Regole.IllecitoSconfitta = False
            Case R_Cinese
                Regole.Nome = cboRegoleV.Text
                Regole.ConteggioTerritorio = False
                Regole.SuicidioAmmesso = False
                Regole.Ko = K_SuperPosizionale
                Regole.HandicapInHoshi = False
                Regole.IllecitoSconfitta = False
            Case R_Giapponese
                Regole.Nome = cboRegoleV.Text
                Regole.ConteggioTerritorio = True
                Regole.SuicidioAmmesso = False
                Regole.Ko = K_Giapponese
                Regole.HandicapInHoshi = True
                Regole.IllecitoSconfitta = True
            Case R_GOE
                Regole.Nome = cboRegoleV.Text
                Regole.ConteggioTerritorio = False
                Regole.SuicidioAmmesso = True
                Regole.Ko = K_Ing
                Regole.HandicapInHoshi = False
                Regole.IllecitoSconfitta = True
            Case R_NZ
                Regole.Nome = cboRegoleV.Text
                Regole.ConteggioTerritorio = False
                Regole.SuicidioAmmesso = True
                Regole.Ko = K_SuperSituazionale
                Regole.HandicapInHoshi = False
                Regole.IllecitoSconfitta = False
            Case Else
                Regole = RegolePersonalizzate
        End Select
        ' The name is shortened to fit the button width left over after "...".
        cmdRegole.Text = Ridimensiona(Regole.Nome, cmdRegole.Font, cmdRegole.ClientSize.Width - TextRenderer.MeasureText("...", cmdRegole.Font).Width, False) & "..."

    End Sub

    Private Sub cboWebcam_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboWebcam.SelectedIndexChanged

        SelectedWebcam = cboWebcam.Text
        ResetTimeMachine()
        ' The IP camera and screenshot entries need a side field, so the combo is narrowed and no
        ' longer anchored on the right.
        If SelectedWebcam = D("IP camera", -1) Or SelectedWebcam = D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1) Then
            cboWebcam.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            cboWebcam.Width = txtWebcam.Left - cboWebcam.Left - 1
            If SelectedWebcam = D("IP camera", -1) Then
                lblWebcam.Text = D("Address (press <Enter> to confirm):", -1)
                txtWebcam.Text = LiveIP
                txtWebcam.Visible = True
                cboFinestre.Visible = False
                txtWebcam.Select()
            Else
                lblWebcam.Text = D("Exact name of the window to be captured:", -1)
                ' The same text set again would select the whole of it under Mono, and the next
                ' key typed into it would replace it.
                If cboFinestre.Text <> LiveForm Then cboFinestre.Text = LiveForm
                cboFinestre.Visible = True
                txtWebcam.Visible = False
                cboFinestre.Select()
            End If
            lblWebcam.Visible = True
        Else
            lblWebcam.Visible = False
            txtWebcam.Visible = False
            cboFinestre.Visible = False
            cboWebcam.Width = cmdWebcam.Left - cboWebcam.Left
            cboWebcam.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        End If
        Application.DoEvents()
        cmdWebcam.Enabled = cboWebcam.SelectedIndex >= 0
        ' Assigning True to an option that is already checked raises no CheckedChanged event, so
        ' in that case the source is restarted directly.
        If optWebcam.Checked = True Then
            SorgenteVideo(True)
        Else
            optWebcam.Checked = True
        End If
        Ritaglio = New Size(-1, -1)

    End Sub

    Private Sub chkKifu_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkKifu.CheckedChanged

        txtLarghezza.Enabled = chkKifu.Checked
        cboLarghezza.Enabled = chkKifu.Checked
        lblDPI.Enabled = chkKifu.Checked
        txtDPI.Enabled = chkKifu.Checked
        If chkKifu.Checked = True Then
            tipInfo.SetToolTip(cmdCreate, D("Create SGF file and kifu", -1))
            DimensioniKifu()
            ' Any error from moving focus is ignored.
            On Error Resume Next
            txtLarghezza.Select()
            On Error GoTo 0
        Else
            tipInfo.SetToolTip(cmdCreate, D("Create SGF file", -1))
        End If
        Dim I As Integer

        ' Create is enabled only after phase 2 with a finished or recorded game, and only when no
        ' row carries a warning above the mask. The last grid row is not checked.
        Dim CreazioneAmmessa As Boolean = Fase > F_AttesaPrimaBianca And (Status = S_End Or Status = S_Pause)
        For I = 0 To lstMosse.Rows.Count - 2
            If Partita.Avvisi(I) > I_MascheraBitAvvisi Then CreazioneAmmessa = False
        Next
        cmdCreate.Enabled = CreazioneAmmessa

    End Sub

    Private Sub chkTooltip_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTooltips.CheckedChanged

        stsStatus.ShowItemToolTips = chkTooltips.Checked
        tipInfo.Active = chkTooltips.Checked

    End Sub

    Private Sub chkUSM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUSM.CheckedChanged

        fraUSM.Enabled = chkUSM.Checked

    End Sub

    Private Sub chkVisualizzazione_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMostraFotogramma.CheckedChanged, chkDecorazioni.CheckedChanged, chkRettifica.CheckedChanged

        If Status = S_End Or Status = S_Pause Then
            ' Tag holds the three display settings as one string, for example "TrueFalseTrue".
            ' After the game ends, any difference from it means the view needs a refresh.
            If CStr(fraVisualizzazione.Tag) <> chkMostraFotogramma.Checked.ToString & chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString Then
                fraVisualizzazione.Text = D("&Display (refresh needed)", -1)
            Else
                fraVisualizzazione.Text = D("&Display (these options may slow down VideoKifu)", -1)
            End If
        Else
            ' While the game is running, the current settings become the reference.
            fraVisualizzazione.Tag = chkMostraFotogramma.Checked.ToString & chkDecorazioni.Checked.ToString & chkRettifica.Checked.ToString
        End If
        chkDecorazioni.Enabled = chkMostraFotogramma.Checked

    End Sub

    Private Sub cmdAggiornaElencoWebcam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAggiornaElencoWebcam.Click

        Dim DsDevices() As DirectShowLib.DsDevice = DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.VideoInputDevice)
        Dim c As DirectShowLib.DsDevice
        Dim I As Integer
        Dim WB As Integer = -1
        Dim W As String = ""

        Cursor = Cursors.WaitCursor
        Analisi = A_Stream
        cmdAggiornaElencoWebcam.Enabled = False
        ' The selected name is remembered so it can be selected again after the list is rebuilt.
        If cboWebcam.SelectedIndex >= 0 Then W = cboWebcam.SelectedItem.ToString
        ' The open capture is released before the device list is replaced.
        If Not IsNothing(CaptureZ) Then CaptureZ.Dispose()
        cboWebcam.Items.Clear()
        ' Devices come first, so a device's list position is the index passed to VideoCapture.
        For Each c In DsDevices
            cboWebcam.Items.Add(c.Name)
        Next
        cboWebcam.Items.Add(D("IP camera", -1))
        cboWebcam.Items.Add(D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1))
        ' The drop-down is as wide as its longest entry.
        cboWebcam.DropDownWidth = TextRenderer.MeasureText(D("Screenshot (at least a portion of the window to be captured MUST be visible on the screen)", -1), cboWebcam.Font).Width
        ' The stored index is clamped to the items present. For example, 7 with 5 items gives 4.
        cboFPS.SelectedIndex = Math.Max(0, Math.Min(VFPindex, cboFPS.Items.Count - 1))
        For I = 0 To cboWebcam.Items.Count - 1
            If Not String.IsNullOrEmpty(W) AndAlso W = cboWebcam.Items(I).ToString Then WB = I
        Next
        If WB >= 0 Then
            ' Only a device is opened by its index; "IP camera" and "Screenshot" come last.
            If WB < cboWebcam.Items.Count - 2 Then
                CaptureZ = New VideoCapture(WB)
            End If
            cboWebcam.SelectedIndex = WB
        End If
        cmdAggiornaElencoWebcam.Enabled = True
        cboWebcam.Enabled = cboWebcam.Items.Count > 0
        cmdWebcam.Enabled = cboWebcam.SelectedIndex >= 0 And optWebcam.Checked
        Cursor = Cursors.Default
        If cboWebcam.Items.Count > 0 Then
            cboWebcam.Select()
        Else
            cmdAggiornaElencoWebcam.Select()
        End If
        cboFinestre.Items.Clear()
        ' The window list is refilled through an EnumWindows callback.
        EnumWindowsDllImport(AddressOf FillActiveWindowsList, 0)

    End Sub

    Private Sub cmdAggiungi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAggiungi.Click

        Dim I As Integer
        Dim J As Integer

        I = lstMosse.CurrentCell.RowIndex
        ' At most 999 rows are allowed, matching the three-digit move numbers.
        If I < 0 Or lstMosse.Rows.Count < 1 Or lstMosse.Rows.Count > 999 Then Exit Sub
        If IndicePrimaBianca() < 0 And ColoreMossa(NumeroMossa(I)) = D("W", -1) And Fase = F_AttesaPrimaBianca Then Fase = F_RicercaPietre
        ' Entries are shifted down starting from the end, so each one is copied before it is
        ' overwritten.
        For J = lstMosse.Rows.Count - 1 To I + 1 Step -1
            CopiaPartitaSenzaPosizione(J - 1, J)
        Next
        ' When inserting at the last row, the previous row (or row 0) is copied into it.
        If I = lstMosse.Rows.Count - 1 Then CopiaPartitaSenzaPosizione(Math.Max(0, I - 1), I)
        If Popup.CoordinatePietra = Passo Then
            ' A pass is stored with warning value 8. Any other move is marked reliable.
            Partita.Avvisi(I) = I_PassoDaVerificare
        Else
            Partita.Avvisi(I) = I_MossaAffidabile
        End If
        Partita.Mossa(I) = Popup.CoordinatePietra
        ' The popup coordinate goes back to pass after use.
        Popup.CoordinatePietra = Passo
        lstMosse.Rows.Insert(I)
        ' A string sender such as "Popup+12" carries the source row in its digits. A "+" in
        ' position 6 also writes the move number.
        If sender.ToString.StartsWith("Popup") Then
            J = Val(Mid(sender, 7))
            If Mid(sender.ToString, 6, 1) = "+" Then lstMosse(0, I).Value = "  " & Format(NumeroMossa(J), "000") & "."
            lstMosse(1, I).Value = " " & XY2Go(Partita.Mossa(I).X, Partita.Mossa(I).Y, NumeroMossa(J))
        Else
            If NumeroMossa(I) > 0 Then lstMosse(0, I).Value = "  " & Format(NumeroMossa(I), "000") & "."
            lstMosse(1, I).Value = " " & XY2Go(Partita.Mossa(I).X, Partita.Mossa(I).Y, NumeroMossa(I))
        End If
        ' An insertion inside the handicap stones makes the handicap one stone larger before it is
        ' rebuilt from the list.
        If I < H.Pietre Then H.Pietre += 1
        H = HandicapDaLista(True)
        HandicapSet(H)
        RicostruzionePosizioneELista(True)
        ' Calls whose sender starts with "VideoKifu" leave the selection where it is.
        If Not sender.ToString.StartsWith("VideoKifu") Then
            lstMosse.CurrentCell = lstMosse.Rows(I).Cells(1)
            lstMosse_SelectionChanged(Me, EventArgs.Empty)
            lstMosse_CellClick(Me, New DataGridViewCellEventArgs(1, I))
        End If
        Catturate.Clear()

    End Sub

    Private Sub cmdArresta_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdArresta.MouseDown

        If e.Button <> MouseButtons.Left Then Exit Sub
        ' Holding the button starts the timer. Releasing it or leaving the button cancels the
        ' timer.
        cmdArresta.Text = "-5"
        tmrArresta.Enabled = True

    End Sub

    Private Sub cmdArresta_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdArresta.MouseLeave

        tmrArresta.Enabled = False
        cmdArresta.Text = ""

    End Sub

    Private Sub cmdArresta_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdArresta.MouseUp

        tmrArresta.Enabled = False
        cmdArresta.Text = ""

    End Sub

    Private Sub cmdAvviso_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAvviso.Click

        cmdAvviso.Visible = False

    End Sub

    Private Sub cmdBroadcast_Click(sender As Object, e As EventArgs) Handles lblBroadcast.Click, cmdBroadcast.Click

        If sender.ToString = D("Broadcast:", -1) Then
            frmBroadcast.Left = Left + stsStatus.Width - frmBroadcast.Width + 10
            frmBroadcast.Top = Top + Height - 25
        Else
            frmBroadcast.Left = Left + tabContenitore.Left + cmdBroadcast.Left + 18
            frmBroadcast.Top = Top + tabContenitore.Top + cmdBroadcast.Top + 58
        End If
        ' The window is kept fully within the screen bounds, with the right and bottom edges
        ' corrected before the left and top.
        If frmBroadcast.Left + frmBroadcast.Width > My.Computer.Screen.Bounds.Width Then frmBroadcast.Left = My.Computer.Screen.Bounds.Width - frmBroadcast.Width
        If frmBroadcast.Left < 0 Then frmBroadcast.Left = 0
        If frmBroadcast.Top + frmBroadcast.Height > My.Computer.Screen.Bounds.Height Then frmBroadcast.Top = My.Computer.Screen.Bounds.Height - frmBroadcast.Height
        If frmBroadcast.Top < 0 Then frmBroadcast.Top = 0
        frmBroadcast.Tag = "True"
        frmBroadcast.Show()

    End Sub

    Private Sub cmdConfermaGriglia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConfermaGriglia.Click

        DisegnaGrigliaCalibrazione(False, True)
        cmdConfermaGriglia.Visible = False
        lstMosse.Enabled = True
        cmdAggiungi.Enabled = True
        cmdTogli.Enabled = True
        cmdScambiaPietre.Enabled = True
        cmdCreate.Enabled = Fase > F_AttesaPrimaBianca
        fraFlusso.Enabled = True
        InizializzaRitagli()
        RipristinaMiniGoban()
        ' The grid is computed from the vertices before the board is copied for asynchronous use.
        CalcolaGrigliaDaVertici(Goban, True, True)
        CopiaGoban(Goban, GobanAsync)
        H2ImpostaVariabiliGlobali(GobanEsteso, GobanEstInd, Nothing, Nothing, Nothing, -1, 0, 0)
        InizializzaBirapporti()
        ' The vertex ratio is fixed at the moment the grid is confirmed.
        BirapportoVerticiConfermato = BirapportoVertici
        PdV7D = PdV()
        ' The image is square, with DG + 1 cells of DQ pixels on each side.
        FileAttualeQ = New Image(Of Bgr, Byte)((DG + 1) * DQ, (DG + 1) * DQ)
        cmdGriglia.Enabled = True
        cmdGriglia.Select()

    End Sub

    Private Sub cmdCreate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCreate.Click

        Dim GrigliaAbilitata As Boolean
        Dim Avvisi() As String

        Avvisi = CreazioneElencoAvvisi("")
        ' The grid button state is saved so it can be disabled while the dialogs are open and then
        ' restored.
        GrigliaAbilitata = cmdGriglia.Enabled
        cmdMiniGoban_Click(cmd0, EventArgs.Empty)
        ' The tooltip tag is cleared during creation and set to "Show" at the end.
        lblToolTip.Tag = ""
        cmdGriglia.Enabled = False
        ' An empty second entry means there are no warnings. Otherwise the warnings are appended
        ' and the box becomes a warning box.
        If String.IsNullOrEmpty(Avvisi(1)) Then
            MsgBox(CreazioneKifuSGF(), MsgBoxStyle.Information, "VideoKifu by Luca Bianchi & Paolo Verdi")
        Else
            MsgBox(CreazioneKifuSGF() & vbCrLf & vbCrLf & Avvisi(1), MsgBoxStyle.Exclamation, "VideoKifu by Luca Bianchi & Paolo Verdi - " & D("Warning!", -1))
        End If
        If Status <> S_Pause And Not IsNothing(FrameTemporaneo) Then picFrame.Image = FrameTemporaneo.ToBitmap
        If picEquazione.Visible Then picEquazione.Visible = False
        cmdGriglia.Enabled = GrigliaAbilitata
        lblToolTip.Tag = "Show"

    End Sub

    Private Sub cmdDestinazione_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDestinazione.Click
        ' The folder ends with "\", as the output names are joined to it as they are.
        dlgFolder.SelectedPath = txtDestinazione.Text.TrimEnd("\"c)
        If dlgFolder.ShowDialog() = DialogResult.OK Then
            txtDestinazione.Text = dlgFolder.SelectedPath
            If Strings.Right(txtDestinazione.Text, 1) <> "\" Then txtDestinazione.Text &= "\"
        End If
    End Sub

    Private Sub cmdElabora_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdElabora.Click
        ' Start, pause and resume. A pause is taken by tmrVideo at the end of its tick (Semaforo
        ' 0), which then sets Status 2 and the Play image.
        Select Case Status
            Case S_Start
                If EffettuataCalibrazioneManuale AndAlso MsgBox(D("If you start the analysis with a manual calibration of the grid, instead of the automatic one, grid's movements will NOT be tracked during the game." & vbNewLine &
                                                                  "Do you want to continue?", -1), vbYesNo + vbQuestion, "VideoKifu by Anna Verdi & Marco Neri - " + D("Warning!", -1)) = MsgBoxResult.No Then Exit Sub
                ' A new game: every output file is named after it.
                VKTV.GameID = Format(Now, "yyyy-MM-dd HH.mm.ss")
                MassimizzaForm()
                ' The grid found is taken as confirmed, as cmdConfermaGriglia does after a
                ' manual calibration. Its corners are the first position's, which the moves carry
                ' on and tracking, when on, updates; going back to a move restores them.
                InizializzaRitagli()
                CalcolaGrigliaDaVertici(Goban, True, True)
                For x As Integer = 0 To 1
                    For y As Integer = 0 To 1
                        Partita.Vertici(x, y, 0) = Goban(x * DG1, y * DG1)
                    Next
                Next
                CopiaGoban(Goban, GobanAsync)
                InizializzaBirapporti()
                BirapportoVerticiConfermato = BirapportoVertici
                PdV7D = PdV()
                FileAttualeQ = New Image(Of Bgr, Byte)((DG + 1) * DQ, (DG + 1) * DQ)
                InizioAnalisi = Now
                Fase = F_Inizializzazioni
                Status = S_Run
                OGSTimersManagement()
                If Analisi = A_Stream AndAlso Not bgwSalvaFrame.IsBusy Then bgwSalvaFrame.RunWorkerAsync()
                cboRotazione.Enabled = False
                lblRegole.Enabled = False
                cboRegoleV.Enabled = False
                ' The frame can be enlarged while the analysis runs (IngrandimentoFrame).
                lblIngrandimento.Enabled = True
            Case S_Run
                Semaforo = 0
                Exit Sub
            Case S_Pause
                Status = S_Run
            Case Else
                Exit Sub
        End Select
        Semaforo = 1
        cmdElabora.ImageKey = "cmdPause.png"
        ' The hover tips name the points of the grid the analysis runs on, as after a LoadVK.
        lblToolTip.Tag = "Show"
        tmrVideo.Enabled = True
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' FormClosing asks for confirmation, saves and cleans up, as the close box does.
        Close()
    End Sub

    Private Sub cmdFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFile.Click
        ' A video becomes the source and a .vk reloads a saved analysis, as from the command
        ' line; a game already analysed or loaded is cleared first.
        With dlgBrowser
            .Filter = D("VideoKifu files|*.asf;*.avi;*.flv;*.m4v;*.mkv;*.mov;*.mp4;*.mpg;*.mpeg;*.webm;*.wmv;*.vk|All files|*.*", -1)
            .FilterIndex = 0
            .FileName = ""
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            If Status <> S_Start Or CaricatoVK Then ResetGlobale()
            txtFile.Text = .FileName
        End With
        NomeSorgenteVideo = txtFile.Text
        If txtFile.Text.ToLower.EndsWith(".vk") Then
            LoadVK()
            Exit Sub
        End If
        ' Checking optFile opens the source through its CheckedChanged.
        If optFile.Checked Then SorgenteVideo(True) Else optFile.Checked = True
        InizializzaSliderMosse()
    End Sub

    Private Sub cmdGriglia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGriglia.Click
        ' The grid is set by hand on a still frame. A running analysis is only paused, at the end
        ' of its tick (the click may come within one, which can not be waited for here); the
        ' preview stops, and tmrVideo does not restart itself while the grid is set.
        If Status = S_Run Then
            cmdElabora_Click(cmdElabora, EventArgs.Empty)
            Exit Sub
        End If
        tmrVideo.Enabled = False
        ' With no grid found, a board in perspective in the middle of the frame is the start.
        If DG < 0 Then InizializzaGoban()
        EffettuataCalibrazioneManuale = True
        ' What cmdConfermaGriglia gives back; a start can follow the confirmation.
        lstMosse.Enabled = False
        cmdAggiungi.Enabled = False
        cmdTogli.Enabled = False
        cmdScambiaPietre.Enabled = False
        cmdCreate.Enabled = False
        fraFlusso.Enabled = False
        cmdGriglia.Enabled = False
        If Status = S_Start Then cmdElabora.Enabled = txtDestinazione.BackColor = SystemColors.Control
        ' Before the analysis <Esc> changes the size and restores the corners of this position,
        ' which are stored here; afterwards it changes the spacing type.
        If Fase = F_RiconoscimentoGriglia Then
            For x As Integer = 0 To 1
                For y As Integer = 0 To 1
                    Partita.Vertici(x, y, Numero) = Goban(x * DG1, y * DG1)
                Next
            Next
            cmdConfermaGriglia.Text = D("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." + vbCrLf +
                                        "<Esc> to restore the grid and change its size (at the moment: ###x###).", -1).Replace("###", Format(DG))
        Else
            cmdConfermaGriglia.Text = D("Verify &alignment between the red grid and the goban; in case fix it with the mouse and/or the arrow keys." + vbCrLf +
                                        "<Esc> to restore the grid and change spacing type (at the moment: " + If(SpaziaturaHT, "computed", "projective") + " spacing).", -1)
        End If
        ' The designer's colour: yellow comes back with the first change.
        cmdConfermaGriglia.BackColor = Color.FromArgb(224, 255, 192)
        cmdConfermaGriglia.Visible = True
        DisegnaGrigliaCalibrazione(True, False)
        ' The top left corner is taken as a click on it would, with the zoom and its help.
        DisegnaZoom(New PointF(Goban(0, 0).X * picFrame.Width / picFrame.Image.Width, Goban(0, 0).Y * picFrame.Height / picFrame.Image.Height), True, True)
        lblToolTip.Left = fraPartita.Left + picStones.Left + picStones.Width \ 2 + 8
        lblToolTip.Top = fraPartita.Top + picStones.Top + picStones.Height \ 2 + 18
        ToolTipFrame(ToolTipP)
        cmdConfermaGriglia.Select()
    End Sub

    Private Sub cmdInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        frmAbout.ShowDialog()
    End Sub

    Private Sub cmdMiniGoban_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd0.Click, cmdSX.Click, cmdDX.Click
        ' cmd0 goes back to the latest analysed frame (a paused or ended video file seeks it
        ' through the slider) and to the slot the analysis goes on from, showing the last move.
        ' cmdSX and cmdDX step the mini-board one move back or on, which opens the way back.
        If sender Is cmd0 Then
            If Analisi = A_File And (Status = S_Pause Or Status = S_End) Then
                trbMosse.Value = Math.Min(Math.Max(OldFrame, trbMosse.Minimum), trbMosse.Maximum)
                trbMosse_Scroll(trbMosse, EventArgs.Empty)
            End If
            Numero = Math.Max(lstMosse.Rows.Count - 1, 0)
            DisegnaMiniGoban(Math.Max(Numero - 1, 0), -1, -1, True)
            cmd0.Enabled = False
        Else
            Dim n As Integer = CInt(Val(picStones.Tag)) + If(sender Is cmdSX, -1, 1)
            DisegnaMiniGoban(Math.Max(0, Math.Min(n, lstMosse.Rows.Count - 2)), -1, -1, True)
            cmd0.Enabled = True
        End If
    End Sub

    Private Sub cmdPosizioneNero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPosizioneNero.Click
        ' Hiding the button confirms the side and ends the wait in SceltaPosizioneNero.
        cmdPosizioneNero.Visible = False
    End Sub

    Private Sub cmdPunteggio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPunteggio.Click
        ' Before two walls can cross the board no game is finished enough to be counted.
        If NumeroMossa() < 2 * DG Then
            MsgBox(D("Warning: function available after ### moves.", -1).Replace("###", Format(2 * DG)), vbExclamation, "VideoKifu by Luca Bianchi & Paolo Verdi - " & D("Warning!", -1))
            Exit Sub
        End If
        ' During the analysis the count holds up the UI thread, and the players may see it.
        If Status = S_Run AndAlso MsgBox(D("Warning: pressing this button will interrupt the analysis for a few seconds. Besides, it would not be wise to use this feature if players are able to read its outcome.", -1),
                                         vbOKCancel + vbExclamation + vbDefaultButton2, "VideoKifu by Luca Bianchi & Paolo Verdi - " & D("Warning!", -1)) <> MsgBoxResult.OK Then Exit Sub
        MostraRisultati()
    End Sub

    Private Sub cmdRegole_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRegole.Click

        ' An open modeless dialog is only brought forward: ShowDialog would throw, and reloading
        ' would drop the user's edits.
        If frmRules.Visible Then frmRules.Activate() : Exit Sub
        ' The dialog opens under the button that called it, within the screen; a True Tag makes
        ' it load the current rules.
        Dim P As Point = sender.PointToScreen(New Point(0, sender.Height))
        frmRules.Location = New Point(Math.Min(P.X, My.Computer.Screen.Bounds.Width - frmRules.Width), Math.Min(P.Y, My.Computer.Screen.Bounds.Height - frmRules.Height))
        frmRules.Tag = True
        ' From the Video tab during an analysis the dialog is modeless, so the analysis goes on
        ' and its OK rebuilds the list; elsewhere it is modal and the list is rebuilt here.
        If sender Is cmdRegoleV And Status <> S_Start Then
            frmRules.Show(Me)
        ElseIf frmRules.ShowDialog(Me) = DialogResult.OK Then
            RicostruzioneLista()
        End If

    End Sub

    Private Sub cmdRegoleV_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRegoleV.Click
        cmdRegole_Click(sender, e)
    End Sub

    Private Sub cmdSaveVK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveVK.Click
        Dim Esistente As Boolean
        Dim S As String = SaveVK(Esistente)
        ' SaveVK returns the file, or a message after a space (a bare space: no game to name it).
        If S.StartsWith(" ") Then
            MsgBox(If(S = " ", D("It is impossible to save the analysis of the game.", -1), Mid(S, 2)), vbExclamation, "VideoKifu by Luca Bianchi & Paolo Verdi - " & D("Warning!", -1))
        Else
            MsgBox(D("Game analysis saved in the file:", -1) & vbCrLf & S, MsgBoxStyle.Information, "VideoKifu by Luca Bianchi & Paolo Verdi")
        End If
    End Sub

    Private Function cmdScambiaPietre_Click(ByVal sender As Object, ByVal e As System.EventArgs) As DialogResult Handles cmdScambiaPietre.Click
        ' The colour of a stone follows its row, so a swap exchanges the points of two rows: the
        ' selected one and the previous or the next, or every pair from the selected or the next
        ' row to the end. Only a paused or ended game, on a move row, is changed.
        If Not (Status = S_Pause Or Status = S_End) OrElse lstMosse.CurrentCell Is Nothing OrElse lstMosse.CurrentCell.RowIndex > lstMosse.Rows.Count - 2 Then
            Beep()
            Return DialogResult.Cancel
        End If
        Dim I As Integer = lstMosse.CurrentCell.RowIndex
        Dim Da As Integer = -1
        ' Tag asks frmSwap to set its choices up again for this row.
        frmSwap.Tag = True
        frmSwap.Location = New Point(Math.Min(Cursor.Position.X, My.Computer.Screen.Bounds.Width - frmSwap.Width), Math.Min(Cursor.Position.Y, My.Computer.Screen.Bounds.Height - frmSwap.Height))
        cmdScambiaPietre_Click = frmSwap.ShowDialog(Me)
        If cmdScambiaPietre_Click <> DialogResult.OK Then Exit Function
        If frmSwap.optScambiaCoppiaPrecedente.Checked Then Da = I - 1
        If frmSwap.optScambiaCoppiaSuccessiva.Checked Or frmSwap.optScambiaDaCellaSelezionata.Checked Then Da = I
        If frmSwap.optScambiaDaCellaSuccessiva.Checked Then Da = I + 1
        ' "Do not swap any stone" leaves Da at -1.
        If Da < 0 Then Exit Function
        For J As Integer = Da To If(frmSwap.optScambiaDaCellaSelezionata.Checked Or frmSwap.optScambiaDaCellaSuccessiva.Checked, lstMosse.Rows.Count - 3, Da) Step 2
            Dim P As Point = Partita.Mossa(J)
            Partita.Mossa(J) = Partita.Mossa(J + 1)
            Partita.Mossa(J + 1) = P
            ' As PopupAMossa does, the warnings of moved stones are cleared before the rebuild.
            Partita.Avvisi(J) = 0
            Partita.Avvisi(J + 1) = 0
        Next
        RicostruzionePosizioneELista(True)
    End Function

    Private Sub cmdScoreOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdScoreOK.Click
        MostraRisultati()
    End Sub

End Class
