<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBroadcast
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBroadcast))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblFTPPassword = New System.Windows.Forms.Label()
        Me.cmdFTPCheck = New System.Windows.Forms.Button()
        Me.lblFTPUsername = New System.Windows.Forms.Label()
        Me.lblFTPDestination = New System.Windows.Forms.Label()
        Me.txtFTPPassword = New System.Windows.Forms.TextBox()
        Me.txtFTPUsername = New System.Windows.Forms.TextBox()
        Me.txtFTPDestination = New System.Windows.Forms.TextBox()
        Me.lblWarnings = New System.Windows.Forms.Label()
        Me.txtWarnings = New System.Windows.Forms.TextBox()
        Me.fraFTP = New System.Windows.Forms.GroupBox()
        Me.txtFTPAlias = New System.Windows.Forms.TextBox()
        Me.lblFTPAlias = New System.Windows.Forms.Label()
        Me.chkFTPPassword = New System.Windows.Forms.CheckBox()
        Me.cmdFTPSendGame = New System.Windows.Forms.Button()
        Me.chkFTP = New System.Windows.Forms.CheckBox()
        Me.lblOGS = New System.Windows.Forms.LinkLabel()
        Me.chkOGS = New System.Windows.Forms.CheckBox()
        Me.fraFTP.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(648, 276)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.cmdCancel.Size = New System.Drawing.Size(96, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Enabled = False
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(546, 276)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.cmdOK.Size = New System.Drawing.Size(96, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblFTPPassword
        '
        Me.lblFTPPassword.AutoSize = True
        Me.lblFTPPassword.Location = New System.Drawing.Point(11, 113)
        Me.lblFTPPassword.Name = "lblFTPPassword"
        Me.lblFTPPassword.Size = New System.Drawing.Size(83, 13)
        Me.lblFTPPassword.TabIndex = 10
        Me.lblFTPPassword.Text = "lblFTPPassword"
        '
        'cmdFTPCheck
        '
        Me.cmdFTPCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFTPCheck.Location = New System.Drawing.Point(13, 207)
        Me.cmdFTPCheck.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdFTPCheck.Name = "cmdFTPCheck"
        Me.cmdFTPCheck.Size = New System.Drawing.Size(184, 23)
        Me.cmdFTPCheck.TabIndex = 15
        Me.cmdFTPCheck.TabStop = False
        Me.cmdFTPCheck.Text = "cmdFTPCheck"
        Me.cmdFTPCheck.UseVisualStyleBackColor = True
        '
        'lblFTPUsername
        '
        Me.lblFTPUsername.AutoSize = True
        Me.lblFTPUsername.Location = New System.Drawing.Point(11, 67)
        Me.lblFTPUsername.Name = "lblFTPUsername"
        Me.lblFTPUsername.Size = New System.Drawing.Size(85, 13)
        Me.lblFTPUsername.TabIndex = 8
        Me.lblFTPUsername.Text = "lblFTPUsername"
        '
        'lblFTPDestination
        '
        Me.lblFTPDestination.AutoSize = True
        Me.lblFTPDestination.Location = New System.Drawing.Point(11, 21)
        Me.lblFTPDestination.Name = "lblFTPDestination"
        Me.lblFTPDestination.Size = New System.Drawing.Size(90, 13)
        Me.lblFTPDestination.TabIndex = 6
        Me.lblFTPDestination.Text = "lblFTPDestination"
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFTPPassword.Location = New System.Drawing.Point(14, 130)
        Me.txtFTPPassword.MaxLength = 128
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPassword.Size = New System.Drawing.Size(372, 20)
        Me.txtFTPPassword.TabIndex = 11
        '
        'txtFTPUsername
        '
        Me.txtFTPUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFTPUsername.Location = New System.Drawing.Point(14, 84)
        Me.txtFTPUsername.MaxLength = 128
        Me.txtFTPUsername.Name = "txtFTPUsername"
        Me.txtFTPUsername.Size = New System.Drawing.Size(372, 20)
        Me.txtFTPUsername.TabIndex = 9
        '
        'txtFTPDestination
        '
        Me.txtFTPDestination.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFTPDestination.Location = New System.Drawing.Point(14, 38)
        Me.txtFTPDestination.MaxLength = 256
        Me.txtFTPDestination.Name = "txtFTPDestination"
        Me.txtFTPDestination.Size = New System.Drawing.Size(372, 20)
        Me.txtFTPDestination.TabIndex = 7
        '
        'lblWarnings
        '
        Me.lblWarnings.AutoSize = True
        Me.lblWarnings.Location = New System.Drawing.Point(8, 77)
        Me.lblWarnings.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblWarnings.Name = "lblWarnings"
        Me.lblWarnings.Size = New System.Drawing.Size(62, 13)
        Me.lblWarnings.TabIndex = 17
        Me.lblWarnings.Text = "lblWarnings"
        '
        'txtWarnings
        '
        Me.txtWarnings.Location = New System.Drawing.Point(10, 94)
        Me.txtWarnings.Margin = New System.Windows.Forms.Padding(2)
        Me.txtWarnings.Multiline = True
        Me.txtWarnings.Name = "txtWarnings"
        Me.txtWarnings.ReadOnly = True
        Me.txtWarnings.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtWarnings.Size = New System.Drawing.Size(320, 170)
        Me.txtWarnings.TabIndex = 18
        Me.txtWarnings.Tag = ""
        '
        'fraFTP
        '
        Me.fraFTP.Controls.Add(Me.txtFTPAlias)
        Me.fraFTP.Controls.Add(Me.lblFTPAlias)
        Me.fraFTP.Controls.Add(Me.lblFTPPassword)
        Me.fraFTP.Controls.Add(Me.chkFTPPassword)
        Me.fraFTP.Controls.Add(Me.cmdFTPCheck)
        Me.fraFTP.Controls.Add(Me.lblFTPDestination)
        Me.fraFTP.Controls.Add(Me.txtFTPDestination)
        Me.fraFTP.Controls.Add(Me.lblFTPUsername)
        Me.fraFTP.Controls.Add(Me.cmdFTPSendGame)
        Me.fraFTP.Controls.Add(Me.txtFTPUsername)
        Me.fraFTP.Controls.Add(Me.txtFTPPassword)
        Me.fraFTP.Location = New System.Drawing.Point(343, 22)
        Me.fraFTP.Margin = New System.Windows.Forms.Padding(2)
        Me.fraFTP.Name = "fraFTP"
        Me.fraFTP.Padding = New System.Windows.Forms.Padding(2)
        Me.fraFTP.Size = New System.Drawing.Size(400, 243)
        Me.fraFTP.TabIndex = 5
        Me.fraFTP.TabStop = False
        '
        'txtFTPAlias
        '
        Me.txtFTPAlias.Location = New System.Drawing.Point(14, 176)
        Me.txtFTPAlias.MaxLength = 128
        Me.txtFTPAlias.Name = "txtFTPAlias"
        Me.txtFTPAlias.Size = New System.Drawing.Size(372, 20)
        Me.txtFTPAlias.TabIndex = 14
        '
        'lblFTPAlias
        '
        Me.lblFTPAlias.AutoSize = True
        Me.lblFTPAlias.Location = New System.Drawing.Point(11, 159)
        Me.lblFTPAlias.Name = "lblFTPAlias"
        Me.lblFTPAlias.Size = New System.Drawing.Size(59, 13)
        Me.lblFTPAlias.TabIndex = 13
        Me.lblFTPAlias.Text = "lblFTPAlias"
        '
        'chkFTPPassword
        '
        Me.chkFTPPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFTPPassword.AutoSize = True
        Me.chkFTPPassword.Location = New System.Drawing.Point(284, 112)
        Me.chkFTPPassword.Name = "chkFTPPassword"
        Me.chkFTPPassword.Size = New System.Drawing.Size(110, 17)
        Me.chkFTPPassword.TabIndex = 12
        Me.chkFTPPassword.Text = "chkFTPPassword"
        Me.chkFTPPassword.UseVisualStyleBackColor = True
        '
        'cmdFTPSendGame
        '
        Me.cmdFTPSendGame.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFTPSendGame.Location = New System.Drawing.Point(203, 207)
        Me.cmdFTPSendGame.Name = "cmdFTPSendGame"
        Me.cmdFTPSendGame.Size = New System.Drawing.Size(184, 23)
        Me.cmdFTPSendGame.TabIndex = 16
        Me.cmdFTPSendGame.Text = "cmdFTPSendGame"
        Me.cmdFTPSendGame.UseVisualStyleBackColor = True
        '
        'chkFTP
        '
        Me.chkFTP.AutoSize = True
        Me.chkFTP.Location = New System.Drawing.Point(343, 10)
        Me.chkFTP.Name = "chkFTP"
        Me.chkFTP.Size = New System.Drawing.Size(64, 17)
        Me.chkFTP.TabIndex = 4
        Me.chkFTP.Text = "chkFTP"
        Me.chkFTP.UseVisualStyleBackColor = True
        '
        'lblOGS
        '
        Me.lblOGS.BackColor = System.Drawing.Color.Transparent
        Me.lblOGS.Location = New System.Drawing.Point(28, 25)
        Me.lblOGS.Name = "lblOGS"
        Me.lblOGS.Size = New System.Drawing.Size(302, 58)
        Me.lblOGS.TabIndex = 3
        Me.lblOGS.TabStop = True
        Me.lblOGS.Text = "lblOGS"
        '
        'chkOGS
        '
        Me.chkOGS.AutoSize = True
        Me.chkOGS.Location = New System.Drawing.Point(11, 10)
        Me.chkOGS.Name = "chkOGS"
        Me.chkOGS.Size = New System.Drawing.Size(67, 17)
        Me.chkOGS.TabIndex = 2
        Me.chkOGS.Text = "chkOGS"
        Me.chkOGS.UseVisualStyleBackColor = True
        '
        'frmBroadcast
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(754, 309)
        Me.Controls.Add(Me.chkFTP)
        Me.Controls.Add(Me.txtWarnings)
        Me.Controls.Add(Me.fraFTP)
        Me.Controls.Add(Me.lblWarnings)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblOGS)
        Me.Controls.Add(Me.chkOGS)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmBroadcast"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "False"
        Me.Text = "frmBroadcast"
        Me.fraFTP.ResumeLayout(False)
        Me.fraFTP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdFTPCheck As Button
    Friend WithEvents lblFTPPassword As Label
    Friend WithEvents lblFTPUsername As Label
    Friend WithEvents lblFTPDestination As Label
    Friend WithEvents txtFTPPassword As TextBox
    Friend WithEvents txtFTPUsername As TextBox
    Friend WithEvents txtFTPDestination As TextBox
    Friend WithEvents lblWarnings As Label
    Friend WithEvents txtWarnings As TextBox
    Friend WithEvents fraFTP As GroupBox
    Friend WithEvents cmdFTPSendGame As Button
    Friend WithEvents chkFTP As CheckBox
    Friend WithEvents chkFTPPassword As CheckBox
    Friend WithEvents txtFTPAlias As TextBox
    Friend WithEvents lblFTPAlias As Label
    Friend WithEvents lblOGS As LinkLabel
    Friend WithEvents chkOGS As CheckBox
End Class
