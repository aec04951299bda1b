<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSwap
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSwap))
        Me.fraSwap = New System.Windows.Forms.GroupBox()
        Me.optNessunoScambio = New System.Windows.Forms.RadioButton()
        Me.optScambiaDaCellaSuccessiva = New System.Windows.Forms.RadioButton()
        Me.optScambiaDaCellaSelezionata = New System.Windows.Forms.RadioButton()
        Me.optScambiaCoppiaSuccessiva = New System.Windows.Forms.RadioButton()
        Me.optScambiaCoppiaPrecedente = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.fraSwap.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraSwap
        '
        Me.fraSwap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSwap.Controls.Add(Me.optNessunoScambio)
        Me.fraSwap.Controls.Add(Me.optScambiaDaCellaSuccessiva)
        Me.fraSwap.Controls.Add(Me.optScambiaDaCellaSelezionata)
        Me.fraSwap.Controls.Add(Me.optScambiaCoppiaSuccessiva)
        Me.fraSwap.Controls.Add(Me.optScambiaCoppiaPrecedente)
        Me.fraSwap.Location = New System.Drawing.Point(11, 9)
        Me.fraSwap.Name = "fraSwap"
        Me.fraSwap.Size = New System.Drawing.Size(334, 132)
        Me.fraSwap.TabIndex = 2
        Me.fraSwap.TabStop = False
        Me.fraSwap.Text = "fraSwap"
        '
        'optNessunoScambio
        '
        Me.optNessunoScambio.AutoSize = True
        Me.optNessunoScambio.Location = New System.Drawing.Point(6, 19)
        Me.optNessunoScambio.Name = "optNessunoScambio"
        Me.optNessunoScambio.Size = New System.Drawing.Size(123, 17)
        Me.optNessunoScambio.TabIndex = 3
        Me.optNessunoScambio.TabStop = True
        Me.optNessunoScambio.Text = "optNessunoScambio"
        Me.optNessunoScambio.UseVisualStyleBackColor = True
        Me.optNessunoScambio.Visible = False
        '
        'optScambiaDaCellaSuccessiva
        '
        Me.optScambiaDaCellaSuccessiva.AutoSize = True
        Me.optScambiaDaCellaSuccessiva.BackColor = System.Drawing.Color.Transparent
        Me.optScambiaDaCellaSuccessiva.Location = New System.Drawing.Point(6, 111)
        Me.optScambiaDaCellaSuccessiva.Name = "optScambiaDaCellaSuccessiva"
        Me.optScambiaDaCellaSuccessiva.Size = New System.Drawing.Size(173, 17)
        Me.optScambiaDaCellaSuccessiva.TabIndex = 7
        Me.optScambiaDaCellaSuccessiva.TabStop = True
        Me.optScambiaDaCellaSuccessiva.Text = "optScambiaDaCellaSuccessiva"
        Me.optScambiaDaCellaSuccessiva.UseVisualStyleBackColor = False
        '
        'optScambiaDaCellaSelezionata
        '
        Me.optScambiaDaCellaSelezionata.AutoSize = True
        Me.optScambiaDaCellaSelezionata.BackColor = System.Drawing.Color.Transparent
        Me.optScambiaDaCellaSelezionata.Location = New System.Drawing.Point(6, 88)
        Me.optScambiaDaCellaSelezionata.Name = "optScambiaDaCellaSelezionata"
        Me.optScambiaDaCellaSelezionata.Size = New System.Drawing.Size(173, 17)
        Me.optScambiaDaCellaSelezionata.TabIndex = 6
        Me.optScambiaDaCellaSelezionata.TabStop = True
        Me.optScambiaDaCellaSelezionata.Text = "optScambiaDaCellaSelezionata"
        Me.optScambiaDaCellaSelezionata.UseVisualStyleBackColor = False
        '
        'optScambiaCoppiaSuccessiva
        '
        Me.optScambiaCoppiaSuccessiva.AutoSize = True
        Me.optScambiaCoppiaSuccessiva.BackColor = System.Drawing.Color.Transparent
        Me.optScambiaCoppiaSuccessiva.Location = New System.Drawing.Point(6, 65)
        Me.optScambiaCoppiaSuccessiva.Name = "optScambiaCoppiaSuccessiva"
        Me.optScambiaCoppiaSuccessiva.Size = New System.Drawing.Size(169, 17)
        Me.optScambiaCoppiaSuccessiva.TabIndex = 5
        Me.optScambiaCoppiaSuccessiva.TabStop = True
        Me.optScambiaCoppiaSuccessiva.Text = "optScambiaCoppiaSuccessiva"
        Me.optScambiaCoppiaSuccessiva.UseVisualStyleBackColor = False
        '
        'optScambiaCoppiaPrecedente
        '
        Me.optScambiaCoppiaPrecedente.AutoSize = True
        Me.optScambiaCoppiaPrecedente.BackColor = System.Drawing.Color.Transparent
        Me.optScambiaCoppiaPrecedente.Location = New System.Drawing.Point(6, 42)
        Me.optScambiaCoppiaPrecedente.Name = "optScambiaCoppiaPrecedente"
        Me.optScambiaCoppiaPrecedente.Size = New System.Drawing.Size(169, 17)
        Me.optScambiaCoppiaPrecedente.TabIndex = 4
        Me.optScambiaCoppiaPrecedente.TabStop = True
        Me.optScambiaCoppiaPrecedente.Text = "optScambiaCoppiaPrecedente"
        Me.optScambiaCoppiaPrecedente.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(144, 152)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(98, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAnnulla.Location = New System.Drawing.Point(248, 152)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(98, 23)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "cmdAnnulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'frmSwap
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(356, 185)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraSwap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSwap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "False"
        Me.Text = "frmSwap"
        Me.fraSwap.ResumeLayout(False)
        Me.fraSwap.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraSwap As System.Windows.Forms.GroupBox
    Friend WithEvents optScambiaDaCellaSuccessiva As System.Windows.Forms.RadioButton
    Friend WithEvents optScambiaDaCellaSelezionata As System.Windows.Forms.RadioButton
    Friend WithEvents optScambiaCoppiaSuccessiva As System.Windows.Forms.RadioButton
    Friend WithEvents optScambiaCoppiaPrecedente As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents optNessunoScambio As System.Windows.Forms.RadioButton
End Class
