<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEndgame
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEndgame))
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblVK = New System.Windows.Forms.Label()
        Me.dgvVK = New System.Windows.Forms.DataGridView()
        Me.clmMosse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmFrame = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvVK, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAnnulla.Location = New System.Drawing.Point(460, 100)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(98, 23)
        Me.cmdAnnulla.TabIndex = 1
        Me.cmdAnnulla.Text = "cmdAnnulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Enabled = False
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(356, 100)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(98, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblVK
        '
        Me.lblVK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVK.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblVK.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblVK.Location = New System.Drawing.Point(357, 11)
        Me.lblVK.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblVK.Name = "lblVK"
        Me.lblVK.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.lblVK.Size = New System.Drawing.Size(200, 81)
        Me.lblVK.TabIndex = 2
        Me.lblVK.Text = "lblVK"
        Me.lblVK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgvVK
        '
        Me.dgvVK.AllowUserToAddRows = False
        Me.dgvVK.AllowUserToDeleteRows = False
        Me.dgvVK.AllowUserToResizeColumns = False
        Me.dgvVK.AllowUserToResizeRows = False
        Me.dgvVK.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvVK.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllHeaders
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvVK.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvVK.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVK.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmMosse, Me.clmFrame})
        Me.dgvVK.Location = New System.Drawing.Point(11, 11)
        Me.dgvVK.Margin = New System.Windows.Forms.Padding(2)
        Me.dgvVK.MultiSelect = False
        Me.dgvVK.Name = "dgvVK"
        Me.dgvVK.ReadOnly = True
        Me.dgvVK.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.dgvVK.RowTemplate.Height = 31
        Me.dgvVK.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvVK.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvVK.ShowEditingIcon = False
        Me.dgvVK.Size = New System.Drawing.Size(335, 111)
        Me.dgvVK.TabIndex = 3
        '
        'clmMosse
        '
        Me.clmMosse.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.NullValue = Nothing
        Me.clmMosse.DefaultCellStyle = DataGridViewCellStyle2
        Me.clmMosse.FillWeight = 1000.0!
        Me.clmMosse.HeaderText = "clmMosse"
        Me.clmMosse.Name = "clmMosse"
        Me.clmMosse.ReadOnly = True
        Me.clmMosse.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmMosse.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'clmFrame
        '
        Me.clmFrame.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.NullValue = Nothing
        Me.clmFrame.DefaultCellStyle = DataGridViewCellStyle3
        Me.clmFrame.FillWeight = 1618.0!
        Me.clmFrame.HeaderText = "clmFrame"
        Me.clmFrame.Name = "clmFrame"
        Me.clmFrame.ReadOnly = True
        Me.clmFrame.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmFrame.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmEndgame
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdAnnulla
        Me.ClientSize = New System.Drawing.Size(568, 133)
        Me.Controls.Add(Me.dgvVK)
        Me.Controls.Add(Me.lblVK)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(457, 165)
        Me.Name = "frmEndgame"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "False"
        Me.Text = "frmEndGame"
        CType(Me.dgvVK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblVK As System.Windows.Forms.Label
    Friend WithEvents dgvVK As System.Windows.Forms.DataGridView
    Friend WithEvents clmMosse As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmFrame As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
