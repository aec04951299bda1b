<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebcam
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebcam))
        Me.lblFocus = New System.Windows.Forms.Label()
        Me.cmdFocus = New System.Windows.Forms.Button()
        Me.cmdZoom = New System.Windows.Forms.Button()
        Me.lblZoom = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblProdotto = New System.Windows.Forms.Label()
        Me.cmdRisoluzione = New System.Windows.Forms.Button()
        Me.lblRisoluzione = New System.Windows.Forms.Label()
        Me.cboZoom = New System.Windows.Forms.ComboBox()
        Me.cboFocus = New System.Windows.Forms.ComboBox()
        Me.cboLarghezza = New System.Windows.Forms.ComboBox()
        Me.cboAltezza = New System.Windows.Forms.ComboBox()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.fraSettings = New System.Windows.Forms.GroupBox()
        Me.fraRitaglio = New System.Windows.Forms.GroupBox()
        Me.txtTop = New System.Windows.Forms.TextBox()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.trbLeft = New System.Windows.Forms.TrackBar()
        Me.trbTop = New System.Windows.Forms.TrackBar()
        Me.lblTop = New System.Windows.Forms.Label()
        Me.lblLeft = New System.Windows.Forms.Label()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.trbHeight = New System.Windows.Forms.TrackBar()
        Me.trbWidth = New System.Windows.Forms.TrackBar()
        Me.txtAvviso = New System.Windows.Forms.TextBox()
        Me.fraSettings.SuspendLayout()
        Me.fraRitaglio.SuspendLayout()
        CType(Me.trbLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFocus
        '
        Me.lblFocus.AutoSize = True
        Me.lblFocus.Location = New System.Drawing.Point(11, 21)
        Me.lblFocus.Name = "lblFocus"
        Me.lblFocus.Size = New System.Drawing.Size(46, 13)
        Me.lblFocus.TabIndex = 16
        Me.lblFocus.Text = "lblFocus"
        '
        'cmdFocus
        '
        Me.cmdFocus.Enabled = False
        Me.cmdFocus.Location = New System.Drawing.Point(138, 36)
        Me.cmdFocus.Name = "cmdFocus"
        Me.cmdFocus.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.cmdFocus.Size = New System.Drawing.Size(75, 23)
        Me.cmdFocus.TabIndex = 18
        Me.cmdFocus.Text = "cmdFocus"
        Me.cmdFocus.UseVisualStyleBackColor = True
        '
        'cmdZoom
        '
        Me.cmdZoom.Enabled = False
        Me.cmdZoom.Location = New System.Drawing.Point(138, 82)
        Me.cmdZoom.Name = "cmdZoom"
        Me.cmdZoom.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.cmdZoom.Size = New System.Drawing.Size(75, 23)
        Me.cmdZoom.TabIndex = 21
        Me.cmdZoom.Text = "cmdZoom"
        Me.cmdZoom.UseVisualStyleBackColor = True
        '
        'lblZoom
        '
        Me.lblZoom.AutoSize = True
        Me.lblZoom.Location = New System.Drawing.Point(11, 67)
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.Size = New System.Drawing.Size(44, 13)
        Me.lblZoom.TabIndex = 19
        Me.lblZoom.Text = "lblZoom"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Enabled = False
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(249, 274)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.cmdOK.Size = New System.Drawing.Size(111, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblProdotto
        '
        Me.lblProdotto.AutoSize = True
        Me.lblProdotto.Location = New System.Drawing.Point(70, 132)
        Me.lblProdotto.Name = "lblProdotto"
        Me.lblProdotto.Size = New System.Drawing.Size(13, 13)
        Me.lblProdotto.TabIndex = 24
        Me.lblProdotto.Text = "×"
        '
        'cmdRisoluzione
        '
        Me.cmdRisoluzione.Enabled = False
        Me.cmdRisoluzione.Location = New System.Drawing.Point(138, 128)
        Me.cmdRisoluzione.Name = "cmdRisoluzione"
        Me.cmdRisoluzione.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.cmdRisoluzione.Size = New System.Drawing.Size(75, 23)
        Me.cmdRisoluzione.TabIndex = 26
        Me.cmdRisoluzione.Text = "cmdRisoluzione"
        Me.cmdRisoluzione.UseVisualStyleBackColor = True
        '
        'lblRisoluzione
        '
        Me.lblRisoluzione.AutoSize = True
        Me.lblRisoluzione.Location = New System.Drawing.Point(11, 113)
        Me.lblRisoluzione.Name = "lblRisoluzione"
        Me.lblRisoluzione.Size = New System.Drawing.Size(71, 13)
        Me.lblRisoluzione.TabIndex = 22
        Me.lblRisoluzione.Text = "lblRisoluzione"
        '
        'cboZoom
        '
        Me.cboZoom.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboZoom.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboZoom.FormattingEnabled = True
        Me.cboZoom.Location = New System.Drawing.Point(14, 83)
        Me.cboZoom.MaxLength = 16
        Me.cboZoom.Name = "cboZoom"
        Me.cboZoom.Size = New System.Drawing.Size(124, 21)
        Me.cboZoom.TabIndex = 20
        '
        'cboFocus
        '
        Me.cboFocus.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboFocus.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboFocus.FormattingEnabled = True
        Me.cboFocus.Location = New System.Drawing.Point(14, 37)
        Me.cboFocus.MaxLength = 16
        Me.cboFocus.Name = "cboFocus"
        Me.cboFocus.Size = New System.Drawing.Size(124, 21)
        Me.cboFocus.TabIndex = 17
        '
        'cboLarghezza
        '
        Me.cboLarghezza.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboLarghezza.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboLarghezza.FormattingEnabled = True
        Me.cboLarghezza.Items.AddRange(New Object() {"640", "800", "1024", "1280", "1440", "1600", "1920", "2048"})
        Me.cboLarghezza.Location = New System.Drawing.Point(14, 129)
        Me.cboLarghezza.MaxLength = 4
        Me.cboLarghezza.Name = "cboLarghezza"
        Me.cboLarghezza.Size = New System.Drawing.Size(56, 21)
        Me.cboLarghezza.TabIndex = 23
        '
        'cboAltezza
        '
        Me.cboAltezza.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboAltezza.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboAltezza.FormattingEnabled = True
        Me.cboAltezza.Items.AddRange(New Object() {"480", "576", "600", "720", "768", "900", "960", "1080", "1152", "1200", "1440", "1536"})
        Me.cboAltezza.Location = New System.Drawing.Point(82, 129)
        Me.cboAltezza.MaxLength = 4
        Me.cboAltezza.Name = "cboAltezza"
        Me.cboAltezza.Size = New System.Drawing.Size(56, 21)
        Me.cboAltezza.TabIndex = 25
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAnnulla.Location = New System.Drawing.Point(366, 274)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.cmdAnnulla.Size = New System.Drawing.Size(111, 23)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "cmdAnnulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'fraSettings
        '
        Me.fraSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraSettings.Controls.Add(Me.lblFocus)
        Me.fraSettings.Controls.Add(Me.cmdFocus)
        Me.fraSettings.Controls.Add(Me.cboAltezza)
        Me.fraSettings.Controls.Add(Me.lblZoom)
        Me.fraSettings.Controls.Add(Me.cboLarghezza)
        Me.fraSettings.Controls.Add(Me.cmdZoom)
        Me.fraSettings.Controls.Add(Me.cboFocus)
        Me.fraSettings.Controls.Add(Me.lblProdotto)
        Me.fraSettings.Controls.Add(Me.cboZoom)
        Me.fraSettings.Controls.Add(Me.cmdRisoluzione)
        Me.fraSettings.Controls.Add(Me.lblRisoluzione)
        Me.fraSettings.Location = New System.Drawing.Point(11, 132)
        Me.fraSettings.Name = "fraSettings"
        Me.fraSettings.Size = New System.Drawing.Size(226, 165)
        Me.fraSettings.TabIndex = 15
        Me.fraSettings.TabStop = False
        Me.fraSettings.Text = "fraSettings"
        '
        'fraRitaglio
        '
        Me.fraRitaglio.Controls.Add(Me.txtTop)
        Me.fraRitaglio.Controls.Add(Me.txtHeight)
        Me.fraRitaglio.Controls.Add(Me.txtLeft)
        Me.fraRitaglio.Controls.Add(Me.txtWidth)
        Me.fraRitaglio.Controls.Add(Me.trbLeft)
        Me.fraRitaglio.Controls.Add(Me.trbTop)
        Me.fraRitaglio.Controls.Add(Me.lblTop)
        Me.fraRitaglio.Controls.Add(Me.lblLeft)
        Me.fraRitaglio.Controls.Add(Me.lblHeight)
        Me.fraRitaglio.Controls.Add(Me.lblWidth)
        Me.fraRitaglio.Controls.Add(Me.trbHeight)
        Me.fraRitaglio.Controls.Add(Me.trbWidth)
        Me.fraRitaglio.Location = New System.Drawing.Point(11, 9)
        Me.fraRitaglio.Name = "fraRitaglio"
        Me.fraRitaglio.Size = New System.Drawing.Size(465, 117)
        Me.fraRitaglio.TabIndex = 2
        Me.fraRitaglio.TabStop = False
        Me.fraRitaglio.Text = "fraRitaglio"
        '
        'txtTop
        '
        Me.txtTop.Location = New System.Drawing.Point(239, 82)
        Me.txtTop.MaxLength = 4
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(72, 20)
        Me.txtTop.TabIndex = 13
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(239, 37)
        Me.txtHeight.MaxLength = 4
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(72, 20)
        Me.txtHeight.TabIndex = 10
        '
        'txtLeft
        '
        Me.txtLeft.Location = New System.Drawing.Point(14, 82)
        Me.txtLeft.MaxLength = 4
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(72, 20)
        Me.txtLeft.TabIndex = 7
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(14, 37)
        Me.txtWidth.MaxLength = 4
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.Size = New System.Drawing.Size(72, 20)
        Me.txtWidth.TabIndex = 4
        '
        'trbLeft
        '
        Me.trbLeft.AutoSize = False
        Me.trbLeft.BackColor = System.Drawing.SystemColors.Control
        Me.trbLeft.Enabled = False
        Me.trbLeft.Location = New System.Drawing.Point(86, 80)
        Me.trbLeft.Maximum = 8191
        Me.trbLeft.Name = "trbLeft"
        Me.trbLeft.Size = New System.Drawing.Size(148, 24)
        Me.trbLeft.TabIndex = 8
        Me.trbLeft.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'trbTop
        '
        Me.trbTop.AutoSize = False
        Me.trbTop.BackColor = System.Drawing.SystemColors.Control
        Me.trbTop.Enabled = False
        Me.trbTop.Location = New System.Drawing.Point(311, 80)
        Me.trbTop.Maximum = 8191
        Me.trbTop.Name = "trbTop"
        Me.trbTop.Size = New System.Drawing.Size(148, 24)
        Me.trbTop.TabIndex = 14
        Me.trbTop.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblTop
        '
        Me.lblTop.AutoSize = True
        Me.lblTop.Location = New System.Drawing.Point(236, 66)
        Me.lblTop.Name = "lblTop"
        Me.lblTop.Size = New System.Drawing.Size(36, 13)
        Me.lblTop.TabIndex = 12
        Me.lblTop.Text = "lblTop"
        '
        'lblLeft
        '
        Me.lblLeft.AutoSize = True
        Me.lblLeft.Location = New System.Drawing.Point(11, 66)
        Me.lblLeft.Name = "lblLeft"
        Me.lblLeft.Size = New System.Drawing.Size(35, 13)
        Me.lblLeft.TabIndex = 6
        Me.lblLeft.Text = "lblLeft"
        '
        'lblHeight
        '
        Me.lblHeight.AutoSize = True
        Me.lblHeight.Location = New System.Drawing.Point(236, 21)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(48, 13)
        Me.lblHeight.TabIndex = 9
        Me.lblHeight.Text = "lblHeight"
        '
        'lblWidth
        '
        Me.lblWidth.AutoSize = True
        Me.lblWidth.Location = New System.Drawing.Point(11, 21)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(45, 13)
        Me.lblWidth.TabIndex = 3
        Me.lblWidth.Text = "lblWidth"
        '
        'trbHeight
        '
        Me.trbHeight.AutoSize = False
        Me.trbHeight.BackColor = System.Drawing.SystemColors.Control
        Me.trbHeight.Enabled = False
        Me.trbHeight.Location = New System.Drawing.Point(311, 35)
        Me.trbHeight.Maximum = 8192
        Me.trbHeight.Minimum = 480
        Me.trbHeight.Name = "trbHeight"
        Me.trbHeight.Size = New System.Drawing.Size(148, 24)
        Me.trbHeight.TabIndex = 11
        Me.trbHeight.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trbHeight.Value = 480
        '
        'trbWidth
        '
        Me.trbWidth.AutoSize = False
        Me.trbWidth.BackColor = System.Drawing.SystemColors.Control
        Me.trbWidth.Enabled = False
        Me.trbWidth.Location = New System.Drawing.Point(86, 35)
        Me.trbWidth.Maximum = 8192
        Me.trbWidth.Minimum = 480
        Me.trbWidth.Name = "trbWidth"
        Me.trbWidth.Size = New System.Drawing.Size(148, 24)
        Me.trbWidth.TabIndex = 5
        Me.trbWidth.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trbWidth.Value = 480
        '
        'txtAvviso
        '
        Me.txtAvviso.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAvviso.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtAvviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAvviso.Location = New System.Drawing.Point(250, 138)
        Me.txtAvviso.Multiline = True
        Me.txtAvviso.Name = "txtAvviso"
        Me.txtAvviso.ReadOnly = True
        Me.txtAvviso.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAvviso.Size = New System.Drawing.Size(226, 124)
        Me.txtAvviso.TabIndex = 27
        '
        'frmWebcam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(487, 307)
        Me.Controls.Add(Me.txtAvviso)
        Me.Controls.Add(Me.fraRitaglio)
        Me.Controls.Add(Me.fraSettings)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmWebcam"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmWebcam"
        Me.fraSettings.ResumeLayout(False)
        Me.fraSettings.PerformLayout()
        Me.fraRitaglio.ResumeLayout(False)
        Me.fraRitaglio.PerformLayout()
        CType(Me.trbLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFocus As System.Windows.Forms.Label
    Friend WithEvents cmdFocus As System.Windows.Forms.Button
    Friend WithEvents cmdZoom As System.Windows.Forms.Button
    Friend WithEvents lblZoom As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblProdotto As System.Windows.Forms.Label
    Friend WithEvents cmdRisoluzione As System.Windows.Forms.Button
    Friend WithEvents lblRisoluzione As System.Windows.Forms.Label
    Friend WithEvents cboZoom As System.Windows.Forms.ComboBox
    Friend WithEvents cboFocus As System.Windows.Forms.ComboBox
    Friend WithEvents cboLarghezza As System.Windows.Forms.ComboBox
    Friend WithEvents cboAltezza As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents fraSettings As System.Windows.Forms.GroupBox
    Friend WithEvents fraRitaglio As System.Windows.Forms.GroupBox
    Friend WithEvents trbWidth As System.Windows.Forms.TrackBar
    Friend WithEvents trbHeight As System.Windows.Forms.TrackBar
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents lblHeight As System.Windows.Forms.Label
    Friend WithEvents lblTop As System.Windows.Forms.Label
    Friend WithEvents lblLeft As System.Windows.Forms.Label
    Friend WithEvents trbLeft As System.Windows.Forms.TrackBar
    Friend WithEvents trbTop As System.Windows.Forms.TrackBar
    Friend WithEvents txtAvviso As System.Windows.Forms.TextBox
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtTop As System.Windows.Forms.TextBox
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents txtLeft As System.Windows.Forms.TextBox
End Class
