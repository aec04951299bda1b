<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUSM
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUSM))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.lblFattore = New System.Windows.Forms.Label()
        Me.txtFattore = New System.Windows.Forms.TextBox()
        Me.trbFattore = New System.Windows.Forms.TrackBar()
        Me.lblRaggio = New System.Windows.Forms.Label()
        Me.txtRaggio = New System.Windows.Forms.TextBox()
        Me.trbRaggio = New System.Windows.Forms.TrackBar()
        Me.lblSoglia = New System.Windows.Forms.Label()
        Me.txtSoglia = New System.Windows.Forms.TextBox()
        Me.trbSoglia = New System.Windows.Forms.TrackBar()
        Me.fraUSM = New System.Windows.Forms.GroupBox()
        CType(Me.trbFattore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbRaggio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbSoglia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraUSM.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Enabled = False
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(10, 286)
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
        Me.cmdAnnulla.Location = New System.Drawing.Point(114, 286)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(98, 23)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "cmdAnnulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'lblFattore
        '
        Me.lblFattore.AutoSize = True
        Me.lblFattore.Location = New System.Drawing.Point(11, 21)
        Me.lblFattore.Name = "lblFattore"
        Me.lblFattore.Size = New System.Drawing.Size(50, 13)
        Me.lblFattore.TabIndex = 3
        Me.lblFattore.Text = "lblFattore"
        '
        'txtFattore
        '
        Me.txtFattore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFattore.Location = New System.Drawing.Point(14, 37)
        Me.txtFattore.MaxLength = 8
        Me.txtFattore.Name = "txtFattore"
        Me.txtFattore.Size = New System.Drawing.Size(172, 20)
        Me.txtFattore.TabIndex = 4
        '
        'trbFattore
        '
        Me.trbFattore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbFattore.AutoSize = False
        Me.trbFattore.BackColor = System.Drawing.SystemColors.Window
        Me.trbFattore.Location = New System.Drawing.Point(14, 62)
        Me.trbFattore.Maximum = 145
        Me.trbFattore.Name = "trbFattore"
        Me.trbFattore.Size = New System.Drawing.Size(172, 30)
        Me.trbFattore.TabIndex = 5
        Me.trbFattore.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblRaggio
        '
        Me.lblRaggio.AutoSize = True
        Me.lblRaggio.Location = New System.Drawing.Point(11, 101)
        Me.lblRaggio.Name = "lblRaggio"
        Me.lblRaggio.Size = New System.Drawing.Size(51, 13)
        Me.lblRaggio.TabIndex = 6
        Me.lblRaggio.Text = "lblRaggio"
        '
        'txtRaggio
        '
        Me.txtRaggio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRaggio.Location = New System.Drawing.Point(14, 117)
        Me.txtRaggio.MaxLength = 8
        Me.txtRaggio.Name = "txtRaggio"
        Me.txtRaggio.Size = New System.Drawing.Size(172, 20)
        Me.txtRaggio.TabIndex = 7
        '
        'trbRaggio
        '
        Me.trbRaggio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbRaggio.AutoSize = False
        Me.trbRaggio.BackColor = System.Drawing.SystemColors.Window
        Me.trbRaggio.Location = New System.Drawing.Point(14, 142)
        Me.trbRaggio.Maximum = 145
        Me.trbRaggio.Name = "trbRaggio"
        Me.trbRaggio.Size = New System.Drawing.Size(172, 30)
        Me.trbRaggio.TabIndex = 8
        Me.trbRaggio.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblSoglia
        '
        Me.lblSoglia.AutoSize = True
        Me.lblSoglia.Location = New System.Drawing.Point(11, 181)
        Me.lblSoglia.Name = "lblSoglia"
        Me.lblSoglia.Size = New System.Drawing.Size(46, 13)
        Me.lblSoglia.TabIndex = 9
        Me.lblSoglia.Text = "lblSoglia"
        '
        'txtSoglia
        '
        Me.txtSoglia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSoglia.Location = New System.Drawing.Point(14, 197)
        Me.txtSoglia.MaxLength = 8
        Me.txtSoglia.Name = "txtSoglia"
        Me.txtSoglia.Size = New System.Drawing.Size(172, 20)
        Me.txtSoglia.TabIndex = 10
        '
        'trbSoglia
        '
        Me.trbSoglia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbSoglia.AutoSize = False
        Me.trbSoglia.BackColor = System.Drawing.SystemColors.Window
        Me.trbSoglia.Location = New System.Drawing.Point(14, 222)
        Me.trbSoglia.Maximum = 145
        Me.trbSoglia.Name = "trbSoglia"
        Me.trbSoglia.Size = New System.Drawing.Size(172, 30)
        Me.trbSoglia.TabIndex = 11
        Me.trbSoglia.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'fraUSM
        '
        Me.fraUSM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraUSM.Controls.Add(Me.trbSoglia)
        Me.fraUSM.Controls.Add(Me.txtSoglia)
        Me.fraUSM.Controls.Add(Me.lblSoglia)
        Me.fraUSM.Controls.Add(Me.trbRaggio)
        Me.fraUSM.Controls.Add(Me.txtRaggio)
        Me.fraUSM.Controls.Add(Me.lblRaggio)
        Me.fraUSM.Controls.Add(Me.trbFattore)
        Me.fraUSM.Controls.Add(Me.txtFattore)
        Me.fraUSM.Controls.Add(Me.lblFattore)
        Me.fraUSM.Location = New System.Drawing.Point(11, 9)
        Me.fraUSM.Name = "fraUSM"
        Me.fraUSM.Size = New System.Drawing.Size(200, 266)
        Me.fraUSM.TabIndex = 2
        Me.fraUSM.TabStop = False
        Me.fraUSM.Text = "fraUSM"
        '
        'frmUSM
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(222, 319)
        Me.Controls.Add(Me.fraUSM)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmUSM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "False"
        Me.Text = "frmUSM"
        CType(Me.trbFattore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbRaggio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbSoglia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraUSM.ResumeLayout(False)
        Me.fraUSM.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents lblFattore As System.Windows.Forms.Label
    Friend WithEvents txtFattore As System.Windows.Forms.TextBox
    Friend WithEvents trbFattore As System.Windows.Forms.TrackBar
    Friend WithEvents lblRaggio As System.Windows.Forms.Label
    Friend WithEvents txtRaggio As System.Windows.Forms.TextBox
    Friend WithEvents trbRaggio As System.Windows.Forms.TrackBar
    Friend WithEvents lblSoglia As System.Windows.Forms.Label
    Friend WithEvents txtSoglia As System.Windows.Forms.TextBox
    Friend WithEvents trbSoglia As System.Windows.Forms.TrackBar
    Friend WithEvents fraUSM As System.Windows.Forms.GroupBox
End Class
