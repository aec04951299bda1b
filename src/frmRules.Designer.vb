<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRules
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla all'interno dell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRules))
        Me.fraHandicap = New System.Windows.Forms.GroupBox()
        Me.optLibero = New System.Windows.Forms.RadioButton()
        Me.optHoshi = New System.Windows.Forms.RadioButton()
        Me.fraKo = New System.Windows.Forms.GroupBox()
        Me.optFisso = New System.Windows.Forms.RadioButton()
        Me.optCicloCorto = New System.Windows.Forms.RadioButton()
        Me.optCicloLungo = New System.Windows.Forms.RadioButton()
        Me.optIng = New System.Windows.Forms.RadioButton()
        Me.optSuperSituazionaleNaturale = New System.Windows.Forms.RadioButton()
        Me.optSuperSituazionale = New System.Windows.Forms.RadioButton()
        Me.optSuperPosizionale = New System.Windows.Forms.RadioButton()
        Me.optGiapponese = New System.Windows.Forms.RadioButton()
        Me.txtNome = New System.Windows.Forms.TextBox()
        Me.lblNome = New System.Windows.Forms.Label()
        Me.fraSuicidio = New System.Windows.Forms.GroupBox()
        Me.optAmmesso = New System.Windows.Forms.RadioButton()
        Me.optVietato = New System.Windows.Forms.RadioButton()
        Me.fraConteggio = New System.Windows.Forms.GroupBox()
        Me.optArea = New System.Windows.Forms.RadioButton()
        Me.optTerritorio = New System.Windows.Forms.RadioButton()
        Me.fraIllecito = New System.Windows.Forms.GroupBox()
        Me.optPasso = New System.Windows.Forms.RadioButton()
        Me.optSconfitta = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.fraHandicap.SuspendLayout()
        Me.fraKo.SuspendLayout()
        Me.fraSuicidio.SuspendLayout()
        Me.fraConteggio.SuspendLayout()
        Me.fraIllecito.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraHandicap
        '
        Me.fraHandicap.Controls.Add(Me.optLibero)
        Me.fraHandicap.Controls.Add(Me.optHoshi)
        Me.fraHandicap.Location = New System.Drawing.Point(435, 9)
        Me.fraHandicap.Name = "fraHandicap"
        Me.fraHandicap.Size = New System.Drawing.Size(200, 63)
        Me.fraHandicap.TabIndex = 19
        Me.fraHandicap.TabStop = False
        Me.fraHandicap.Text = "fraHandicap"
        '
        'optLibero
        '
        Me.optLibero.AutoSize = True
        Me.optLibero.BackColor = System.Drawing.Color.Transparent
        Me.optLibero.Location = New System.Drawing.Point(6, 42)
        Me.optLibero.Name = "optLibero"
        Me.optLibero.Size = New System.Drawing.Size(69, 17)
        Me.optLibero.TabIndex = 21
        Me.optLibero.TabStop = True
        Me.optLibero.Text = "optLibero"
        Me.optLibero.UseVisualStyleBackColor = False
        '
        'optHoshi
        '
        Me.optHoshi.AutoSize = True
        Me.optHoshi.BackColor = System.Drawing.Color.Transparent
        Me.optHoshi.Location = New System.Drawing.Point(6, 19)
        Me.optHoshi.Name = "optHoshi"
        Me.optHoshi.Size = New System.Drawing.Size(67, 17)
        Me.optHoshi.TabIndex = 20
        Me.optHoshi.TabStop = True
        Me.optHoshi.Text = "optHoshi"
        Me.optHoshi.UseVisualStyleBackColor = False
        '
        'fraKo
        '
        Me.fraKo.Controls.Add(Me.optFisso)
        Me.fraKo.Controls.Add(Me.optCicloCorto)
        Me.fraKo.Controls.Add(Me.optCicloLungo)
        Me.fraKo.Controls.Add(Me.optIng)
        Me.fraKo.Controls.Add(Me.optSuperSituazionaleNaturale)
        Me.fraKo.Controls.Add(Me.optSuperSituazionale)
        Me.fraKo.Controls.Add(Me.optSuperPosizionale)
        Me.fraKo.Controls.Add(Me.optGiapponese)
        Me.fraKo.Location = New System.Drawing.Point(223, 9)
        Me.fraKo.Name = "fraKo"
        Me.fraKo.Size = New System.Drawing.Size(200, 201)
        Me.fraKo.TabIndex = 10
        Me.fraKo.TabStop = False
        Me.fraKo.Text = "fraKo"
        '
        'optFisso
        '
        Me.optFisso.AutoSize = True
        Me.optFisso.BackColor = System.Drawing.Color.Transparent
        Me.optFisso.Location = New System.Drawing.Point(6, 180)
        Me.optFisso.Name = "optFisso"
        Me.optFisso.Size = New System.Drawing.Size(64, 17)
        Me.optFisso.TabIndex = 18
        Me.optFisso.TabStop = True
        Me.optFisso.Text = "optFisso"
        Me.optFisso.UseVisualStyleBackColor = False
        '
        'optCicloCorto
        '
        Me.optCicloCorto.AutoSize = True
        Me.optCicloCorto.BackColor = System.Drawing.Color.Transparent
        Me.optCicloCorto.Location = New System.Drawing.Point(6, 157)
        Me.optCicloCorto.Name = "optCicloCorto"
        Me.optCicloCorto.Size = New System.Drawing.Size(88, 17)
        Me.optCicloCorto.TabIndex = 17
        Me.optCicloCorto.TabStop = True
        Me.optCicloCorto.Text = "optCicloCorto"
        Me.optCicloCorto.UseVisualStyleBackColor = False
        '
        'optCicloLungo
        '
        Me.optCicloLungo.AutoSize = True
        Me.optCicloLungo.BackColor = System.Drawing.Color.Transparent
        Me.optCicloLungo.Location = New System.Drawing.Point(6, 134)
        Me.optCicloLungo.Name = "optCicloLungo"
        Me.optCicloLungo.Size = New System.Drawing.Size(93, 17)
        Me.optCicloLungo.TabIndex = 16
        Me.optCicloLungo.TabStop = True
        Me.optCicloLungo.Text = "optCicloLungo"
        Me.optCicloLungo.UseVisualStyleBackColor = False
        '
        'optIng
        '
        Me.optIng.AutoSize = True
        Me.optIng.BackColor = System.Drawing.Color.Transparent
        Me.optIng.Location = New System.Drawing.Point(6, 111)
        Me.optIng.Name = "optIng"
        Me.optIng.Size = New System.Drawing.Size(55, 17)
        Me.optIng.TabIndex = 15
        Me.optIng.TabStop = True
        Me.optIng.Text = "optIng"
        Me.optIng.UseVisualStyleBackColor = False
        '
        'optSuperSituazionaleNaturale
        '
        Me.optSuperSituazionaleNaturale.AutoSize = True
        Me.optSuperSituazionaleNaturale.BackColor = System.Drawing.Color.Transparent
        Me.optSuperSituazionaleNaturale.Location = New System.Drawing.Point(6, 88)
        Me.optSuperSituazionaleNaturale.Name = "optSuperSituazionaleNaturale"
        Me.optSuperSituazionaleNaturale.Size = New System.Drawing.Size(165, 17)
        Me.optSuperSituazionaleNaturale.TabIndex = 14
        Me.optSuperSituazionaleNaturale.TabStop = True
        Me.optSuperSituazionaleNaturale.Text = "optSuperSituazionaleNaturale"
        Me.optSuperSituazionaleNaturale.UseVisualStyleBackColor = False
        '
        'optSuperSituazionale
        '
        Me.optSuperSituazionale.AutoSize = True
        Me.optSuperSituazionale.BackColor = System.Drawing.Color.Transparent
        Me.optSuperSituazionale.Location = New System.Drawing.Point(6, 65)
        Me.optSuperSituazionale.Name = "optSuperSituazionale"
        Me.optSuperSituazionale.Size = New System.Drawing.Size(125, 17)
        Me.optSuperSituazionale.TabIndex = 13
        Me.optSuperSituazionale.TabStop = True
        Me.optSuperSituazionale.Text = "optSuperSituazionale"
        Me.optSuperSituazionale.UseVisualStyleBackColor = False
        '
        'optSuperPosizionale
        '
        Me.optSuperPosizionale.AutoSize = True
        Me.optSuperPosizionale.BackColor = System.Drawing.Color.Transparent
        Me.optSuperPosizionale.Location = New System.Drawing.Point(6, 42)
        Me.optSuperPosizionale.Name = "optSuperPosizionale"
        Me.optSuperPosizionale.Size = New System.Drawing.Size(121, 17)
        Me.optSuperPosizionale.TabIndex = 12
        Me.optSuperPosizionale.TabStop = True
        Me.optSuperPosizionale.Text = "optSuperPosizionale"
        Me.optSuperPosizionale.UseVisualStyleBackColor = False
        '
        'optGiapponese
        '
        Me.optGiapponese.AutoSize = True
        Me.optGiapponese.BackColor = System.Drawing.Color.Transparent
        Me.optGiapponese.Location = New System.Drawing.Point(6, 19)
        Me.optGiapponese.Name = "optGiapponese"
        Me.optGiapponese.Size = New System.Drawing.Size(97, 17)
        Me.optGiapponese.TabIndex = 11
        Me.optGiapponese.TabStop = True
        Me.optGiapponese.Text = "optGiapponese"
        Me.optGiapponese.UseVisualStyleBackColor = False
        '
        'txtNome
        '
        Me.txtNome.Location = New System.Drawing.Point(11, 27)
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Size = New System.Drawing.Size(200, 20)
        Me.txtNome.TabIndex = 3
        '
        'lblNome
        '
        Me.lblNome.AutoSize = True
        Me.lblNome.Location = New System.Drawing.Point(8, 9)
        Me.lblNome.Name = "lblNome"
        Me.lblNome.Size = New System.Drawing.Size(45, 13)
        Me.lblNome.TabIndex = 2
        Me.lblNome.Text = "lblNome"
        '
        'fraSuicidio
        '
        Me.fraSuicidio.Controls.Add(Me.optAmmesso)
        Me.fraSuicidio.Controls.Add(Me.optVietato)
        Me.fraSuicidio.Location = New System.Drawing.Point(11, 147)
        Me.fraSuicidio.Name = "fraSuicidio"
        Me.fraSuicidio.Size = New System.Drawing.Size(200, 63)
        Me.fraSuicidio.TabIndex = 7
        Me.fraSuicidio.TabStop = False
        Me.fraSuicidio.Text = "fraSuicidio"
        '
        'optAmmesso
        '
        Me.optAmmesso.AutoSize = True
        Me.optAmmesso.BackColor = System.Drawing.Color.Transparent
        Me.optAmmesso.Location = New System.Drawing.Point(6, 42)
        Me.optAmmesso.Name = "optAmmesso"
        Me.optAmmesso.Size = New System.Drawing.Size(85, 17)
        Me.optAmmesso.TabIndex = 9
        Me.optAmmesso.TabStop = True
        Me.optAmmesso.Text = "optAmmesso"
        Me.optAmmesso.UseVisualStyleBackColor = False
        '
        'optVietato
        '
        Me.optVietato.AutoSize = True
        Me.optVietato.BackColor = System.Drawing.Color.Transparent
        Me.optVietato.Location = New System.Drawing.Point(6, 19)
        Me.optVietato.Name = "optVietato"
        Me.optVietato.Size = New System.Drawing.Size(73, 17)
        Me.optVietato.TabIndex = 8
        Me.optVietato.TabStop = True
        Me.optVietato.Text = "optVietato"
        Me.optVietato.UseVisualStyleBackColor = False
        '
        'fraConteggio
        '
        Me.fraConteggio.Controls.Add(Me.optArea)
        Me.fraConteggio.Controls.Add(Me.optTerritorio)
        Me.fraConteggio.Location = New System.Drawing.Point(11, 78)
        Me.fraConteggio.Name = "fraConteggio"
        Me.fraConteggio.Size = New System.Drawing.Size(200, 63)
        Me.fraConteggio.TabIndex = 4
        Me.fraConteggio.TabStop = False
        Me.fraConteggio.Text = "fraConteggio"
        '
        'optArea
        '
        Me.optArea.AutoSize = True
        Me.optArea.BackColor = System.Drawing.Color.Transparent
        Me.optArea.Location = New System.Drawing.Point(6, 42)
        Me.optArea.Name = "optArea"
        Me.optArea.Size = New System.Drawing.Size(62, 17)
        Me.optArea.TabIndex = 6
        Me.optArea.TabStop = True
        Me.optArea.Text = "optArea"
        Me.optArea.UseVisualStyleBackColor = False
        '
        'optTerritorio
        '
        Me.optTerritorio.AutoSize = True
        Me.optTerritorio.BackColor = System.Drawing.Color.Transparent
        Me.optTerritorio.Location = New System.Drawing.Point(6, 19)
        Me.optTerritorio.Name = "optTerritorio"
        Me.optTerritorio.Size = New System.Drawing.Size(81, 17)
        Me.optTerritorio.TabIndex = 5
        Me.optTerritorio.TabStop = True
        Me.optTerritorio.Text = "optTerritorio"
        Me.optTerritorio.UseVisualStyleBackColor = False
        '
        'fraIllecito
        '
        Me.fraIllecito.Controls.Add(Me.optPasso)
        Me.fraIllecito.Controls.Add(Me.optSconfitta)
        Me.fraIllecito.Location = New System.Drawing.Point(435, 78)
        Me.fraIllecito.Name = "fraIllecito"
        Me.fraIllecito.Size = New System.Drawing.Size(200, 63)
        Me.fraIllecito.TabIndex = 22
        Me.fraIllecito.TabStop = False
        Me.fraIllecito.Text = "fraIllecito"
        '
        'optPasso
        '
        Me.optPasso.AutoSize = True
        Me.optPasso.BackColor = System.Drawing.Color.Transparent
        Me.optPasso.Location = New System.Drawing.Point(6, 42)
        Me.optPasso.Name = "optPasso"
        Me.optPasso.Size = New System.Drawing.Size(69, 17)
        Me.optPasso.TabIndex = 24
        Me.optPasso.TabStop = True
        Me.optPasso.Text = "optPasso"
        Me.optPasso.UseVisualStyleBackColor = False
        '
        'optSconfitta
        '
        Me.optSconfitta.AutoSize = True
        Me.optSconfitta.BackColor = System.Drawing.Color.Transparent
        Me.optSconfitta.Location = New System.Drawing.Point(6, 19)
        Me.optSconfitta.Name = "optSconfitta"
        Me.optSconfitta.Size = New System.Drawing.Size(82, 17)
        Me.optSconfitta.TabIndex = 23
        Me.optSconfitta.TabStop = True
        Me.optSconfitta.Text = "optSconfitta"
        Me.optSconfitta.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Enabled = False
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(434, 188)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(98, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAnnulla.Location = New System.Drawing.Point(538, 188)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(98, 23)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "cmdAnnulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'frmRules
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(646, 221)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraIllecito)
        Me.Controls.Add(Me.fraConteggio)
        Me.Controls.Add(Me.fraSuicidio)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.fraKo)
        Me.Controls.Add(Me.fraHandicap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRules"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "False"
        Me.Text = "frmRules"
        Me.fraHandicap.ResumeLayout(False)
        Me.fraHandicap.PerformLayout()
        Me.fraKo.ResumeLayout(False)
        Me.fraKo.PerformLayout()
        Me.fraSuicidio.ResumeLayout(False)
        Me.fraSuicidio.PerformLayout()
        Me.fraConteggio.ResumeLayout(False)
        Me.fraConteggio.PerformLayout()
        Me.fraIllecito.ResumeLayout(False)
        Me.fraIllecito.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fraHandicap As System.Windows.Forms.GroupBox
    Friend WithEvents optLibero As System.Windows.Forms.RadioButton
    Friend WithEvents optHoshi As System.Windows.Forms.RadioButton
    Friend WithEvents fraKo As System.Windows.Forms.GroupBox
    Friend WithEvents optCicloLungo As System.Windows.Forms.RadioButton
    Friend WithEvents optIng As System.Windows.Forms.RadioButton
    Friend WithEvents optSuperSituazionaleNaturale As System.Windows.Forms.RadioButton
    Friend WithEvents optSuperSituazionale As System.Windows.Forms.RadioButton
    Friend WithEvents optSuperPosizionale As System.Windows.Forms.RadioButton
    Friend WithEvents optGiapponese As System.Windows.Forms.RadioButton
    Friend WithEvents txtNome As System.Windows.Forms.TextBox
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents fraSuicidio As System.Windows.Forms.GroupBox
    Friend WithEvents optAmmesso As System.Windows.Forms.RadioButton
    Friend WithEvents optVietato As System.Windows.Forms.RadioButton
    Friend WithEvents fraConteggio As System.Windows.Forms.GroupBox
    Friend WithEvents optArea As System.Windows.Forms.RadioButton
    Friend WithEvents optTerritorio As System.Windows.Forms.RadioButton
    Friend WithEvents optFisso As System.Windows.Forms.RadioButton
    Friend WithEvents optCicloCorto As System.Windows.Forms.RadioButton
    Friend WithEvents fraIllecito As System.Windows.Forms.GroupBox
    Friend WithEvents optPasso As System.Windows.Forms.RadioButton
    Friend WithEvents optSconfitta As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
End Class
