Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.picFrame = New System.Windows.Forms.PictureBox()
        Me.cmsPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.dlgBrowser = New System.Windows.Forms.OpenFileDialog()
        Me.cmdElabora = New System.Windows.Forms.Button()
        Me.imlBottoni = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdArresta = New System.Windows.Forms.Button()
        Me.fraInformazioni = New System.Windows.Forms.GroupBox()
        Me.cmdRegole = New System.Windows.Forms.Button()
        Me.cboEsito = New System.Windows.Forms.ComboBox()
        Me.lblTitolo = New System.Windows.Forms.Label()
        Me.txtByoyomi = New System.Windows.Forms.TextBox()
        Me.txtTitolo = New System.Windows.Forms.TextBox()
        Me.lblByoyomi = New System.Windows.Forms.Label()
        Me.lblEsito = New System.Windows.Forms.Label()
        Me.txtTempo = New System.Windows.Forms.TextBox()
        Me.txtTurno = New System.Windows.Forms.TextBox()
        Me.lblTempo = New System.Windows.Forms.Label()
        Me.lblTurno = New System.Windows.Forms.Label()
        Me.txtLuogo = New System.Windows.Forms.TextBox()
        Me.lblRegole = New System.Windows.Forms.Label()
        Me.lblLuogo = New System.Windows.Forms.Label()
        Me.cboKomi = New System.Windows.Forms.ComboBox()
        Me.txtData = New System.Windows.Forms.TextBox()
        Me.lblKomi = New System.Windows.Forms.Label()
        Me.lblData = New System.Windows.Forms.Label()
        Me.cboHandicap = New System.Windows.Forms.ComboBox()
        Me.txtEvento = New System.Windows.Forms.TextBox()
        Me.lblEvento = New System.Windows.Forms.Label()
        Me.lblHandicap = New System.Windows.Forms.Label()
        Me.txtTeamBianco = New System.Windows.Forms.TextBox()
        Me.lblTeamBianco = New System.Windows.Forms.Label()
        Me.txtTeamNero = New System.Windows.Forms.TextBox()
        Me.lblTeamNero = New System.Windows.Forms.Label()
        Me.cboRankNero = New System.Windows.Forms.ComboBox()
        Me.cboRankBianco = New System.Windows.Forms.ComboBox()
        Me.txtNero = New System.Windows.Forms.TextBox()
        Me.lblNero = New System.Windows.Forms.Label()
        Me.txtBianco = New System.Windows.Forms.TextBox()
        Me.lblBianco = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.fraPartita = New System.Windows.Forms.GroupBox()
        Me.trbMosse = New System.Windows.Forms.TrackBar()
        Me.cmd0 = New System.Windows.Forms.Button()
        Me.cmdDX = New System.Windows.Forms.Button()
        Me.cmdSX = New System.Windows.Forms.Button()
        Me.picStones = New System.Windows.Forms.PictureBox()
        Me.cmdTogli = New System.Windows.Forms.Button()
        Me.cmdAggiungi = New System.Windows.Forms.Button()
        Me.lstMosse = New System.Windows.Forms.DataGridView()
        Me.clmN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmMossa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.stsStatus = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblSeparatore1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblIngrandimento = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblSeparatore2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblGrigliaFPS = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblSeparatore3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblBroadcast = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tabContenitore = New System.Windows.Forms.TabControl()
        Me.tabVideo = New System.Windows.Forms.TabPage()
        Me.cboFinestre = New System.Windows.Forms.ComboBox()
        Me.lblWebcam = New System.Windows.Forms.Label()
        Me.txtWebcam = New System.Windows.Forms.TextBox()
        Me.cmdWebcam = New System.Windows.Forms.Button()
        Me.cmdRegoleV = New System.Windows.Forms.Button()
        Me.cboRegoleV = New System.Windows.Forms.ComboBox()
        Me.lblRegoleV = New System.Windows.Forms.Label()
        Me.cmdFile = New System.Windows.Forms.Button()
        Me.cboWebcam = New System.Windows.Forms.ComboBox()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.txtDestinazione = New System.Windows.Forms.TextBox()
        Me.cmdAggiornaElencoWebcam = New System.Windows.Forms.Button()
        Me.cmdDestinazione = New System.Windows.Forms.Button()
        Me.lblDestinazione = New System.Windows.Forms.Label()
        Me.optFile = New System.Windows.Forms.RadioButton()
        Me.optWebcam = New System.Windows.Forms.RadioButton()
        Me.tabInformazioni = New System.Windows.Forms.TabPage()
        Me.tabOpzioni = New System.Windows.Forms.TabPage()
        Me.cmdBroadcast = New System.Windows.Forms.Button()
        Me.fraVariEventuali = New System.Windows.Forms.GroupBox()
        Me.chkBeep = New System.Windows.Forms.CheckBox()
        Me.cboLarghezza = New System.Windows.Forms.ComboBox()
        Me.txtDPI = New System.Windows.Forms.TextBox()
        Me.chkMassimizza = New System.Windows.Forms.CheckBox()
        Me.chkKifu = New System.Windows.Forms.CheckBox()
        Me.txtLarghezza = New System.Windows.Forms.TextBox()
        Me.lblDPI = New System.Windows.Forms.Label()
        Me.fraLingua = New System.Windows.Forms.GroupBox()
        Me.optKO = New System.Windows.Forms.RadioButton()
        Me.imlIcone = New System.Windows.Forms.ImageList(Me.components)
        Me.optIT = New System.Windows.Forms.RadioButton()
        Me.optEN = New System.Windows.Forms.RadioButton()
        Me.fraVisualizzazione = New System.Windows.Forms.GroupBox()
        Me.cboRotazione = New System.Windows.Forms.ComboBox()
        Me.chkTooltips = New System.Windows.Forms.CheckBox()
        Me.chkDecorazioni = New System.Windows.Forms.CheckBox()
        Me.chkRettifica = New System.Windows.Forms.CheckBox()
        Me.chkMostraFotogramma = New System.Windows.Forms.CheckBox()
        Me.tabAvanzate = New System.Windows.Forms.TabPage()
        Me.cboFPS = New System.Windows.Forms.ComboBox()
        Me.lblFPS = New System.Windows.Forms.Label()
        Me.chkUSM = New System.Windows.Forms.CheckBox()
        Me.cmdPunteggio = New System.Windows.Forms.Button()
        Me.cmdSaveVK = New System.Windows.Forms.Button()
        Me.chkDisableTracking = New System.Windows.Forms.CheckBox()
        Me.fraUSM = New System.Windows.Forms.Panel()
        Me.txtSoglia = New System.Windows.Forms.TextBox()
        Me.txtRaggio = New System.Windows.Forms.TextBox()
        Me.txtFattore = New System.Windows.Forms.TextBox()
        Me.trbSoglia = New System.Windows.Forms.TrackBar()
        Me.lblSoglia = New System.Windows.Forms.Label()
        Me.trbRaggio = New System.Windows.Forms.TrackBar()
        Me.lblRaggio = New System.Windows.Forms.Label()
        Me.trbFattore = New System.Windows.Forms.TrackBar()
        Me.lblFattore = New System.Windows.Forms.Label()
        Me.fraComandi = New System.Windows.Forms.GroupBox()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.picIcona = New System.Windows.Forms.PictureBox()
        Me.cmdPosizioneNero = New System.Windows.Forms.Button()
        Me.fraFrame = New System.Windows.Forms.GroupBox()
        Me.cmdAvviso = New System.Windows.Forms.Button()
        Me.cmdScoreOK = New System.Windows.Forms.Button()
        Me.picEquazione = New System.Windows.Forms.PictureBox()
        Me.fraFlusso = New System.Windows.Forms.GroupBox()
        Me.cmdGriglia = New System.Windows.Forms.Button()
        Me.lblToolTip = New System.Windows.Forms.Label()
        Me.tmrArresta = New System.Windows.Forms.Timer(Me.components)
        Me.tmrHover = New System.Windows.Forms.Timer(Me.components)
        Me.tipInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdConfermaGriglia = New System.Windows.Forms.Button()
        Me.tmrVideo = New System.Windows.Forms.Timer(Me.components)
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmdScambiaPietre = New System.Windows.Forms.Button()
        Me.bgwSalvaFrame = New System.ComponentModel.BackgroundWorker()
        Me.bgwGrigliaAsincrona = New System.ComponentModel.BackgroundWorker()
        Me.bgwSuperFunzione = New System.ComponentModel.BackgroundWorker()
        Me.tmrVKTV = New System.Windows.Forms.Timer(Me.components)
        Me.tmrOGSChat = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picFrame, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraInformazioni.SuspendLayout()
        Me.fraPartita.SuspendLayout()
        CType(Me.trbMosse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picStones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstMosse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stsStatus.SuspendLayout()
        Me.tabContenitore.SuspendLayout()
        Me.tabVideo.SuspendLayout()
        Me.tabInformazioni.SuspendLayout()
        Me.tabOpzioni.SuspendLayout()
        Me.fraVariEventuali.SuspendLayout()
        Me.fraLingua.SuspendLayout()
        Me.fraVisualizzazione.SuspendLayout()
        Me.tabAvanzate.SuspendLayout()
        Me.fraUSM.SuspendLayout()
        CType(Me.trbSoglia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbRaggio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trbFattore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraComandi.SuspendLayout()
        CType(Me.picIcona, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraFrame.SuspendLayout()
        CType(Me.picEquazione, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraFlusso.SuspendLayout()
        Me.SuspendLayout()
        '
        'picFrame
        '
        Me.picFrame.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.picFrame.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.picFrame.ContextMenuStrip = Me.cmsPopup
        Me.picFrame.ErrorImage = Nothing
        Me.picFrame.InitialImage = CType(resources.GetObject("picFrame.InitialImage"), System.Drawing.Image)
        Me.picFrame.Location = New System.Drawing.Point(1, 7)
        Me.picFrame.Margin = New System.Windows.Forms.Padding(0)
        Me.picFrame.Name = "picFrame"
        Me.picFrame.Size = New System.Drawing.Size(567, 342)
        Me.picFrame.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFrame.TabIndex = 5
        Me.picFrame.TabStop = False
        Me.picFrame.WaitOnLoad = True
        '
        'cmsPopup
        '
        Me.cmsPopup.Name = "cmsPopup"
        Me.cmsPopup.Size = New System.Drawing.Size(61, 4)
        '
        'cmdElabora
        '
        Me.cmdElabora.Enabled = False
        Me.cmdElabora.ImageKey = "cmdPlay.png"
        Me.cmdElabora.ImageList = Me.imlBottoni
        Me.cmdElabora.Location = New System.Drawing.Point(8, 14)
        Me.cmdElabora.Name = "cmdElabora"
        Me.cmdElabora.Size = New System.Drawing.Size(40, 40)
        Me.cmdElabora.TabIndex = 19
        Me.cmdElabora.Tag = ""
        Me.cmdElabora.UseVisualStyleBackColor = True
        '
        'imlBottoni
        '
        Me.imlBottoni.ImageStream = CType(resources.GetObject("imlBottoni.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlBottoni.TransparentColor = System.Drawing.Color.Transparent
        Me.imlBottoni.Images.SetKeyName(0, "cmdPause.png")
        Me.imlBottoni.Images.SetKeyName(1, "cmdPlay.png")
        Me.imlBottoni.Images.SetKeyName(2, "cmdMove.png")
        Me.imlBottoni.Images.SetKeyName(3, "cmdStop.png")
        '
        'cmdArresta
        '
        Me.cmdArresta.Enabled = False
        Me.cmdArresta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArresta.ImageKey = "cmdStop.png"
        Me.cmdArresta.ImageList = Me.imlBottoni
        Me.cmdArresta.Location = New System.Drawing.Point(8, 105)
        Me.cmdArresta.Name = "cmdArresta"
        Me.cmdArresta.Size = New System.Drawing.Size(40, 40)
        Me.cmdArresta.TabIndex = 21
        Me.cmdArresta.UseVisualStyleBackColor = True
        '
        'fraInformazioni
        '
        Me.fraInformazioni.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInformazioni.Controls.Add(Me.cmdRegole)
        Me.fraInformazioni.Controls.Add(Me.cboEsito)
        Me.fraInformazioni.Controls.Add(Me.lblTitolo)
        Me.fraInformazioni.Controls.Add(Me.txtByoyomi)
        Me.fraInformazioni.Controls.Add(Me.txtTitolo)
        Me.fraInformazioni.Controls.Add(Me.lblByoyomi)
        Me.fraInformazioni.Controls.Add(Me.lblEsito)
        Me.fraInformazioni.Controls.Add(Me.txtTempo)
        Me.fraInformazioni.Controls.Add(Me.txtTurno)
        Me.fraInformazioni.Controls.Add(Me.lblTempo)
        Me.fraInformazioni.Controls.Add(Me.lblTurno)
        Me.fraInformazioni.Controls.Add(Me.txtLuogo)
        Me.fraInformazioni.Controls.Add(Me.lblRegole)
        Me.fraInformazioni.Controls.Add(Me.lblLuogo)
        Me.fraInformazioni.Controls.Add(Me.cboKomi)
        Me.fraInformazioni.Controls.Add(Me.txtData)
        Me.fraInformazioni.Controls.Add(Me.lblKomi)
        Me.fraInformazioni.Controls.Add(Me.lblData)
        Me.fraInformazioni.Controls.Add(Me.cboHandicap)
        Me.fraInformazioni.Controls.Add(Me.txtEvento)
        Me.fraInformazioni.Controls.Add(Me.lblEvento)
        Me.fraInformazioni.Controls.Add(Me.lblHandicap)
        Me.fraInformazioni.Controls.Add(Me.txtTeamBianco)
        Me.fraInformazioni.Controls.Add(Me.lblTeamBianco)
        Me.fraInformazioni.Controls.Add(Me.txtTeamNero)
        Me.fraInformazioni.Controls.Add(Me.lblTeamNero)
        Me.fraInformazioni.Controls.Add(Me.cboRankNero)
        Me.fraInformazioni.Controls.Add(Me.cboRankBianco)
        Me.fraInformazioni.Controls.Add(Me.txtNero)
        Me.fraInformazioni.Controls.Add(Me.lblNero)
        Me.fraInformazioni.Controls.Add(Me.txtBianco)
        Me.fraInformazioni.Controls.Add(Me.lblBianco)
        Me.fraInformazioni.Location = New System.Drawing.Point(-4, -12)
        Me.fraInformazioni.Name = "fraInformazioni"
        Me.fraInformazioni.Size = New System.Drawing.Size(876, 157)
        Me.fraInformazioni.TabIndex = 300
        Me.fraInformazioni.TabStop = False
        '
        'cmdRegole
        '
        Me.cmdRegole.Cursor = System.Windows.Forms.Cursors.Help
        Me.cmdRegole.Enabled = False
        Me.cmdRegole.Location = New System.Drawing.Point(176, 81)
        Me.cmdRegole.Name = "cmdRegole"
        Me.cmdRegole.Size = New System.Drawing.Size(138, 22)
        Me.cmdRegole.TabIndex = 316
        Me.cmdRegole.Text = "cmdRegole"
        Me.cmdRegole.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRegole.UseVisualStyleBackColor = True
        '
        'cboEsito
        '
        Me.cboEsito.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboEsito.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboEsito.FormattingEnabled = True
        Me.cboEsito.Location = New System.Drawing.Point(674, 82)
        Me.cboEsito.MaxLength = 16
        Me.cboEsito.Name = "cboEsito"
        Me.cboEsito.Size = New System.Drawing.Size(138, 21)
        Me.cboEsito.TabIndex = 322
        '
        'lblTitolo
        '
        Me.lblTitolo.AutoSize = True
        Me.lblTitolo.Location = New System.Drawing.Point(671, 112)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(43, 13)
        Me.lblTitolo.TabIndex = 331
        Me.lblTitolo.Text = "lblTitolo"
        '
        'txtByoyomi
        '
        Me.txtByoyomi.Location = New System.Drawing.Point(465, 82)
        Me.txtByoyomi.Name = "txtByoyomi"
        Me.txtByoyomi.Size = New System.Drawing.Size(193, 20)
        Me.txtByoyomi.TabIndex = 320
        '
        'txtTitolo
        '
        Me.txtTitolo.Location = New System.Drawing.Point(674, 128)
        Me.txtTitolo.Name = "txtTitolo"
        Me.txtTitolo.Size = New System.Drawing.Size(138, 20)
        Me.txtTitolo.TabIndex = 332
        Me.txtTitolo.Tag = "False"
        '
        'lblByoyomi
        '
        Me.lblByoyomi.AutoSize = True
        Me.lblByoyomi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblByoyomi.Location = New System.Drawing.Point(462, 66)
        Me.lblByoyomi.Name = "lblByoyomi"
        Me.lblByoyomi.Size = New System.Drawing.Size(66, 13)
        Me.lblByoyomi.TabIndex = 319
        Me.lblByoyomi.Text = "lblByoyomi"
        '
        'lblEsito
        '
        Me.lblEsito.AutoSize = True
        Me.lblEsito.Location = New System.Drawing.Point(671, 66)
        Me.lblEsito.Name = "lblEsito"
        Me.lblEsito.Size = New System.Drawing.Size(40, 13)
        Me.lblEsito.TabIndex = 321
        Me.lblEsito.Text = "lblEsito"
        '
        'txtTempo
        '
        Me.txtTempo.Location = New System.Drawing.Point(329, 82)
        Me.txtTempo.MaxLength = 8
        Me.txtTempo.Name = "txtTempo"
        Me.txtTempo.Size = New System.Drawing.Size(128, 20)
        Me.txtTempo.TabIndex = 318
        '
        'txtTurno
        '
        Me.txtTurno.Location = New System.Drawing.Point(530, 128)
        Me.txtTurno.Name = "txtTurno"
        Me.txtTurno.Size = New System.Drawing.Size(128, 20)
        Me.txtTurno.TabIndex = 330
        '
        'lblTempo
        '
        Me.lblTempo.AutoSize = True
        Me.lblTempo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTempo.Location = New System.Drawing.Point(326, 66)
        Me.lblTempo.Name = "lblTempo"
        Me.lblTempo.Size = New System.Drawing.Size(58, 13)
        Me.lblTempo.TabIndex = 317
        Me.lblTempo.Text = "lblTempo"
        '
        'lblTurno
        '
        Me.lblTurno.AutoSize = True
        Me.lblTurno.Location = New System.Drawing.Point(527, 112)
        Me.lblTurno.Name = "lblTurno"
        Me.lblTurno.Size = New System.Drawing.Size(45, 13)
        Me.lblTurno.TabIndex = 329
        Me.lblTurno.Text = "lblTurno"
        '
        'txtLuogo
        '
        Me.txtLuogo.Location = New System.Drawing.Point(9, 128)
        Me.txtLuogo.Name = "txtLuogo"
        Me.txtLuogo.Size = New System.Drawing.Size(152, 20)
        Me.txtLuogo.TabIndex = 324
        '
        'lblRegole
        '
        Me.lblRegole.AutoSize = True
        Me.lblRegole.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegole.Location = New System.Drawing.Point(174, 66)
        Me.lblRegole.Name = "lblRegole"
        Me.lblRegole.Size = New System.Drawing.Size(60, 13)
        Me.lblRegole.TabIndex = 315
        Me.lblRegole.Text = "lblRegole"
        '
        'lblLuogo
        '
        Me.lblLuogo.AutoSize = True
        Me.lblLuogo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLuogo.Location = New System.Drawing.Point(6, 112)
        Me.lblLuogo.Name = "lblLuogo"
        Me.lblLuogo.Size = New System.Drawing.Size(55, 13)
        Me.lblLuogo.TabIndex = 323
        Me.lblLuogo.Text = "lblLuogo"
        '
        'cboKomi
        '
        Me.cboKomi.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboKomi.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboKomi.FormattingEnabled = True
        Me.cboKomi.Items.AddRange(New Object() {"0", "0.5", "5.5", "6.5", "7", "7.5", "8"})
        Me.cboKomi.Location = New System.Drawing.Point(9, 82)
        Me.cboKomi.MaxLength = 6
        Me.cboKomi.Name = "cboKomi"
        Me.cboKomi.Size = New System.Drawing.Size(72, 21)
        Me.cboKomi.TabIndex = 312
        Me.cboKomi.Tag = "False"
        '
        'txtData
        '
        Me.txtData.Location = New System.Drawing.Point(169, 128)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(144, 20)
        Me.txtData.TabIndex = 326
        '
        'lblKomi
        '
        Me.lblKomi.AutoSize = True
        Me.lblKomi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKomi.Location = New System.Drawing.Point(6, 66)
        Me.lblKomi.Name = "lblKomi"
        Me.lblKomi.Size = New System.Drawing.Size(47, 13)
        Me.lblKomi.TabIndex = 311
        Me.lblKomi.Text = "lblKomi"
        '
        'lblData
        '
        Me.lblData.AutoSize = True
        Me.lblData.Location = New System.Drawing.Point(166, 112)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(40, 13)
        Me.lblData.TabIndex = 325
        Me.lblData.Text = "lblData"
        '
        'cboHandicap
        '
        Me.cboHandicap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHandicap.FormattingEnabled = True
        Me.cboHandicap.Items.AddRange(New Object() {"", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cboHandicap.Location = New System.Drawing.Point(89, 82)
        Me.cboHandicap.Name = "cboHandicap"
        Me.cboHandicap.Size = New System.Drawing.Size(72, 21)
        Me.cboHandicap.TabIndex = 314
        '
        'txtEvento
        '
        Me.txtEvento.Location = New System.Drawing.Point(329, 128)
        Me.txtEvento.Name = "txtEvento"
        Me.txtEvento.Size = New System.Drawing.Size(193, 20)
        Me.txtEvento.TabIndex = 328
        '
        'lblEvento
        '
        Me.lblEvento.AutoSize = True
        Me.lblEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvento.Location = New System.Drawing.Point(326, 112)
        Me.lblEvento.Name = "lblEvento"
        Me.lblEvento.Size = New System.Drawing.Size(60, 13)
        Me.lblEvento.TabIndex = 327
        Me.lblEvento.Text = "lblEvento"
        '
        'lblHandicap
        '
        Me.lblHandicap.AutoSize = True
        Me.lblHandicap.Location = New System.Drawing.Point(86, 66)
        Me.lblHandicap.Name = "lblHandicap"
        Me.lblHandicap.Size = New System.Drawing.Size(63, 13)
        Me.lblHandicap.TabIndex = 313
        Me.lblHandicap.Text = "lblHandicap"
        '
        'txtTeamBianco
        '
        Me.txtTeamBianco.Location = New System.Drawing.Point(264, 37)
        Me.txtTeamBianco.Name = "txtTeamBianco"
        Me.txtTeamBianco.Size = New System.Drawing.Size(138, 20)
        Me.txtTeamBianco.TabIndex = 305
        '
        'lblTeamBianco
        '
        Me.lblTeamBianco.AutoSize = True
        Me.lblTeamBianco.Location = New System.Drawing.Point(261, 21)
        Me.lblTeamBianco.Name = "lblTeamBianco"
        Me.lblTeamBianco.Size = New System.Drawing.Size(77, 13)
        Me.lblTeamBianco.TabIndex = 304
        Me.lblTeamBianco.Text = "lblTeamBianco"
        '
        'txtTeamNero
        '
        Me.txtTeamNero.Location = New System.Drawing.Point(674, 37)
        Me.txtTeamNero.Name = "txtTeamNero"
        Me.txtTeamNero.Size = New System.Drawing.Size(138, 20)
        Me.txtTeamNero.TabIndex = 310
        '
        'lblTeamNero
        '
        Me.lblTeamNero.AutoSize = True
        Me.lblTeamNero.Location = New System.Drawing.Point(671, 21)
        Me.lblTeamNero.Name = "lblTeamNero"
        Me.lblTeamNero.Size = New System.Drawing.Size(67, 13)
        Me.lblTeamNero.TabIndex = 309
        Me.lblTeamNero.Text = "lblTeamNero"
        '
        'cboRankNero
        '
        Me.cboRankNero.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboRankNero.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboRankNero.FormattingEnabled = True
        Me.cboRankNero.Items.AddRange(New Object() {"9p", "8p", "7p", "6p", "5p", "4p", "3p", "2p", "1p", "9d", "8d", "7d", "6d", "5d", "4d", "3d", "2d", "1d", "1k", "2k", "3k", "4k", "5k", "6k", "7k", "8k", "9k", "10k", "11k", "12k", "13k", "14k", "15k", "16k", "17k", "18k", "19k", "20k", "21k", "22k", "23k", "24k", "25k", "26k", "27k", "28k", "29k", "30k"})
        Me.cboRankNero.Location = New System.Drawing.Point(602, 37)
        Me.cboRankNero.Name = "cboRankNero"
        Me.cboRankNero.Size = New System.Drawing.Size(64, 21)
        Me.cboRankNero.TabIndex = 308
        '
        'cboRankBianco
        '
        Me.cboRankBianco.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboRankBianco.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboRankBianco.FormattingEnabled = True
        Me.cboRankBianco.Items.AddRange(New Object() {"9p", "8p", "7p", "6p", "5p", "4p", "3p", "2p", "1p", "9d", "8d", "7d", "6d", "5d", "4d", "3d", "2d", "1d", "1k", "2k", "3k", "4k", "5k", "6k", "7k", "8k", "9k", "10k", "11k", "12k", "13k", "14k", "15k", "16k", "17k", "18k", "19k", "20k", "21k", "22k", "23k", "24k", "25k", "26k", "27k", "28k", "29k", "30k"})
        Me.cboRankBianco.Location = New System.Drawing.Point(192, 37)
        Me.cboRankBianco.Name = "cboRankBianco"
        Me.cboRankBianco.Size = New System.Drawing.Size(64, 21)
        Me.cboRankBianco.TabIndex = 303
        '
        'txtNero
        '
        Me.txtNero.Location = New System.Drawing.Point(419, 37)
        Me.txtNero.Name = "txtNero"
        Me.txtNero.Size = New System.Drawing.Size(182, 20)
        Me.txtNero.TabIndex = 307
        '
        'lblNero
        '
        Me.lblNero.AutoSize = True
        Me.lblNero.Location = New System.Drawing.Point(416, 21)
        Me.lblNero.Name = "lblNero"
        Me.lblNero.Size = New System.Drawing.Size(40, 13)
        Me.lblNero.TabIndex = 306
        Me.lblNero.Text = "lblNero"
        '
        'txtBianco
        '
        Me.txtBianco.Location = New System.Drawing.Point(9, 37)
        Me.txtBianco.Name = "txtBianco"
        Me.txtBianco.Size = New System.Drawing.Size(182, 20)
        Me.txtBianco.TabIndex = 302
        '
        'lblBianco
        '
        Me.lblBianco.AutoSize = True
        Me.lblBianco.Location = New System.Drawing.Point(6, 21)
        Me.lblBianco.Name = "lblBianco"
        Me.lblBianco.Size = New System.Drawing.Size(50, 13)
        Me.lblBianco.TabIndex = 301
        Me.lblBianco.Text = "lblBianco"
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), System.Drawing.Image)
        Me.cmdExit.Location = New System.Drawing.Point(62, 51)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(40, 40)
        Me.cmdExit.TabIndex = 17
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdInfo
        '
        Me.cmdInfo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInfo.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.cmdInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdInfo.Location = New System.Drawing.Point(-1, 5)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(57, 86)
        Me.cmdInfo.TabIndex = 15
        Me.cmdInfo.UseVisualStyleBackColor = True
        '
        'fraPartita
        '
        Me.fraPartita.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPartita.Controls.Add(Me.trbMosse)
        Me.fraPartita.Controls.Add(Me.cmd0)
        Me.fraPartita.Controls.Add(Me.cmdDX)
        Me.fraPartita.Controls.Add(Me.cmdSX)
        Me.fraPartita.Controls.Add(Me.picStones)
        Me.fraPartita.Location = New System.Drawing.Point(584, -7)
        Me.fraPartita.Name = "fraPartita"
        Me.fraPartita.Size = New System.Drawing.Size(291, 350)
        Me.fraPartita.TabIndex = 5
        Me.fraPartita.TabStop = False
        '
        'trbMosse
        '
        Me.trbMosse.AutoSize = False
        Me.trbMosse.BackColor = System.Drawing.SystemColors.Window
        Me.trbMosse.Enabled = False
        Me.trbMosse.LargeChange = 10
        Me.trbMosse.Location = New System.Drawing.Point(9, 311)
        Me.trbMosse.Name = "trbMosse"
        Me.trbMosse.Size = New System.Drawing.Size(173, 30)
        Me.trbMosse.TabIndex = 6
        Me.trbMosse.TickFrequency = 10
        '
        'cmd0
        '
        Me.cmd0.Enabled = False
        Me.cmd0.Image = CType(resources.GetObject("cmd0.Image"), System.Drawing.Image)
        Me.cmd0.Location = New System.Drawing.Point(220, 310)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(32, 32)
        Me.cmd0.TabIndex = 8
        Me.cmd0.UseVisualStyleBackColor = True
        '
        'cmdDX
        '
        Me.cmdDX.Enabled = False
        Me.cmdDX.Image = CType(resources.GetObject("cmdDX.Image"), System.Drawing.Image)
        Me.cmdDX.Location = New System.Drawing.Point(251, 310)
        Me.cmdDX.Name = "cmdDX"
        Me.cmdDX.Size = New System.Drawing.Size(32, 32)
        Me.cmdDX.TabIndex = 9
        Me.cmdDX.UseVisualStyleBackColor = True
        '
        'cmdSX
        '
        Me.cmdSX.Enabled = False
        Me.cmdSX.Image = CType(resources.GetObject("cmdSX.Image"), System.Drawing.Image)
        Me.cmdSX.Location = New System.Drawing.Point(189, 310)
        Me.cmdSX.Name = "cmdSX"
        Me.cmdSX.Size = New System.Drawing.Size(32, 32)
        Me.cmdSX.TabIndex = 7
        Me.cmdSX.UseVisualStyleBackColor = True
        '
        'picStones
        '
        Me.picStones.ContextMenuStrip = Me.cmsPopup
        Me.picStones.ErrorImage = CType(resources.GetObject("picStones.ErrorImage"), System.Drawing.Image)
        Me.picStones.InitialImage = Nothing
        Me.picStones.Location = New System.Drawing.Point(2, 8)
        Me.picStones.Margin = New System.Windows.Forms.Padding(0)
        Me.picStones.Name = "picStones"
        Me.picStones.Size = New System.Drawing.Size(287, 287)
        Me.picStones.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picStones.TabIndex = 37
        Me.picStones.TabStop = False
        Me.picStones.Tag = "-1"
        '
        'cmdTogli
        '
        Me.cmdTogli.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTogli.Enabled = False
        Me.cmdTogli.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdTogli.Image = CType(resources.GetObject("cmdTogli.Image"), System.Drawing.Image)
        Me.cmdTogli.Location = New System.Drawing.Point(953, 375)
        Me.cmdTogli.Name = "cmdTogli"
        Me.cmdTogli.Size = New System.Drawing.Size(57, 25)
        Me.cmdTogli.TabIndex = 12
        Me.cmdTogli.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdTogli.UseVisualStyleBackColor = True
        '
        'cmdAggiungi
        '
        Me.cmdAggiungi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAggiungi.Enabled = False
        Me.cmdAggiungi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmdAggiungi.Image = CType(resources.GetObject("cmdAggiungi.Image"), System.Drawing.Image)
        Me.cmdAggiungi.Location = New System.Drawing.Point(890, 375)
        Me.cmdAggiungi.Name = "cmdAggiungi"
        Me.cmdAggiungi.Size = New System.Drawing.Size(57, 25)
        Me.cmdAggiungi.TabIndex = 11
        Me.cmdAggiungi.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAggiungi.UseVisualStyleBackColor = True
        '
        'lstMosse
        '
        Me.lstMosse.AllowUserToResizeColumns = False
        Me.lstMosse.AllowUserToResizeRows = False
        Me.lstMosse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMosse.BackgroundColor = System.Drawing.SystemColors.Control
        Me.lstMosse.ColumnHeadersHeight = 21
        Me.lstMosse.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.lstMosse.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmN, Me.clmMossa})
        Me.lstMosse.ContextMenuStrip = Me.cmsPopup
        Me.lstMosse.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.lstMosse.EnableHeadersVisualStyles = False
        Me.lstMosse.GridColor = System.Drawing.SystemColors.ControlLight
        Me.lstMosse.Location = New System.Drawing.Point(891, -1)
        Me.lstMosse.MultiSelect = False
        Me.lstMosse.Name = "lstMosse"
        Me.lstMosse.RowHeadersVisible = False
        Me.lstMosse.RowHeadersWidth = 24
        Me.lstMosse.RowTemplate.Height = 18
        Me.lstMosse.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lstMosse.ShowCellToolTips = False
        Me.lstMosse.Size = New System.Drawing.Size(118, 378)
        Me.lstMosse.TabIndex = 10
        '
        'clmN
        '
        Me.clmN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmN.Frozen = True
        Me.clmN.HeaderText = "clmN"
        Me.clmN.MaxInputLength = 3
        Me.clmN.Name = "clmN"
        Me.clmN.ReadOnly = True
        Me.clmN.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmN.Width = 42
        '
        'clmMossa
        '
        Me.clmMossa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.clmMossa.Frozen = True
        Me.clmMossa.HeaderText = "clmMossa"
        Me.clmMossa.MaxInputLength = 9
        Me.clmMossa.Name = "clmMossa"
        Me.clmMossa.ReadOnly = False
        Me.clmMossa.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.clmMossa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.clmMossa.Width = 73
        '
        'stsStatus
        '
        Me.stsStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus, Me.lblSeparatore1, Me.lblIngrandimento, Me.lblSeparatore2, Me.lblGrigliaFPS, Me.lblSeparatore3, Me.lblBroadcast})
        Me.stsStatus.Location = New System.Drawing.Point(0, 537)
        Me.stsStatus.Name = "stsStatus"
        Me.stsStatus.ShowItemToolTips = True
        Me.stsStatus.Size = New System.Drawing.Size(1008, 24)
        Me.stsStatus.TabIndex = 23
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(688, 19)
        Me.lblStatus.Spring = True
        Me.lblStatus.Text = "lblStatus"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSeparatore1
        '
        Me.lblSeparatore1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.lblSeparatore1.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.lblSeparatore1.Name = "lblSeparatore1"
        Me.lblSeparatore1.Size = New System.Drawing.Size(4, 23)
        '
        'lblIngrandimento
        '
        Me.lblIngrandimento.Enabled = False
        Me.lblIngrandimento.Margin = New System.Windows.Forms.Padding(2, 3, 5, 2)
        Me.lblIngrandimento.Name = "lblIngrandimento"
        Me.lblIngrandimento.Size = New System.Drawing.Size(114, 19)
        Me.lblIngrandimento.Text = "lblIngrandimento"
        '
        'lblSeparatore2
        '
        Me.lblSeparatore2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.lblSeparatore2.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.lblSeparatore2.Name = "lblSeparatore2"
        Me.lblSeparatore2.Size = New System.Drawing.Size(4, 23)
        '
        'lblGrigliaFPS
        '
        Me.lblGrigliaFPS.Margin = New System.Windows.Forms.Padding(0, 3, 5, 2)
        Me.lblGrigliaFPS.Name = "lblGrigliaFPS"
        Me.lblGrigliaFPS.Size = New System.Drawing.Size(84, 19)
        Me.lblGrigliaFPS.Text = "lblGrigliaFPS"
        Me.lblGrigliaFPS.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'lblSeparatore3
        '
        Me.lblSeparatore3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.lblSeparatore3.Margin = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.lblSeparatore3.Name = "lblSeparatore3"
        Me.lblSeparatore3.Size = New System.Drawing.Size(4, 23)
        '
        'lblBroadcast
        '
        Me.lblBroadcast.Name = "lblBroadcast"
        Me.lblBroadcast.Size = New System.Drawing.Size(83, 19)
        Me.lblBroadcast.Text = "lblBroadcast"
        Me.lblBroadcast.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'tabContenitore
        '
        Me.tabContenitore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabContenitore.Controls.Add(Me.tabVideo)
        Me.tabContenitore.Controls.Add(Me.tabInformazioni)
        Me.tabContenitore.Controls.Add(Me.tabOpzioni)
        Me.tabContenitore.Controls.Add(Me.tabAvanzate)
        Me.tabContenitore.Location = New System.Drawing.Point(-1, 356)
        Me.tabContenitore.Name = "tabContenitore"
        Me.tabContenitore.SelectedIndex = 0
        Me.tabContenitore.Size = New System.Drawing.Size(823, 168)
        Me.tabContenitore.TabIndex = 22
        '
        'tabVideo
        '
        Me.tabVideo.Controls.Add(Me.cboFinestre)
        Me.tabVideo.Controls.Add(Me.lblWebcam)
        Me.tabVideo.Controls.Add(Me.txtWebcam)
        Me.tabVideo.Controls.Add(Me.cmdWebcam)
        Me.tabVideo.Controls.Add(Me.cmdRegoleV)
        Me.tabVideo.Controls.Add(Me.cboRegoleV)
        Me.tabVideo.Controls.Add(Me.lblRegoleV)
        Me.tabVideo.Controls.Add(Me.cmdFile)
        Me.tabVideo.Controls.Add(Me.cboWebcam)
        Me.tabVideo.Controls.Add(Me.txtFile)
        Me.tabVideo.Controls.Add(Me.txtDestinazione)
        Me.tabVideo.Controls.Add(Me.cmdAggiornaElencoWebcam)
        Me.tabVideo.Controls.Add(Me.cmdDestinazione)
        Me.tabVideo.Controls.Add(Me.lblDestinazione)
        Me.tabVideo.Controls.Add(Me.optFile)
        Me.tabVideo.Controls.Add(Me.optWebcam)
        Me.tabVideo.Location = New System.Drawing.Point(4, 22)
        Me.tabVideo.Name = "tabVideo"
        Me.tabVideo.Size = New System.Drawing.Size(815, 142)
        Me.tabVideo.TabIndex = 3
        Me.tabVideo.Text = "tabVideo"
        Me.tabVideo.UseVisualStyleBackColor = True
        '
        'cboFinestre
        '
        Me.cboFinestre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFinestre.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboFinestre.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboFinestre.FormattingEnabled = True
        Me.cboFinestre.ItemHeight = 13
        Me.cboFinestre.Location = New System.Drawing.Point(153, 69)
        Me.cboFinestre.Name = "cboFinestre"
        Me.cboFinestre.Size = New System.Drawing.Size(338, 21)
        Me.cboFinestre.Sorted = True
        Me.cboFinestre.TabIndex = 107
        Me.cboFinestre.Tag = ""
        Me.cboFinestre.Visible = False
        '
        'lblWebcam
        '
        Me.lblWebcam.AutoSize = True
        Me.lblWebcam.Location = New System.Drawing.Point(150, 54)
        Me.lblWebcam.Name = "lblWebcam"
        Me.lblWebcam.Size = New System.Drawing.Size(60, 13)
        Me.lblWebcam.TabIndex = 105
        Me.lblWebcam.Text = "lblWebcam"
        Me.lblWebcam.Visible = False
        '
        'txtWebcam
        '
        Me.txtWebcam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebcam.Location = New System.Drawing.Point(153, 70)
        Me.txtWebcam.Name = "txtWebcam"
        Me.txtWebcam.Size = New System.Drawing.Size(338, 20)
        Me.txtWebcam.TabIndex = 106
        Me.txtWebcam.Tag = "False"
        Me.txtWebcam.Visible = False
        '
        'cmdWebcam
        '
        Me.cmdWebcam.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdWebcam.Enabled = False
        Me.cmdWebcam.Location = New System.Drawing.Point(491, 68)
        Me.cmdWebcam.Name = "cmdWebcam"
        Me.cmdWebcam.Size = New System.Drawing.Size(127, 23)
        Me.cmdWebcam.TabIndex = 108
        Me.cmdWebcam.Text = "cmdWebcam"
        Me.cmdWebcam.UseVisualStyleBackColor = True
        '
        'cmdRegoleV
        '
        Me.cmdRegoleV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRegoleV.Location = New System.Drawing.Point(729, 114)
        Me.cmdRegoleV.Name = "cmdRegoleV"
        Me.cmdRegoleV.Size = New System.Drawing.Size(80, 23)
        Me.cmdRegoleV.TabIndex = 115
        Me.cmdRegoleV.Text = "cmdRegoleV"
        Me.cmdRegoleV.UseVisualStyleBackColor = True
        '
        'cboRegoleV
        '
        Me.cboRegoleV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRegoleV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegoleV.FormattingEnabled = True
        Me.cboRegoleV.Location = New System.Drawing.Point(618, 115)
        Me.cboRegoleV.Name = "cboRegoleV"
        Me.cboRegoleV.Size = New System.Drawing.Size(111, 21)
        Me.cboRegoleV.TabIndex = 114
        '
        'lblRegoleV
        '
        Me.lblRegoleV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRegoleV.AutoSize = True
        Me.lblRegoleV.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegoleV.Location = New System.Drawing.Point(615, 100)
        Me.lblRegoleV.Name = "lblRegoleV"
        Me.lblRegoleV.Size = New System.Drawing.Size(68, 13)
        Me.lblRegoleV.TabIndex = 113
        Me.lblRegoleV.Text = "lblRegoleV"
        '
        'cmdFile
        '
        Me.cmdFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFile.Location = New System.Drawing.Point(617, 23)
        Me.cmdFile.Name = "cmdFile"
        Me.cmdFile.Size = New System.Drawing.Size(192, 23)
        Me.cmdFile.TabIndex = 102
        Me.cmdFile.Text = "cmdFile"
        Me.cmdFile.UseVisualStyleBackColor = True
        '
        'cboWebcam
        '
        Me.cboWebcam.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboWebcam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWebcam.Enabled = False
        Me.cboWebcam.FormattingEnabled = True
        Me.cboWebcam.Location = New System.Drawing.Point(24, 69)
        Me.cboWebcam.Name = "cboWebcam"
        Me.cboWebcam.Size = New System.Drawing.Size(467, 21)
        Me.cboWebcam.TabIndex = 104
        '
        'txtFile
        '
        Me.txtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFile.Location = New System.Drawing.Point(24, 25)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        Me.txtFile.Size = New System.Drawing.Size(593, 20)
        Me.txtFile.TabIndex = 101
        Me.txtFile.Tag = ":"
        '
        'txtDestinazione
        '
        Me.txtDestinazione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDestinazione.Location = New System.Drawing.Point(5, 116)
        Me.txtDestinazione.Name = "txtDestinazione"
        Me.txtDestinazione.ReadOnly = True
        Me.txtDestinazione.Size = New System.Drawing.Size(486, 20)
        Me.txtDestinazione.TabIndex = 111
        '
        'cmdAggiornaElencoWebcam
        '
        Me.cmdAggiornaElencoWebcam.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAggiornaElencoWebcam.Location = New System.Drawing.Point(617, 68)
        Me.cmdAggiornaElencoWebcam.Name = "cmdAggiornaElencoWebcam"
        Me.cmdAggiornaElencoWebcam.Size = New System.Drawing.Size(192, 23)
        Me.cmdAggiornaElencoWebcam.TabIndex = 109
        Me.cmdAggiornaElencoWebcam.Text = "cmdAggiornaElencoWebcam"
        Me.cmdAggiornaElencoWebcam.UseVisualStyleBackColor = True
        '
        'cmdDestinazione
        '
        Me.cmdDestinazione.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDestinazione.Location = New System.Drawing.Point(491, 114)
        Me.cmdDestinazione.Name = "cmdDestinazione"
        Me.cmdDestinazione.Size = New System.Drawing.Size(112, 23)
        Me.cmdDestinazione.TabIndex = 112
        Me.cmdDestinazione.Text = "cmdDestinazione"
        Me.cmdDestinazione.UseVisualStyleBackColor = True
        '
        'lblDestinazione
        '
        Me.lblDestinazione.AutoSize = True
        Me.lblDestinazione.Location = New System.Drawing.Point(2, 100)
        Me.lblDestinazione.Name = "lblDestinazione"
        Me.lblDestinazione.Size = New System.Drawing.Size(78, 13)
        Me.lblDestinazione.TabIndex = 110
        Me.lblDestinazione.Text = "lblDestinazione"
        '
        'optFile
        '
        Me.optFile.AutoSize = True
        Me.optFile.Checked = True
        Me.optFile.Location = New System.Drawing.Point(5, 7)
        Me.optFile.Name = "optFile"
        Me.optFile.Size = New System.Drawing.Size(56, 17)
        Me.optFile.TabIndex = 100
        Me.optFile.TabStop = True
        Me.optFile.Tag = ":"
        Me.optFile.Text = "optFile"
        Me.optFile.UseVisualStyleBackColor = True
        '
        'optWebcam
        '
        Me.optWebcam.AutoSize = True
        Me.optWebcam.Location = New System.Drawing.Point(5, 52)
        Me.optWebcam.Name = "optWebcam"
        Me.optWebcam.Size = New System.Drawing.Size(83, 17)
        Me.optWebcam.TabIndex = 103
        Me.optWebcam.Tag = ":"
        Me.optWebcam.Text = "optWebcam"
        Me.optWebcam.UseVisualStyleBackColor = True
        '
        'tabInformazioni
        '
        Me.tabInformazioni.Controls.Add(Me.fraInformazioni)
        Me.tabInformazioni.Location = New System.Drawing.Point(4, 22)
        Me.tabInformazioni.Name = "tabInformazioni"
        Me.tabInformazioni.Padding = New System.Windows.Forms.Padding(3)
        Me.tabInformazioni.Size = New System.Drawing.Size(815, 142)
        Me.tabInformazioni.TabIndex = 4
        Me.tabInformazioni.Text = "tabInformazioni"
        Me.tabInformazioni.UseVisualStyleBackColor = True
        '
        'tabOpzioni
        '
        Me.tabOpzioni.Controls.Add(Me.cmdBroadcast)
        Me.tabOpzioni.Controls.Add(Me.fraVariEventuali)
        Me.tabOpzioni.Controls.Add(Me.fraLingua)
        Me.tabOpzioni.Controls.Add(Me.fraVisualizzazione)
        Me.tabOpzioni.Location = New System.Drawing.Point(4, 22)
        Me.tabOpzioni.Name = "tabOpzioni"
        Me.tabOpzioni.Size = New System.Drawing.Size(815, 142)
        Me.tabOpzioni.TabIndex = 2
        Me.tabOpzioni.Text = "tabOpzioni"
        Me.tabOpzioni.UseVisualStyleBackColor = True
        '
        'cmdBroadcast
        '
        Me.cmdBroadcast.Location = New System.Drawing.Point(4, 114)
        Me.cmdBroadcast.Name = "cmdBroadcast"
        Me.cmdBroadcast.Size = New System.Drawing.Size(134, 23)
        Me.cmdBroadcast.TabIndex = 404
        Me.cmdBroadcast.Text = "cmdBroadcast"
        Me.cmdBroadcast.UseVisualStyleBackColor = True
        '
        'fraVariEventuali
        '
        Me.fraVariEventuali.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVariEventuali.Controls.Add(Me.chkBeep)
        Me.fraVariEventuali.Controls.Add(Me.cboLarghezza)
        Me.fraVariEventuali.Controls.Add(Me.txtDPI)
        Me.fraVariEventuali.Controls.Add(Me.chkMassimizza)
        Me.fraVariEventuali.Controls.Add(Me.chkKifu)
        Me.fraVariEventuali.Controls.Add(Me.txtLarghezza)
        Me.fraVariEventuali.Controls.Add(Me.lblDPI)
        Me.fraVariEventuali.Location = New System.Drawing.Point(544, 9)
        Me.fraVariEventuali.Name = "fraVariEventuali"
        Me.fraVariEventuali.Size = New System.Drawing.Size(273, 146)
        Me.fraVariEventuali.TabIndex = 411
        Me.fraVariEventuali.TabStop = False
        Me.fraVariEventuali.Text = "fraVariEventuali"
        '
        'chkBeep
        '
        Me.chkBeep.AutoSize = True
        Me.chkBeep.Location = New System.Drawing.Point(8, 22)
        Me.chkBeep.Name = "chkBeep"
        Me.chkBeep.Size = New System.Drawing.Size(69, 17)
        Me.chkBeep.TabIndex = 412
        Me.chkBeep.Text = "chkBeep"
        Me.chkBeep.UseVisualStyleBackColor = True
        '
        'cboLarghezza
        '
        Me.cboLarghezza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLarghezza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLarghezza.Enabled = False
        Me.cboLarghezza.FormattingEnabled = True
        Me.cboLarghezza.Location = New System.Drawing.Point(121, 60)
        Me.cboLarghezza.Name = "cboLarghezza"
        Me.cboLarghezza.Size = New System.Drawing.Size(72, 21)
        Me.cboLarghezza.TabIndex = 415
        '
        'txtDPI
        '
        Me.txtDPI.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDPI.Enabled = False
        Me.txtDPI.Location = New System.Drawing.Point(201, 61)
        Me.txtDPI.MaxLength = 6
        Me.txtDPI.Name = "txtDPI"
        Me.txtDPI.Size = New System.Drawing.Size(63, 20)
        Me.txtDPI.TabIndex = 417
        '
        'chkMassimizza
        '
        Me.chkMassimizza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMassimizza.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMassimizza.Location = New System.Drawing.Point(8, 90)
        Me.chkMassimizza.Name = "chkMassimizza"
        Me.chkMassimizza.Size = New System.Drawing.Size(258, 48)
        Me.chkMassimizza.TabIndex = 418
        Me.chkMassimizza.Text = "chkMassimizza"
        Me.chkMassimizza.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMassimizza.UseVisualStyleBackColor = True
        '
        'chkKifu
        '
        Me.chkKifu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkKifu.Checked = True
        Me.chkKifu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkKifu.Location = New System.Drawing.Point(8, 44)
        Me.chkKifu.Name = "chkKifu"
        Me.chkKifu.Size = New System.Drawing.Size(185, 17)
        Me.chkKifu.TabIndex = 413
        Me.chkKifu.Text = "chkKifu"
        Me.chkKifu.UseVisualStyleBackColor = True
        '
        'txtLarghezza
        '
        Me.txtLarghezza.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLarghezza.Location = New System.Drawing.Point(8, 61)
        Me.txtLarghezza.MaxLength = 8
        Me.txtLarghezza.Name = "txtLarghezza"
        Me.txtLarghezza.Size = New System.Drawing.Size(112, 20)
        Me.txtLarghezza.TabIndex = 414
        '
        'lblDPI
        '
        Me.lblDPI.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDPI.AutoSize = True
        Me.lblDPI.Enabled = False
        Me.lblDPI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblDPI.Location = New System.Drawing.Point(198, 45)
        Me.lblDPI.Name = "lblDPI"
        Me.lblDPI.Size = New System.Drawing.Size(35, 13)
        Me.lblDPI.TabIndex = 416
        Me.lblDPI.Text = "lblDPI"
        '
        'fraLingua
        '
        Me.fraLingua.Controls.Add(Me.optKO)
        Me.fraLingua.Controls.Add(Me.optIT)
        Me.fraLingua.Controls.Add(Me.optEN)
        Me.fraLingua.Location = New System.Drawing.Point(-3, 9)
        Me.fraLingua.Name = "fraLingua"
        Me.fraLingua.Size = New System.Drawing.Size(140, 91)
        Me.fraLingua.TabIndex = 400
        Me.fraLingua.TabStop = False
        Me.fraLingua.Text = "fraLingua"
        '
        'optKO
        '
        Me.optKO.AutoSize = True
        Me.optKO.Enabled = False
        Me.optKO.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optKO.ImageKey = "FlagKO.png"
        Me.optKO.ImageList = Me.imlIcone
        Me.optKO.Location = New System.Drawing.Point(8, 65)
        Me.optKO.Name = "optKO"
        Me.optKO.Size = New System.Drawing.Size(74, 17)
        Me.optKO.TabIndex = 403
        Me.optKO.TabStop = True
        Me.optKO.Text = "한국어"
        Me.optKO.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optKO.UseVisualStyleBackColor = True
        '
        'imlIcone
        '
        Me.imlIcone.ImageStream = CType(resources.GetObject("imlIcone.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlIcone.TransparentColor = System.Drawing.Color.Transparent
        Me.imlIcone.Images.SetKeyName(0, "BroadcastOFF.png")
        Me.imlIcone.Images.SetKeyName(1, "BroadcastON.png")
        Me.imlIcone.Images.SetKeyName(2, "Cancel.png")
        Me.imlIcone.Images.SetKeyName(3, "Delete.png")
        Me.imlIcone.Images.SetKeyName(4, "DeleteWarning.png")
        Me.imlIcone.Images.SetKeyName(5, "FlagEN.png")
        Me.imlIcone.Images.SetKeyName(6, "FlagIT.png")
        Me.imlIcone.Images.SetKeyName(7, "FlagKO.png")
        Me.imlIcone.Images.SetKeyName(8, "lblGrigliaBlack.png")
        Me.imlIcone.Images.SetKeyName(9, "lblGrigliaGreen.png")
        Me.imlIcone.Images.SetKeyName(10, "lblGrigliaRed.png")
        Me.imlIcone.Images.SetKeyName(11, "lblGrigliaYellow.png")
        Me.imlIcone.Images.SetKeyName(12, "lblIngrandimentoBlu+.png")
        Me.imlIcone.Images.SetKeyName(13, "lblIngrandimentoBlu-.png")
        Me.imlIcone.Images.SetKeyName(14, "lblIngrandimentoNero+.png")
        Me.imlIcone.Images.SetKeyName(15, "lblIngrandimentoNero-.png")
        Me.imlIcone.Images.SetKeyName(16, "Move.png")
        Me.imlIcone.Images.SetKeyName(17, "NotOK.png")
        Me.imlIcone.Images.SetKeyName(18, "OK.png")
        Me.imlIcone.Images.SetKeyName(19, "Swap.png")
        '
        'optIT
        '
        Me.optIT.AutoSize = True
        Me.optIT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optIT.ImageKey = "FlagIT.png"
        Me.optIT.ImageList = Me.imlIcone
        Me.optIT.Location = New System.Drawing.Point(8, 43)
        Me.optIT.Name = "optIT"
        Me.optIT.Size = New System.Drawing.Size(75, 17)
        Me.optIT.TabIndex = 402
        Me.optIT.TabStop = True
        Me.optIT.Text = "Italiano"
        Me.optIT.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optIT.UseVisualStyleBackColor = True
        '
        'optEN
        '
        Me.optEN.AutoSize = True
        Me.optEN.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.optEN.ImageKey = "FlagEN.png"
        Me.optEN.ImageList = Me.imlIcone
        Me.optEN.Location = New System.Drawing.Point(8, 21)
        Me.optEN.Name = "optEN"
        Me.optEN.Size = New System.Drawing.Size(75, 17)
        Me.optEN.TabIndex = 401
        Me.optEN.TabStop = True
        Me.optEN.Text = "English"
        Me.optEN.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.optEN.UseVisualStyleBackColor = True
        '
        'fraVisualizzazione
        '
        Me.fraVisualizzazione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVisualizzazione.Controls.Add(Me.cboRotazione)
        Me.fraVisualizzazione.Controls.Add(Me.chkTooltips)
        Me.fraVisualizzazione.Controls.Add(Me.chkDecorazioni)
        Me.fraVisualizzazione.Controls.Add(Me.chkRettifica)
        Me.fraVisualizzazione.Controls.Add(Me.chkMostraFotogramma)
        Me.fraVisualizzazione.Location = New System.Drawing.Point(153, 9)
        Me.fraVisualizzazione.Name = "fraVisualizzazione"
        Me.fraVisualizzazione.Size = New System.Drawing.Size(375, 146)
        Me.fraVisualizzazione.TabIndex = 405
        Me.fraVisualizzazione.TabStop = False
        Me.fraVisualizzazione.Text = "fraVisualizzazione"
        '
        'cboRotazione
        '
        Me.cboRotazione.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRotazione.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRotazione.FormattingEnabled = True
        Me.cboRotazione.Location = New System.Drawing.Point(8, 106)
        Me.cboRotazione.Name = "cboRotazione"
        Me.cboRotazione.Size = New System.Drawing.Size(359, 21)
        Me.cboRotazione.TabIndex = 410
        '
        'chkTooltips
        '
        Me.chkTooltips.AutoSize = True
        Me.chkTooltips.Checked = True
        Me.chkTooltips.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTooltips.Location = New System.Drawing.Point(8, 22)
        Me.chkTooltips.Name = "chkTooltips"
        Me.chkTooltips.Size = New System.Drawing.Size(81, 17)
        Me.chkTooltips.TabIndex = 406
        Me.chkTooltips.Text = "chkTooltips"
        Me.chkTooltips.UseVisualStyleBackColor = True
        '
        'chkDecorazioni
        '
        Me.chkDecorazioni.AutoSize = True
        Me.chkDecorazioni.Checked = True
        Me.chkDecorazioni.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDecorazioni.Location = New System.Drawing.Point(26, 59)
        Me.chkDecorazioni.Name = "chkDecorazioni"
        Me.chkDecorazioni.Size = New System.Drawing.Size(100, 17)
        Me.chkDecorazioni.TabIndex = 408
        Me.chkDecorazioni.Text = "chkDecorazioni"
        Me.chkDecorazioni.UseVisualStyleBackColor = True
        '
        'chkRettifica
        '
        Me.chkRettifica.AutoSize = True
        Me.chkRettifica.Location = New System.Drawing.Point(8, 82)
        Me.chkRettifica.Name = "chkRettifica"
        Me.chkRettifica.Size = New System.Drawing.Size(83, 17)
        Me.chkRettifica.TabIndex = 409
        Me.chkRettifica.Tag = "False"
        Me.chkRettifica.Text = "chkRettifica"
        Me.chkRettifica.UseVisualStyleBackColor = True
        '
        'chkMostraFotogramma
        '
        Me.chkMostraFotogramma.AutoSize = True
        Me.chkMostraFotogramma.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkMostraFotogramma.Checked = True
        Me.chkMostraFotogramma.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMostraFotogramma.Location = New System.Drawing.Point(8, 44)
        Me.chkMostraFotogramma.Name = "chkMostraFotogramma"
        Me.chkMostraFotogramma.Size = New System.Drawing.Size(134, 17)
        Me.chkMostraFotogramma.TabIndex = 407
        Me.chkMostraFotogramma.Text = "chkMostraFotogramma"
        Me.chkMostraFotogramma.UseVisualStyleBackColor = True
        '
        'tabAvanzate
        '
        Me.tabAvanzate.Controls.Add(Me.cboFPS)
        Me.tabAvanzate.Controls.Add(Me.lblFPS)
        Me.tabAvanzate.Controls.Add(Me.chkUSM)
        Me.tabAvanzate.Controls.Add(Me.cmdPunteggio)
        Me.tabAvanzate.Controls.Add(Me.cmdSaveVK)
        Me.tabAvanzate.Controls.Add(Me.chkDisableTracking)
        Me.tabAvanzate.Controls.Add(Me.fraUSM)
        Me.tabAvanzate.Location = New System.Drawing.Point(4, 22)
        Me.tabAvanzate.Name = "tabAvanzate"
        Me.tabAvanzate.Size = New System.Drawing.Size(815, 142)
        Me.tabAvanzate.TabIndex = 5
        Me.tabAvanzate.Text = "tabAvanzate"
        Me.tabAvanzate.UseVisualStyleBackColor = True
        '
        'cboFPS
        '
        Me.cboFPS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFPS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFPS.DropDownWidth = 216
        Me.cboFPS.FormattingEnabled = True
        Me.cboFPS.Location = New System.Drawing.Point(454, 55)
        Me.cboFPS.Name = "cboFPS"
        Me.cboFPS.Size = New System.Drawing.Size(111, 21)
        Me.cboFPS.TabIndex = 502
        '
        'lblFPS
        '
        Me.lblFPS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFPS.AutoSize = True
        Me.lblFPS.Location = New System.Drawing.Point(416, 59)
        Me.lblFPS.Name = "lblFPS"
        Me.lblFPS.Size = New System.Drawing.Size(37, 13)
        Me.lblFPS.TabIndex = 503
        Me.lblFPS.Text = "lblFPS"
        '
        'chkUSM
        '
        Me.chkUSM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUSM.BackColor = System.Drawing.SystemColors.Control
        Me.chkUSM.Location = New System.Drawing.Point(416, 117)
        Me.chkUSM.Name = "chkUSM"
        Me.chkUSM.Padding = New System.Windows.Forms.Padding(3, 1, 0, 0)
        Me.chkUSM.Size = New System.Drawing.Size(165, 19)
        Me.chkUSM.TabIndex = 505
        Me.chkUSM.Text = "chkUSM"
        Me.chkUSM.UseVisualStyleBackColor = False
        '
        'cmdPunteggio
        '
        Me.cmdPunteggio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPunteggio.Enabled = False
        Me.cmdPunteggio.Location = New System.Drawing.Point(4, 6)
        Me.cmdPunteggio.Name = "cmdPunteggio"
        Me.cmdPunteggio.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.cmdPunteggio.Size = New System.Drawing.Size(400, 131)
        Me.cmdPunteggio.TabIndex = 500
        Me.cmdPunteggio.Text = "cmdPunteggio"
        Me.cmdPunteggio.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPunteggio.UseVisualStyleBackColor = True
        '
        'cmdSaveVK
        '
        Me.cmdSaveVK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveVK.Enabled = False
        Me.cmdSaveVK.Location = New System.Drawing.Point(418, 6)
        Me.cmdSaveVK.Name = "cmdSaveVK"
        Me.cmdSaveVK.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.cmdSaveVK.Size = New System.Drawing.Size(148, 40)
        Me.cmdSaveVK.TabIndex = 501
        Me.cmdSaveVK.Text = "cmdSaveVK"
        Me.cmdSaveVK.UseVisualStyleBackColor = True
        '
        'chkDisableTracking
        '
        Me.chkDisableTracking.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDisableTracking.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkDisableTracking.Location = New System.Drawing.Point(419, 83)
        Me.chkDisableTracking.Name = "chkDisableTracking"
        Me.chkDisableTracking.Size = New System.Drawing.Size(146, 37)
        Me.chkDisableTracking.TabIndex = 504
        Me.chkDisableTracking.Text = "chkDisableTracking"
        Me.chkDisableTracking.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkDisableTracking.UseVisualStyleBackColor = True
        '
        'fraUSM
        '
        Me.fraUSM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraUSM.BackColor = System.Drawing.SystemColors.Control
        Me.fraUSM.Controls.Add(Me.txtSoglia)
        Me.fraUSM.Controls.Add(Me.txtRaggio)
        Me.fraUSM.Controls.Add(Me.txtFattore)
        Me.fraUSM.Controls.Add(Me.trbSoglia)
        Me.fraUSM.Controls.Add(Me.lblSoglia)
        Me.fraUSM.Controls.Add(Me.trbRaggio)
        Me.fraUSM.Controls.Add(Me.lblRaggio)
        Me.fraUSM.Controls.Add(Me.trbFattore)
        Me.fraUSM.Controls.Add(Me.lblFattore)
        Me.fraUSM.Enabled = False
        Me.fraUSM.Location = New System.Drawing.Point(581, 7)
        Me.fraUSM.Name = "fraUSM"
        Me.fraUSM.Size = New System.Drawing.Size(227, 129)
        Me.fraUSM.TabIndex = 506
        '
        'txtSoglia
        '
        Me.txtSoglia.Location = New System.Drawing.Point(4, 109)
        Me.txtSoglia.MaxLength = 8
        Me.txtSoglia.Name = "txtSoglia"
        Me.txtSoglia.Size = New System.Drawing.Size(72, 20)
        Me.txtSoglia.TabIndex = 514
        '
        'txtRaggio
        '
        Me.txtRaggio.Location = New System.Drawing.Point(4, 63)
        Me.txtRaggio.MaxLength = 8
        Me.txtRaggio.Name = "txtRaggio"
        Me.txtRaggio.Size = New System.Drawing.Size(72, 20)
        Me.txtRaggio.TabIndex = 511
        '
        'txtFattore
        '
        Me.txtFattore.Location = New System.Drawing.Point(4, 18)
        Me.txtFattore.MaxLength = 8
        Me.txtFattore.Name = "txtFattore"
        Me.txtFattore.Size = New System.Drawing.Size(72, 20)
        Me.txtFattore.TabIndex = 508
        '
        'trbSoglia
        '
        Me.trbSoglia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbSoglia.AutoSize = False
        Me.trbSoglia.BackColor = System.Drawing.SystemColors.Control
        Me.trbSoglia.Location = New System.Drawing.Point(76, 107)
        Me.trbSoglia.Maximum = 145
        Me.trbSoglia.Name = "trbSoglia"
        Me.trbSoglia.Size = New System.Drawing.Size(155, 24)
        Me.trbSoglia.TabIndex = 515
        Me.trbSoglia.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblSoglia
        '
        Me.lblSoglia.AutoSize = True
        Me.lblSoglia.Location = New System.Drawing.Point(1, 93)
        Me.lblSoglia.Name = "lblSoglia"
        Me.lblSoglia.Size = New System.Drawing.Size(46, 13)
        Me.lblSoglia.TabIndex = 513
        Me.lblSoglia.Text = "lblSoglia"
        '
        'trbRaggio
        '
        Me.trbRaggio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbRaggio.AutoSize = False
        Me.trbRaggio.BackColor = System.Drawing.SystemColors.Control
        Me.trbRaggio.Location = New System.Drawing.Point(76, 61)
        Me.trbRaggio.Maximum = 145
        Me.trbRaggio.Name = "trbRaggio"
        Me.trbRaggio.Size = New System.Drawing.Size(155, 24)
        Me.trbRaggio.TabIndex = 512
        Me.trbRaggio.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblRaggio
        '
        Me.lblRaggio.AutoSize = True
        Me.lblRaggio.Location = New System.Drawing.Point(1, 47)
        Me.lblRaggio.Name = "lblRaggio"
        Me.lblRaggio.Size = New System.Drawing.Size(51, 13)
        Me.lblRaggio.TabIndex = 510
        Me.lblRaggio.Text = "lblRaggio"
        '
        'trbFattore
        '
        Me.trbFattore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trbFattore.AutoSize = False
        Me.trbFattore.BackColor = System.Drawing.SystemColors.Control
        Me.trbFattore.Location = New System.Drawing.Point(76, 16)
        Me.trbFattore.Maximum = 145
        Me.trbFattore.Name = "trbFattore"
        Me.trbFattore.Size = New System.Drawing.Size(155, 24)
        Me.trbFattore.TabIndex = 509
        Me.trbFattore.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblFattore
        '
        Me.lblFattore.AutoSize = True
        Me.lblFattore.Location = New System.Drawing.Point(1, 2)
        Me.lblFattore.Name = "lblFattore"
        Me.lblFattore.Size = New System.Drawing.Size(50, 13)
        Me.lblFattore.TabIndex = 507
        Me.lblFattore.Text = "lblFattore"
        '
        'fraComandi
        '
        Me.fraComandi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraComandi.Controls.Add(Me.cmdCreate)
        Me.fraComandi.Controls.Add(Me.cmdExit)
        Me.fraComandi.Controls.Add(Me.cmdInfo)
        Me.fraComandi.Location = New System.Drawing.Point(891, 433)
        Me.fraComandi.Name = "fraComandi"
        Me.fraComandi.Size = New System.Drawing.Size(101, 91)
        Me.fraComandi.TabIndex = 14
        Me.fraComandi.TabStop = False
        '
        'cmdCreate
        '
        Me.cmdCreate.Enabled = False
        Me.cmdCreate.Image = CType(resources.GetObject("cmdCreate.Image"), System.Drawing.Image)
        Me.cmdCreate.Location = New System.Drawing.Point(62, 5)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(40, 40)
        Me.cmdCreate.TabIndex = 16
        Me.cmdCreate.UseVisualStyleBackColor = True
        '
        'picIcona
        '
        Me.picIcona.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picIcona.ErrorImage = Nothing
        Me.picIcona.InitialImage = CType(resources.GetObject("picIcona.InitialImage"), System.Drawing.Image)
        Me.picIcona.Location = New System.Drawing.Point(721, 343)
        Me.picIcona.MaximumSize = New System.Drawing.Size(296, 296)
        Me.picIcona.MinimumSize = New System.Drawing.Size(16, 16)
        Me.picIcona.Name = "picIcona"
        Me.picIcona.Size = New System.Drawing.Size(16, 16)
        Me.picIcona.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcona.TabIndex = 50
        Me.picIcona.TabStop = False
        Me.picIcona.Visible = False
        '
        'cmdPosizioneNero
        '
        Me.cmdPosizioneNero.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdPosizioneNero.ForeColor = System.Drawing.Color.Black
        Me.cmdPosizioneNero.Location = New System.Drawing.Point(200, -1)
        Me.cmdPosizioneNero.Name = "cmdPosizioneNero"
        Me.cmdPosizioneNero.Size = New System.Drawing.Size(168, 105)
        Me.cmdPosizioneNero.TabIndex = 2
        Me.cmdPosizioneNero.Text = "cmdPosizioneNero"
        Me.cmdPosizioneNero.UseVisualStyleBackColor = False
        Me.cmdPosizioneNero.Visible = False
        '
        'fraFrame
        '
        Me.fraFrame.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFrame.Controls.Add(Me.cmdAvviso)
        Me.fraFrame.Controls.Add(Me.cmdScoreOK)
        Me.fraFrame.Controls.Add(Me.picEquazione)
        Me.fraFrame.Controls.Add(Me.picFrame)
        Me.fraFrame.Location = New System.Drawing.Point(-1, -7)
        Me.fraFrame.Name = "fraFrame"
        Me.fraFrame.Size = New System.Drawing.Size(569, 350)
        Me.fraFrame.TabIndex = 0
        Me.fraFrame.TabStop = False
        Me.fraFrame.Tag = "0"
        '
        'cmdAvviso
        '
        Me.cmdAvviso.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdAvviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAvviso.ForeColor = System.Drawing.Color.Black
        Me.cmdAvviso.Location = New System.Drawing.Point(120, 75)
        Me.cmdAvviso.Name = "cmdAvviso"
        Me.cmdAvviso.Size = New System.Drawing.Size(328, 205)
        Me.cmdAvviso.TabIndex = 4
        Me.cmdAvviso.Text = "cmdAvviso"
        Me.cmdAvviso.UseVisualStyleBackColor = False
        Me.cmdAvviso.Visible = False
        '
        'cmdScoreOK
        '
        Me.cmdScoreOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScoreOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdScoreOK.Enabled = False
        Me.cmdScoreOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScoreOK.ForeColor = System.Drawing.Color.Black
        Me.cmdScoreOK.Location = New System.Drawing.Point(0, 309)
        Me.cmdScoreOK.Name = "cmdScoreOK"
        Me.cmdScoreOK.Size = New System.Drawing.Size(570, 42)
        Me.cmdScoreOK.TabIndex = 3
        Me.cmdScoreOK.Text = "cmdScoreOK"
        Me.cmdScoreOK.UseVisualStyleBackColor = False
        Me.cmdScoreOK.Visible = False
        '
        'picEquazione
        '
        Me.picEquazione.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picEquazione.ErrorImage = Nothing
        Me.picEquazione.InitialImage = Nothing
        Me.picEquazione.Location = New System.Drawing.Point(94, 126)
        Me.picEquazione.Name = "picEquazione"
        Me.picEquazione.Size = New System.Drawing.Size(382, 104)
        Me.picEquazione.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picEquazione.TabIndex = 88
        Me.picEquazione.TabStop = False
        '
        'fraFlusso
        '
        Me.fraFlusso.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFlusso.Controls.Add(Me.cmdGriglia)
        Me.fraFlusso.Controls.Add(Me.cmdElabora)
        Me.fraFlusso.Controls.Add(Me.cmdArresta)
        Me.fraFlusso.Location = New System.Drawing.Point(819, 370)
        Me.fraFlusso.Name = "fraFlusso"
        Me.fraFlusso.Size = New System.Drawing.Size(56, 153)
        Me.fraFlusso.TabIndex = 18
        Me.fraFlusso.TabStop = False
        '
        'cmdGriglia
        '
        Me.cmdGriglia.Enabled = False
        Me.cmdGriglia.Image = CType(resources.GetObject("cmdGriglia.Image"), System.Drawing.Image)
        Me.cmdGriglia.Location = New System.Drawing.Point(8, 60)
        Me.cmdGriglia.Name = "cmdGriglia"
        Me.cmdGriglia.Size = New System.Drawing.Size(40, 39)
        Me.cmdGriglia.TabIndex = 20
        Me.cmdGriglia.UseVisualStyleBackColor = True
        '
        'lblToolTip
        '
        Me.lblToolTip.AutoSize = True
        Me.lblToolTip.BackColor = System.Drawing.SystemColors.Info
        Me.lblToolTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblToolTip.ForeColor = System.Drawing.SystemColors.InfoText
        Me.lblToolTip.Location = New System.Drawing.Point(0, 42)
        Me.lblToolTip.Name = "lblToolTip"
        Me.lblToolTip.Padding = New System.Windows.Forms.Padding(6, 3, 6, 3)
        Me.lblToolTip.Size = New System.Drawing.Size(67, 21)
        Me.lblToolTip.TabIndex = 4
        Me.lblToolTip.Text = "lblToolTip"
        Me.lblToolTip.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblToolTip.Visible = False
        '
        'tmrArresta
        '
        Me.tmrArresta.Interval = 400
        '
        'tmrHover
        '
        Me.tmrHover.Interval = 64
        '
        'cmdConfermaGriglia
        '
        Me.cmdConfermaGriglia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdConfermaGriglia.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdConfermaGriglia.ForeColor = System.Drawing.Color.Black
        Me.cmdConfermaGriglia.Location = New System.Drawing.Point(-1, -1)
        Me.cmdConfermaGriglia.Name = "cmdConfermaGriglia"
        Me.cmdConfermaGriglia.Size = New System.Drawing.Size(570, 42)
        Me.cmdConfermaGriglia.TabIndex = 1
        Me.cmdConfermaGriglia.Text = "cmdConfermaGriglia"
        Me.cmdConfermaGriglia.UseVisualStyleBackColor = False
        Me.cmdConfermaGriglia.Visible = False
        '
        'tmrVideo
        '
        Me.tmrVideo.Interval = 1
        Me.tmrVideo.Tag = "False"
        '
        'dlgFolder
        '
        Me.dlgFolder.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'cmdScambiaPietre
        '
        Me.cmdScambiaPietre.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScambiaPietre.Enabled = False
        Me.cmdScambiaPietre.Image = CType(resources.GetObject("cmdScambiaPietre.Image"), System.Drawing.Image)
        Me.cmdScambiaPietre.Location = New System.Drawing.Point(890, 399)
        Me.cmdScambiaPietre.Name = "cmdScambiaPietre"
        Me.cmdScambiaPietre.Size = New System.Drawing.Size(120, 25)
        Me.cmdScambiaPietre.TabIndex = 13
        Me.cmdScambiaPietre.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdScambiaPietre.UseVisualStyleBackColor = True
        '
        'bgwSalvaFrame
        '
        Me.bgwSalvaFrame.WorkerSupportsCancellation = True
        '
        'bgwGrigliaAsincrona
        '
        Me.bgwGrigliaAsincrona.WorkerSupportsCancellation = True
        '
        'bgwSuperFunzione
        '
        Me.bgwSuperFunzione.WorkerSupportsCancellation = True
        '
        'tmrVKTV
        '
        Me.tmrVKTV.Interval = 4000
        '
        'tmrOGSChat
        '
        Me.tmrOGSChat.Interval = 11000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1008, 561)
        Me.Controls.Add(Me.cmdConfermaGriglia)
        Me.Controls.Add(Me.lblToolTip)
        Me.Controls.Add(Me.cmdPosizioneNero)
        Me.Controls.Add(Me.fraFrame)
        Me.Controls.Add(Me.lstMosse)
        Me.Controls.Add(Me.cmdScambiaPietre)
        Me.Controls.Add(Me.fraFlusso)
        Me.Controls.Add(Me.picIcona)
        Me.Controls.Add(Me.cmdTogli)
        Me.Controls.Add(Me.cmdAggiungi)
        Me.Controls.Add(Me.stsStatus)
        Me.Controls.Add(Me.fraComandi)
        Me.Controls.Add(Me.fraPartita)
        Me.Controls.Add(Me.tabContenitore)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(956, 582)
        Me.Name = "frmMain"
        Me.Text = "VideoKifu by Paolo Rossi & Luca Verdi"
        CType(Me.picFrame, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraInformazioni.ResumeLayout(False)
        Me.fraInformazioni.PerformLayout()
        Me.fraPartita.ResumeLayout(False)
        CType(Me.trbMosse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picStones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstMosse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stsStatus.ResumeLayout(False)
        Me.stsStatus.PerformLayout()
        Me.tabContenitore.ResumeLayout(False)
        Me.tabVideo.ResumeLayout(False)
        Me.tabVideo.PerformLayout()
        Me.tabInformazioni.ResumeLayout(False)
        Me.tabOpzioni.ResumeLayout(False)
        Me.fraVariEventuali.ResumeLayout(False)
        Me.fraVariEventuali.PerformLayout()
        Me.fraLingua.ResumeLayout(False)
        Me.fraLingua.PerformLayout()
        Me.fraVisualizzazione.ResumeLayout(False)
        Me.fraVisualizzazione.PerformLayout()
        Me.tabAvanzate.ResumeLayout(False)
        Me.tabAvanzate.PerformLayout()
        Me.fraUSM.ResumeLayout(False)
        Me.fraUSM.PerformLayout()
        CType(Me.trbSoglia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbRaggio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trbFattore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraComandi.ResumeLayout(False)
        CType(Me.picIcona, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraFrame.ResumeLayout(False)
        CType(Me.picEquazione, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraFlusso.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
