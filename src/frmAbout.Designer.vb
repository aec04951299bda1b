<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.fraInfo = New System.Windows.Forms.GroupBox()
        Me.lblLicenza = New System.Windows.Forms.Label()
        Me.picLicence = New System.Windows.Forms.PictureBox()
        Me.picEquazione = New System.Windows.Forms.PictureBox()
        Me.lbleMailWelvetia = New System.Windows.Forms.Label()
        Me.lbleMailZalvazo = New System.Windows.Forms.Label()
        Me.lblURLWelvetia = New System.Windows.Forms.Label()
        Me.lbleMail = New System.Windows.Forms.Label()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lblVersione = New System.Windows.Forms.Label()
        Me.cmdDonate = New System.Windows.Forms.Button()
        Me.imlDonate = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdReadMe = New System.Windows.Forms.Button()
        Me.fraRingraziamenti = New System.Windows.Forms.Panel()
        Me.lblRingraziamenti = New System.Windows.Forms.Label()
        Me.tmrRingraziamenti = New System.Windows.Forms.Timer(Me.components)
        Me.fraInfo.SuspendLayout()
        CType(Me.picLicence, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEquazione, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraRingraziamenti.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraInfo
        '
        Me.fraInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraInfo.Controls.Add(Me.lblLicenza)
        Me.fraInfo.Controls.Add(Me.picLicence)
        Me.fraInfo.Controls.Add(Me.picEquazione)
        Me.fraInfo.Controls.Add(Me.lbleMailWelvetia)
        Me.fraInfo.Controls.Add(Me.lbleMailZalvazo)
        Me.fraInfo.Controls.Add(Me.lblURLWelvetia)
        Me.fraInfo.Controls.Add(Me.lbleMail)
        Me.fraInfo.Controls.Add(Me.lblURL)
        Me.fraInfo.Controls.Add(Me.lblCopyright)
        Me.fraInfo.Controls.Add(Me.lblVersione)
        Me.fraInfo.Font = New System.Drawing.Font("Times New Roman", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraInfo.Location = New System.Drawing.Point(11, 8)
        Me.fraInfo.Name = "fraInfo"
        Me.fraInfo.Size = New System.Drawing.Size(421, 273)
        Me.fraInfo.TabIndex = 0
        Me.fraInfo.TabStop = False
        Me.fraInfo.Text = "VideoKifu by First Author && Second Author"
        '
        'lblLicenza
        '
        Me.lblLicenza.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLicenza.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLicenza.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenza.Location = New System.Drawing.Point(19, 246)
        Me.lblLicenza.Name = "lblLicenza"
        Me.lblLicenza.Size = New System.Drawing.Size(384, 13)
        Me.lblLicenza.TabIndex = 8
        Me.lblLicenza.Text = "lblLicenza"
        Me.lblLicenza.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'picLicence
        '
        Me.picLicence.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picLicence.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picLicence.ErrorImage = CType(resources.GetObject("picLicence.ErrorImage"), System.Drawing.Image)
        Me.picLicence.InitialImage = CType(resources.GetObject("picLicence.InitialImage"), System.Drawing.Image)
        Me.picLicence.Location = New System.Drawing.Point(319, 158)
        Me.picLicence.Name = "picLicence"
        Me.picLicence.Size = New System.Drawing.Size(80, 15)
        Me.picLicence.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picLicence.TabIndex = 10
        Me.picLicence.TabStop = False
        '
        'picEquazione
        '
        Me.picEquazione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picEquazione.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picEquazione.ErrorImage = Nothing
        Me.picEquazione.Image = CType(resources.GetObject("picEquazione.Image"), System.Drawing.Image)
        Me.picEquazione.InitialImage = Nothing
        Me.picEquazione.Location = New System.Drawing.Point(22, 32)
        Me.picEquazione.Name = "picEquazione"
        Me.picEquazione.Size = New System.Drawing.Size(377, 102)
        Me.picEquazione.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picEquazione.TabIndex = 8
        Me.picEquazione.TabStop = False
        '
        'lbleMailWelvetia
        '
        Me.lbleMailWelvetia.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbleMailWelvetia.AutoSize = True
        Me.lbleMailWelvetia.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbleMailWelvetia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleMailWelvetia.ForeColor = System.Drawing.Color.Blue
        Me.lbleMailWelvetia.Location = New System.Drawing.Point(287, 198)
        Me.lbleMailWelvetia.Name = "lbleMailWelvetia"
        Me.lbleMailWelvetia.Size = New System.Drawing.Size(99, 13)
        Me.lbleMailWelvetia.TabIndex = 6
        Me.lbleMailWelvetia.Text = "author2@mail.example"
        '
        'lbleMailZalvazo
        '
        Me.lbleMailZalvazo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbleMailZalvazo.AutoSize = True
        Me.lbleMailZalvazo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbleMailZalvazo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleMailZalvazo.ForeColor = System.Drawing.Color.Blue
        Me.lbleMailZalvazo.Location = New System.Drawing.Point(287, 182)
        Me.lbleMailZalvazo.Name = "lbleMailZalvazo"
        Me.lbleMailZalvazo.Size = New System.Drawing.Size(116, 13)
        Me.lbleMailZalvazo.TabIndex = 5
        Me.lbleMailZalvazo.Text = "author1@mail.example"
        '
        'lblURLWelvetia
        '
        Me.lblURLWelvetia.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblURLWelvetia.AutoSize = True
        Me.lblURLWelvetia.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblURLWelvetia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblURLWelvetia.ForeColor = System.Drawing.Color.Blue
        Me.lblURLWelvetia.Location = New System.Drawing.Point(50, 190)
        Me.lblURLWelvetia.Name = "lblURLWelvetia"
        Me.lblURLWelvetia.Size = New System.Drawing.Size(180, 13)
        Me.lblURLWelvetia.TabIndex = 3
        Me.lblURLWelvetia.Text = "https://www.project-site.example/VideoKifu.html"
        '
        'lbleMail
        '
        Me.lbleMail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbleMail.AutoSize = True
        Me.lbleMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbleMail.Location = New System.Drawing.Point(253, 190)
        Me.lbleMail.Name = "lbleMail"
        Me.lbleMail.Size = New System.Drawing.Size(35, 13)
        Me.lbleMail.TabIndex = 4
        Me.lbleMail.Text = "eMail:"
        '
        'lblURL
        '
        Me.lblURL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblURL.AutoSize = True
        Me.lblURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblURL.Location = New System.Drawing.Point(19, 190)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(32, 13)
        Me.lblURL.TabIndex = 2
        Me.lblURL.Text = "URL:"
        '
        'lblCopyright
        '
        Me.lblCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.Location = New System.Drawing.Point(19, 222)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(384, 13)
        Me.lblCopyright.TabIndex = 7
        Me.lblCopyright.Text = "lblCopyright"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblVersione
        '
        Me.lblVersione.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersione.AutoSize = True
        Me.lblVersione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersione.Location = New System.Drawing.Point(19, 158)
        Me.lblVersione.Name = "lblVersione"
        Me.lblVersione.Size = New System.Drawing.Size(69, 13)
        Me.lblVersione.TabIndex = 1
        Me.lblVersione.Text = "lblVersione"
        '
        'cmdDonate
        '
        Me.cmdDonate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDonate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.cmdDonate.ImageList = Me.imlDonate
        Me.cmdDonate.Location = New System.Drawing.Point(443, 18)
        Me.cmdDonate.Name = "cmdDonate"
        Me.cmdDonate.Size = New System.Drawing.Size(166, 125)
        Me.cmdDonate.TabIndex = 9
        Me.cmdDonate.UseVisualStyleBackColor = True
        '
        'imlDonate
        '
        Me.imlDonate.ImageStream = CType(resources.GetObject("imlDonate.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlDonate.TransparentColor = System.Drawing.Color.Transparent
        Me.imlDonate.Images.SetKeyName(0, "Donate.png")
        Me.imlDonate.Images.SetKeyName(1, "Donazione.png")
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(531, 153)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.cmdOK.Size = New System.Drawing.Size(78, 128)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdReadMe
        '
        Me.cmdReadMe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReadMe.Cursor = System.Windows.Forms.Cursors.Help
        Me.cmdReadMe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReadMe.Location = New System.Drawing.Point(443, 153)
        Me.cmdReadMe.Name = "cmdReadMe"
        Me.cmdReadMe.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.cmdReadMe.Size = New System.Drawing.Size(78, 128)
        Me.cmdReadMe.TabIndex = 12
        Me.cmdReadMe.Text = "cmdReadMe"
        Me.cmdReadMe.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdReadMe.UseVisualStyleBackColor = True
        '
        'fraRingraziamenti
        '
        Me.fraRingraziamenti.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRingraziamenti.BackColor = System.Drawing.SystemColors.Control
        Me.fraRingraziamenti.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fraRingraziamenti.Controls.Add(Me.lblRingraziamenti)
        Me.fraRingraziamenti.Location = New System.Drawing.Point(444, 154)
        Me.fraRingraziamenti.Name = "fraRingraziamenti"
        Me.fraRingraziamenti.Size = New System.Drawing.Size(164, 38)
        Me.fraRingraziamenti.TabIndex = 10
        Me.fraRingraziamenti.Visible = False
        '
        'lblRingraziamenti
        '
        Me.lblRingraziamenti.AutoSize = True
        Me.lblRingraziamenti.Location = New System.Drawing.Point(39, 12)
        Me.lblRingraziamenti.Name = "lblRingraziamenti"
        Me.lblRingraziamenti.Size = New System.Drawing.Size(86, 13)
        Me.lblRingraziamenti.TabIndex = 11
        Me.lblRingraziamenti.Text = "lblRingraziamenti"
        Me.lblRingraziamenti.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrRingraziamenti
        '
        Me.tmrRingraziamenti.Interval = 42
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdDonate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(619, 291)
        Me.Controls.Add(Me.fraRingraziamenti)
        Me.Controls.Add(Me.cmdReadMe)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdDonate)
        Me.Controls.Add(Me.fraInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "frmAbout"
        Me.fraInfo.ResumeLayout(False)
        Me.fraInfo.PerformLayout()
        CType(Me.picLicence, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEquazione, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraRingraziamenti.ResumeLayout(False)
        Me.fraRingraziamenti.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraInfo As GroupBox
    Friend WithEvents lbleMailWelvetia As Label
    Friend WithEvents lbleMailZalvazo As Label
    Friend WithEvents lblURLWelvetia As Label
    Friend WithEvents lbleMail As Label
    Friend WithEvents lblURL As Label
    Friend WithEvents lblCopyright As Label
    Friend WithEvents lblVersione As Label
    Friend WithEvents picEquazione As PictureBox
    Friend WithEvents cmdDonate As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents imlDonate As ImageList
    Friend WithEvents picLicence As PictureBox
    Friend WithEvents cmdReadMe As Button
    Friend WithEvents lblLicenza As Label
    Friend WithEvents fraRingraziamenti As Panel
    Friend WithEvents lblRingraziamenti As Label
    Friend WithEvents tmrRingraziamenti As Timer
End Class
