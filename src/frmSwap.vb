Option Explicit On
Option Strict On
Option Infer Off

Public Class frmSwap

  Private Sub Traduzione()
    Me.Text = "VideoKifu - " & D("Swap stones' colour")
    Me.fraSwap.Text = D("&Swapping mode")
    Me.optNessunoScambio.Text = D("Do not swap any stone")
    Me.optScambiaCoppiaPrecedente.Text = D("Swap only the selected stone with the previous one")
    Me.optScambiaCoppiaSuccessiva.Text = D("Swap only the selected stone with the following one")
    Me.optScambiaDaCellaSelezionata.Text = D("Swap all the couples of stones from the selected stone onwards")
    Me.optScambiaDaCellaSuccessiva.Text = D("Swap all the couples of stones after the selected stone onwards")
    Me.cmdOK.Text = D("&OK")
    Me.cmdAnnulla.Text = D("&Cancel")
  End Sub

  Private Sub frmSwap_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.VisibleChanged
    Dim iNumeroVociVisibili As Integer
    iNumeroVociVisibili = 0
    ' Activated fires each time the dialog regains focus, and where no window manager activates
    ' it (Mono on a bare X server) only VisibleChanged comes; the Tag flag, which the caller must
    ' set to True before showing, makes this setup run once per showing.
    If CBool(Me.Tag) Then
      Me.Tag = False
      ' traduzione
      Traduzione()
      ' mostra o nasconde le voci che non si possono premere
      Me.optScambiaCoppiaPrecedente.Visible = frmMain.lstMosse.CurrentCell.RowIndex > 0 And Not Me.optNessunoScambio.Visible
      ' With 10 rows, the pair with the following stone is offered for rows 0 to 7.
      Me.optScambiaCoppiaSuccessiva.Visible = frmMain.lstMosse.CurrentCell.RowIndex < frmMain.lstMosse.Rows.Count - 2 And Not Me.optNessunoScambio.Visible
      ' The two bulk options depend on the parity of the rows left, so at most one is shown: with
      ' 10 rows, row 3 leaves 7 and gets this one, row 4 leaves 6 and gets the next.
      Me.optScambiaDaCellaSelezionata.Visible = (frmMain.lstMosse.Rows.Count - frmMain.lstMosse.CurrentCell.RowIndex) Mod 2 = 1 And frmMain.lstMosse.CurrentCell.RowIndex < frmMain.lstMosse.Rows.Count - 4
      Me.optScambiaDaCellaSuccessiva.Visible = (frmMain.lstMosse.Rows.Count - frmMain.lstMosse.CurrentCell.RowIndex) Mod 2 = 0 And frmMain.lstMosse.CurrentCell.RowIndex < frmMain.lstMosse.Rows.Count - 3
      ' nel caso in cui sei tra le mosse e non sei alla voce finale posso non aver l'abilitazione del valore di default,
      ' in tale caso non posso forzare
      If Me.optNessunoScambio.Visible AndAlso Not CBool(Me.optNessunoScambio.Tag) Then
        ' non mette a false quella di default
        Me.optScambiaDaCellaSelezionata.Visible = False
        Me.optScambiaDaCellaSuccessiva.Visible = False
      End If
      ' posizione delle voci visibili
      If Me.optNessunoScambio.Visible Then
        iNumeroVociVisibili = iNumeroVociVisibili + 1
      End If
      If Me.optScambiaCoppiaPrecedente.Visible Then
        ' Options are placed 23 pixels apart from 19, the designer's own spacing, so hidden
        ' options leave no gaps.
        Me.optScambiaCoppiaPrecedente.Top = 19 + 23 * iNumeroVociVisibili
        iNumeroVociVisibili = iNumeroVociVisibili + 1
      End If
      If Me.optScambiaCoppiaSuccessiva.Visible Then
        Me.optScambiaCoppiaSuccessiva.Top = 19 + 23 * iNumeroVociVisibili
        iNumeroVociVisibili = iNumeroVociVisibili + 1
      End If
      If Me.optScambiaDaCellaSelezionata.Visible Then
        Me.optScambiaDaCellaSelezionata.Top = 19 + 23 * iNumeroVociVisibili
        iNumeroVociVisibili = iNumeroVociVisibili + 1
      End If
      If Me.optScambiaDaCellaSuccessiva.Visible Then
        Me.optScambiaDaCellaSuccessiva.Top = 19 + 23 * iNumeroVociVisibili
        iNumeroVociVisibili = iNumeroVociVisibili + 1
      End If
      ' imposta la grandezza della maschera
      Me.Height = 104 + 23 * iNumeroVociVisibili
      ' imposta i valori a seconda della selezione
      Me.optScambiaCoppiaPrecedente.Checked = Me.optScambiaCoppiaPrecedente.Visible
      ' These buttons share one group box, so each True unchecks the others and the last visible
      ' option in this order stays selected.
      Me.optScambiaCoppiaSuccessiva.Checked = Me.optScambiaCoppiaSuccessiva.Visible
      Me.optScambiaDaCellaSuccessiva.Checked = Me.optScambiaDaCellaSuccessiva.Visible
      Me.optScambiaDaCellaSelezionata.Checked = Me.optScambiaDaCellaSelezionata.Visible
      ' imposta il pulsante default
      If Me.optNessunoScambio.Visible And Not Me.optScambiaDaCellaSuccessiva.Checked And Not Me.optScambiaDaCellaSelezionata.Checked Then
        ' This overrides the pair options but never a bulk one.
        Me.optNessunoScambio.Checked = True
      End If
    End If
  End Sub

  Private Sub frmSwap_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    cmdOK.Image = frmMain.imlIcone.Images("OK.png")
    cmdAnnulla.Image = frmMain.imlIcone.Images("Cancel.png")
  End Sub

End Class
