Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents picFrame As System.Windows.Forms.PictureBox
    Friend WithEvents dlgBrowser As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdElabora As System.Windows.Forms.Button
    Friend WithEvents cmdArresta As System.Windows.Forms.Button
    Friend WithEvents fraInformazioni As System.Windows.Forms.GroupBox
    Friend WithEvents txtTeamBianco As System.Windows.Forms.TextBox
    Friend WithEvents lblTeamBianco As System.Windows.Forms.Label
    Friend WithEvents txtTeamNero As System.Windows.Forms.TextBox
    Friend WithEvents lblTeamNero As System.Windows.Forms.Label
    Friend WithEvents cboRankNero As System.Windows.Forms.ComboBox
    Friend WithEvents cboRankBianco As System.Windows.Forms.ComboBox
    Friend WithEvents txtNero As System.Windows.Forms.TextBox
    Friend WithEvents lblNero As System.Windows.Forms.Label
    Friend WithEvents txtBianco As System.Windows.Forms.TextBox
    Friend WithEvents lblBianco As System.Windows.Forms.Label
    Friend WithEvents lblRegole As System.Windows.Forms.Label
    Friend WithEvents cboKomi As System.Windows.Forms.ComboBox
    Friend WithEvents lblKomi As System.Windows.Forms.Label
    Friend WithEvents cboHandicap As System.Windows.Forms.ComboBox
    Friend WithEvents lblHandicap As System.Windows.Forms.Label
    Friend WithEvents txtByoyomi As System.Windows.Forms.TextBox
    Friend WithEvents lblByoyomi As System.Windows.Forms.Label
    Friend WithEvents txtTempo As System.Windows.Forms.TextBox
    Friend WithEvents lblTempo As System.Windows.Forms.Label
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents txtTitolo As System.Windows.Forms.TextBox
    Friend WithEvents lblEsito As System.Windows.Forms.Label
    Friend WithEvents txtTurno As System.Windows.Forms.TextBox
    Friend WithEvents lblTurno As System.Windows.Forms.Label
    Friend WithEvents txtLuogo As System.Windows.Forms.TextBox
    Friend WithEvents lblLuogo As System.Windows.Forms.Label
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents lblData As System.Windows.Forms.Label
    Friend WithEvents txtEvento As System.Windows.Forms.TextBox
    Friend WithEvents lblEvento As System.Windows.Forms.Label
    Friend WithEvents fraPartita As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDX As System.Windows.Forms.Button
    Friend WithEvents cmdSX As System.Windows.Forms.Button
End Class
