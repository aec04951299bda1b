Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents tmrVideo As System.Windows.Forms.Timer
    Friend WithEvents tabVideo As System.Windows.Forms.TabPage
    Friend WithEvents picEquazione As System.Windows.Forms.PictureBox
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents tabInformazioni As System.Windows.Forms.TabPage
    Friend WithEvents cboRegoleV As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegoleV As System.Windows.Forms.Label
    Friend WithEvents cmdRegoleV As System.Windows.Forms.Button
    Friend WithEvents cmdGriglia As System.Windows.Forms.Button
    Friend WithEvents cmdScambiaPietre As System.Windows.Forms.Button
    Friend WithEvents bgwSalvaFrame As System.ComponentModel.BackgroundWorker
    Friend WithEvents cmdRegole As System.Windows.Forms.Button
    Friend WithEvents cmdWebcam As System.Windows.Forms.Button
    Friend WithEvents fraVariEventuali As System.Windows.Forms.GroupBox
    Friend WithEvents cboLarghezza As System.Windows.Forms.ComboBox
    Friend WithEvents txtDPI As System.Windows.Forms.TextBox
    Friend WithEvents chkMassimizza As System.Windows.Forms.CheckBox
    Friend WithEvents chkKifu As System.Windows.Forms.CheckBox
    Friend WithEvents txtLarghezza As System.Windows.Forms.TextBox
    Friend WithEvents lblDPI As System.Windows.Forms.Label
    Friend WithEvents bgwGrigliaAsincrona As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgwSuperFunzione As System.ComponentModel.BackgroundWorker
    Friend WithEvents chkTooltips As System.Windows.Forms.CheckBox
    Friend WithEvents chkBeep As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBroadcast As System.Windows.Forms.Button
    Friend WithEvents cmsPopup As System.Windows.Forms.ContextMenuStrip
    Public WithEvents imlIcone As System.Windows.Forms.ImageList
    Friend WithEvents lblBroadcast As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblSeparatore3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblSeparatore2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblGrigliaFPS As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblWebcam As System.Windows.Forms.Label
    Friend WithEvents txtWebcam As System.Windows.Forms.TextBox
    Friend WithEvents lblIngrandimento As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblSeparatore1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tabAvanzate As System.Windows.Forms.TabPage
    Friend WithEvents chkDisableTracking As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPunteggio As System.Windows.Forms.Button
    Friend WithEvents cmdSaveVK As System.Windows.Forms.Button
    Friend WithEvents chkUSM As System.Windows.Forms.CheckBox
    Friend WithEvents fraUSM As System.Windows.Forms.Panel
    Friend WithEvents trbFattore As System.Windows.Forms.TrackBar
    Friend WithEvents txtFattore As System.Windows.Forms.TextBox
    Friend WithEvents lblFattore As System.Windows.Forms.Label
    Friend lblUSM As New System.Windows.Forms.Label
    Friend WithEvents trbRaggio As System.Windows.Forms.TrackBar
    Friend WithEvents txtRaggio As System.Windows.Forms.TextBox
    Friend WithEvents lblRaggio As System.Windows.Forms.Label
    Friend WithEvents trbSoglia As System.Windows.Forms.TrackBar
    Friend WithEvents txtSoglia As System.Windows.Forms.TextBox

End Class
