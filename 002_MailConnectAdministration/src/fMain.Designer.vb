Partial Class fMain
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NeuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ÖffnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SpeichernToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpeichernunterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.BeendenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachUpdateSuchenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutomatischNachUpdatesSuchenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.LizenzverwaltungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpracheToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeutschToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglischToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me._G1 = New System.Windows.Forms.GroupBox()
        Me.useSSPI = New System.Windows.Forms.CheckBox()
        Me._Credentials = New System.Windows.Forms.GroupBox()
        Me._Pass = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._User = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._UseWinAuth = New System.Windows.Forms.CheckBox()
        Me._DWPort = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me._DWServer = New System.Windows.Forms.TextBox()
        Me._DWOrg = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me._ButtonInstGapi = New System.Windows.Forms.Button()
        Me._ButtonSelectPath = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me._GapiPath = New System.Windows.Forms.TextBox()
        Me.G2 = New System.Windows.Forms.GroupBox()
        Me._DWSTMPNAME = New System.Windows.Forms.ComboBox()
        Me._CBXSTMP = New System.Windows.Forms.CheckBox()
        Me._DWWB = New System.Windows.Forms.ComboBox()
        Me._chkWB = New System.Windows.Forms.CheckBox()
        Me._btnDisconnect = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me._btnConnect = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me._DWDialog = New System.Windows.Forms.ComboBox()
        Me._DWFC = New System.Windows.Forms.ComboBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.G9 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me._fFixedOut = New System.Windows.Forms.TextBox()
        Me._fUseSQL = New System.Windows.Forms.CheckBox()
        Me._fnotSelektiv = New System.Windows.Forms.CheckBox()
        Me._sqlQuery = New System.Windows.Forms.TextBox()
        Me._sqlConnection = New System.Windows.Forms.TextBox()
        Me._btnEditConnection = New System.Windows.Forms.Button()
        Me._btnSQLTest = New System.Windows.Forms.Button()
        Me._sqlOnFocus = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me._sqlType = New System.Windows.Forms.ComboBox()
        Me._fNotEmpty = New System.Windows.Forms.CheckBox()
        Me._fInStoreMask = New System.Windows.Forms.CheckBox()
        Me._fReadOnly = New System.Windows.Forms.CheckBox()
        Me._fOnlySelectlist = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me._fMailPropTextSent = New System.Windows.Forms.ComboBox()
        Me._fFixed = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me._fMailPropTextRec = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me._fDWField = New System.Windows.Forms.ComboBox()
        Me._fLabel = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.G8 = New System.Windows.Forms.GroupBox()
        Me._btnFieldRemove = New System.Windows.Forms.Button()
        Me._btnDown = New System.Windows.Forms.Button()
        Me._btnUp = New System.Windows.Forms.Button()
        Me._lvFields = New System.Windows.Forms.ListBox()
        Me._btnFieldAdd = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.G10 = New System.Windows.Forms.GroupBox()
        Me._btnWCWizzard = New System.Windows.Forms.Button()
        Me._useWC = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me._WebCLientURL = New System.Windows.Forms.TextBox()
        Me.G6 = New System.Windows.Forms.GroupBox()
        Me._DeleteMail = New System.Windows.Forms.CheckBox()
        Me._MarkMailLabel = New System.Windows.Forms.Label()
        Me._MarkMail = New System.Windows.Forms.TextBox()
        Me._StripMail = New System.Windows.Forms.CheckBox()
        Me.G5 = New System.Windows.Forms.GroupBox()
        Me._MailAtEnd = New System.Windows.Forms.CheckBox()
        Me._robotStore = New System.Windows.Forms.CheckBox()
        Me._SkipSilent = New System.Windows.Forms.CheckBox()
        Me._SkipInternal = New System.Windows.Forms.CheckBox()
        Me._OkCloseOnly = New System.Windows.Forms.CheckBox()
        Me._PreventSelectElements = New System.Windows.Forms.CheckBox()
        Me._PreviewMail = New System.Windows.Forms.CheckBox()
        Me._StoreOnSend = New System.Windows.Forms.CheckBox()
        Me._CheckDouble = New System.Windows.Forms.CheckBox()
        Me._KeepValues = New System.Windows.Forms.CheckBox()
        Me.G4 = New System.Windows.Forms.GroupBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.minFileSize = New System.Windows.Forms.NumericUpDown()
        Me._seperateElements = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me._UseFilter = New System.Windows.Forms.CheckBox()
        Me._AttachmentFilter = New System.Windows.Forms.TextBox()
        Me._MailFormat = New System.Windows.Forms.ComboBox()
        Me._StoreMail = New System.Windows.Forms.CheckBox()
        Me._StoreAttachment = New System.Windows.Forms.CheckBox()
        Me.G3 = New System.Windows.Forms.GroupBox()
        Me._UseAdressbook = New System.Windows.Forms.CheckBox()
        Me._AddressbookPathLabel = New System.Windows.Forms.Label()
        Me._AddressbookPath = New System.Windows.Forms.TextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.G7 = New System.Windows.Forms.GroupBox()
        Me.chkSubs = New System.Windows.Forms.CheckBox()
        Me.chkNewMonitor = New System.Windows.Forms.CheckBox()
        Me._lvMonitoredFolders = New System.Windows.Forms.ListBox()
        Me._btnDeleteAllMonitored = New System.Windows.Forms.Button()
        Me._btnDeleteMonitored = New System.Windows.Forms.Button()
        Me._btnAddFolder = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me._txtFolderPath = New System.Windows.Forms.TextBox()
        Me._CheckFoldersOnStart = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me._DWSTMPID = New System.Windows.Forms.ComboBox()
        Me._DWWBGUID = New System.Windows.Forms.ComboBox()
        Me._DWDialogGUID = New System.Windows.Forms.ComboBox()
        Me._DWFCGUID = New System.Windows.Forms.ComboBox()
        Me._fMailPropValSent = New System.Windows.Forms.ComboBox()
        Me._fDWFieldType = New System.Windows.Forms.ComboBox()
        Me._fDWFieldDB = New System.Windows.Forms.ComboBox()
        Me._fMailPropValRec = New System.Windows.Forms.ComboBox()
        Me._btnSave = New System.Windows.Forms.Button()
        Me._btnSaveAs = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.UpdateController = New Kjs.AppLife.Update.Controller.UpdateController(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLicense = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusUpdate = New System.Windows.Forms.ToolStripStatusLabel()
        Me.G99 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me._fDWFieldLength = New System.Windows.Forms.ComboBox()
        Me._fDWFieldRegEx = New System.Windows.Forms.ComboBox()
        Me._fDWFieldRegExError = New System.Windows.Forms.ComboBox()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me._G1.SuspendLayout()
        Me._Credentials.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.G2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.G9.SuspendLayout()
        Me.G8.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.G10.SuspendLayout()
        Me.G6.SuspendLayout()
        Me.G5.SuspendLayout()
        Me.G4.SuspendLayout()
        CType(Me.minFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.G3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.G7.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.G99.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.ErrorProvider1.SetError(Me.MenuStrip1, resources.GetString("MenuStrip1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.MenuStrip1, CType(resources.GetObject("MenuStrip1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.MenuStrip1, CType(resources.GetObject("MenuStrip1.IconPadding"), Integer))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.UpdatesToolStripMenuItem, Me.SpracheToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.ToolTip1.SetToolTip(Me.MenuStrip1, resources.GetString("MenuStrip1.ToolTip"))
        '
        'DateiToolStripMenuItem
        '
        resources.ApplyResources(Me.DateiToolStripMenuItem, "DateiToolStripMenuItem")
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NeuToolStripMenuItem, Me.ÖffnenToolStripMenuItem, Me.toolStripSeparator, Me.SpeichernToolStripMenuItem1, Me.SpeichernunterToolStripMenuItem, Me.toolStripSeparator5, Me.BeendenToolStripMenuItem1})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        '
        'NeuToolStripMenuItem
        '
        resources.ApplyResources(Me.NeuToolStripMenuItem, "NeuToolStripMenuItem")
        Me.NeuToolStripMenuItem.Name = "NeuToolStripMenuItem"
        '
        'ÖffnenToolStripMenuItem
        '
        resources.ApplyResources(Me.ÖffnenToolStripMenuItem, "ÖffnenToolStripMenuItem")
        Me.ÖffnenToolStripMenuItem.Name = "ÖffnenToolStripMenuItem"
        '
        'toolStripSeparator
        '
        resources.ApplyResources(Me.toolStripSeparator, "toolStripSeparator")
        Me.toolStripSeparator.Name = "toolStripSeparator"
        '
        'SpeichernToolStripMenuItem1
        '
        resources.ApplyResources(Me.SpeichernToolStripMenuItem1, "SpeichernToolStripMenuItem1")
        Me.SpeichernToolStripMenuItem1.Name = "SpeichernToolStripMenuItem1"
        '
        'SpeichernunterToolStripMenuItem
        '
        resources.ApplyResources(Me.SpeichernunterToolStripMenuItem, "SpeichernunterToolStripMenuItem")
        Me.SpeichernunterToolStripMenuItem.Name = "SpeichernunterToolStripMenuItem"
        '
        'toolStripSeparator5
        '
        resources.ApplyResources(Me.toolStripSeparator5, "toolStripSeparator5")
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        '
        'BeendenToolStripMenuItem1
        '
        resources.ApplyResources(Me.BeendenToolStripMenuItem1, "BeendenToolStripMenuItem1")
        Me.BeendenToolStripMenuItem1.Name = "BeendenToolStripMenuItem1"
        '
        'UpdatesToolStripMenuItem
        '
        resources.ApplyResources(Me.UpdatesToolStripMenuItem, "UpdatesToolStripMenuItem")
        Me.UpdatesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NachUpdateSuchenToolStripMenuItem, Me.AutomatischNachUpdatesSuchenToolStripMenuItem, Me.ToolStripSeparator4, Me.LizenzverwaltungToolStripMenuItem})
        Me.UpdatesToolStripMenuItem.Name = "UpdatesToolStripMenuItem"
        '
        'NachUpdateSuchenToolStripMenuItem
        '
        resources.ApplyResources(Me.NachUpdateSuchenToolStripMenuItem, "NachUpdateSuchenToolStripMenuItem")
        Me.NachUpdateSuchenToolStripMenuItem.Image = My.Resources.Resources.AlignTableCellMiddleLeftJustHS
        Me.NachUpdateSuchenToolStripMenuItem.Name = "NachUpdateSuchenToolStripMenuItem"
        '
        'AutomatischNachUpdatesSuchenToolStripMenuItem
        '
        resources.ApplyResources(Me.AutomatischNachUpdatesSuchenToolStripMenuItem, "AutomatischNachUpdatesSuchenToolStripMenuItem")
        Me.AutomatischNachUpdatesSuchenToolStripMenuItem.CheckOnClick = True
        Me.AutomatischNachUpdatesSuchenToolStripMenuItem.Name = "AutomatischNachUpdatesSuchenToolStripMenuItem"
        '
        'ToolStripSeparator4
        '
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'LizenzverwaltungToolStripMenuItem
        '
        resources.ApplyResources(Me.LizenzverwaltungToolStripMenuItem, "LizenzverwaltungToolStripMenuItem")
        Me.LizenzverwaltungToolStripMenuItem.Image = My.Resources.Resources.ProtectFormHS
        Me.LizenzverwaltungToolStripMenuItem.Name = "LizenzverwaltungToolStripMenuItem"
        '
        'SpracheToolStripMenuItem
        '
        resources.ApplyResources(Me.SpracheToolStripMenuItem, "SpracheToolStripMenuItem")
        Me.SpracheToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeutschToolStripMenuItem, Me.EnglischToolStripMenuItem})
        Me.SpracheToolStripMenuItem.Name = "SpracheToolStripMenuItem"
        '
        'DeutschToolStripMenuItem
        '
        resources.ApplyResources(Me.DeutschToolStripMenuItem, "DeutschToolStripMenuItem")
        Me.DeutschToolStripMenuItem.CheckOnClick = True
        Me.DeutschToolStripMenuItem.Image = My.Resources.Resources.flag_icon_german
        Me.DeutschToolStripMenuItem.Name = "DeutschToolStripMenuItem"
        '
        'EnglischToolStripMenuItem
        '
        resources.ApplyResources(Me.EnglischToolStripMenuItem, "EnglischToolStripMenuItem")
        Me.EnglischToolStripMenuItem.CheckOnClick = True
        Me.EnglischToolStripMenuItem.Image = My.Resources.Resources.flag_icon_english
        Me.EnglischToolStripMenuItem.Name = "EnglischToolStripMenuItem"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.ErrorProvider1.SetError(Me.TabControl1, resources.GetString("TabControl1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.TabControl1, CType(resources.GetObject("TabControl1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.TabControl1, CType(resources.GetObject("TabControl1.IconPadding"), Integer))
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.ToolTip1.SetToolTip(Me.TabControl1, resources.GetString("TabControl1.ToolTip"))
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me._G1)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.G2)
        Me.TabPage1.Name = "TabPage1"
        Me.ToolTip1.SetToolTip(Me.TabPage1, resources.GetString("TabPage1.ToolTip"))
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        '_G1
        '
        resources.ApplyResources(Me._G1, "_G1")
        Me._G1.Controls.Add(Me.useSSPI)
        Me._G1.Controls.Add(Me._Credentials)
        Me._G1.Controls.Add(Me._UseWinAuth)
        Me._G1.Controls.Add(Me._DWPort)
        Me._G1.Controls.Add(Me.Label6)
        Me._G1.Controls.Add(Me.Label5)
        Me._G1.Controls.Add(Me.Label4)
        Me._G1.Controls.Add(Me._DWServer)
        Me._G1.Controls.Add(Me._DWOrg)
        Me.ErrorProvider1.SetError(Me._G1, resources.GetString("_G1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._G1, CType(resources.GetObject("_G1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._G1, CType(resources.GetObject("_G1.IconPadding"), Integer))
        Me._G1.Name = "_G1"
        Me._G1.TabStop = False
        Me.ToolTip1.SetToolTip(Me._G1, resources.GetString("_G1.ToolTip"))
        '
        'useSSPI
        '
        resources.ApplyResources(Me.useSSPI, "useSSPI")
        Me.ErrorProvider1.SetError(Me.useSSPI, resources.GetString("useSSPI.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.useSSPI, CType(resources.GetObject("useSSPI.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.useSSPI, CType(resources.GetObject("useSSPI.IconPadding"), Integer))
        Me.useSSPI.Name = "useSSPI"
        Me.useSSPI.TabStop = False
        Me.ToolTip1.SetToolTip(Me.useSSPI, resources.GetString("useSSPI.ToolTip"))
        Me.useSSPI.UseVisualStyleBackColor = True
        '
        '_Credentials
        '
        resources.ApplyResources(Me._Credentials, "_Credentials")
        Me._Credentials.Controls.Add(Me._Pass)
        Me._Credentials.Controls.Add(Me.Label2)
        Me._Credentials.Controls.Add(Me._User)
        Me._Credentials.Controls.Add(Me.Label1)
        Me.ErrorProvider1.SetError(Me._Credentials, resources.GetString("_Credentials.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._Credentials, CType(resources.GetObject("_Credentials.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._Credentials, CType(resources.GetObject("_Credentials.IconPadding"), Integer))
        Me._Credentials.Name = "_Credentials"
        Me._Credentials.TabStop = False
        Me.ToolTip1.SetToolTip(Me._Credentials, resources.GetString("_Credentials.ToolTip"))
        '
        '_Pass
        '
        resources.ApplyResources(Me._Pass, "_Pass")
        Me.ErrorProvider1.SetError(Me._Pass, resources.GetString("_Pass.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._Pass, CType(resources.GetObject("_Pass.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._Pass, CType(resources.GetObject("_Pass.IconPadding"), Integer))
        Me._Pass.Name = "_Pass"
        Me.ToolTip1.SetToolTip(Me._Pass, resources.GetString("_Pass.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.ErrorProvider1.SetError(Me.Label2, resources.GetString("Label2.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label2, CType(resources.GetObject("Label2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label2, CType(resources.GetObject("Label2.IconPadding"), Integer))
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        '_User
        '
        resources.ApplyResources(Me._User, "_User")
        Me.ErrorProvider1.SetError(Me._User, resources.GetString("_User.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._User, CType(resources.GetObject("_User.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._User, CType(resources.GetObject("_User.IconPadding"), Integer))
        Me._User.Name = "_User"
        Me.ToolTip1.SetToolTip(Me._User, resources.GetString("_User.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.ErrorProvider1.SetError(Me.Label1, resources.GetString("Label1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label1, CType(resources.GetObject("Label1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label1, CType(resources.GetObject("Label1.IconPadding"), Integer))
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        '_UseWinAuth
        '
        resources.ApplyResources(Me._UseWinAuth, "_UseWinAuth")
        Me._UseWinAuth.Checked = True
        Me._UseWinAuth.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ErrorProvider1.SetError(Me._UseWinAuth, resources.GetString("_UseWinAuth.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._UseWinAuth, CType(resources.GetObject("_UseWinAuth.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._UseWinAuth, CType(resources.GetObject("_UseWinAuth.IconPadding"), Integer))
        Me._UseWinAuth.Name = "_UseWinAuth"
        Me.ToolTip1.SetToolTip(Me._UseWinAuth, resources.GetString("_UseWinAuth.ToolTip"))
        Me._UseWinAuth.UseVisualStyleBackColor = True
        '
        '_DWPort
        '
        resources.ApplyResources(Me._DWPort, "_DWPort")
        Me.ErrorProvider1.SetError(Me._DWPort, resources.GetString("_DWPort.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._DWPort, CType(resources.GetObject("_DWPort.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWPort, CType(resources.GetObject("_DWPort.IconPadding"), Integer))
        Me._DWPort.Name = "_DWPort"
        Me.ToolTip1.SetToolTip(Me._DWPort, resources.GetString("_DWPort.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.ErrorProvider1.SetError(Me.Label6, resources.GetString("Label6.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label6, CType(resources.GetObject("Label6.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label6, CType(resources.GetObject("Label6.IconPadding"), Integer))
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.ErrorProvider1.SetError(Me.Label5, resources.GetString("Label5.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label5, CType(resources.GetObject("Label5.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label5, CType(resources.GetObject("Label5.IconPadding"), Integer))
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.ErrorProvider1.SetError(Me.Label4, resources.GetString("Label4.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label4, CType(resources.GetObject("Label4.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label4, CType(resources.GetObject("Label4.IconPadding"), Integer))
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        '_DWServer
        '
        resources.ApplyResources(Me._DWServer, "_DWServer")
        Me.ErrorProvider1.SetError(Me._DWServer, resources.GetString("_DWServer.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._DWServer, CType(resources.GetObject("_DWServer.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWServer, CType(resources.GetObject("_DWServer.IconPadding"), Integer))
        Me._DWServer.Name = "_DWServer"
        Me.ToolTip1.SetToolTip(Me._DWServer, resources.GetString("_DWServer.ToolTip"))
        '
        '_DWOrg
        '
        resources.ApplyResources(Me._DWOrg, "_DWOrg")
        Me.ErrorProvider1.SetError(Me._DWOrg, resources.GetString("_DWOrg.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._DWOrg, CType(resources.GetObject("_DWOrg.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWOrg, CType(resources.GetObject("_DWOrg.IconPadding"), Integer))
        Me._DWOrg.Name = "_DWOrg"
        Me.ToolTip1.SetToolTip(Me._DWOrg, resources.GetString("_DWOrg.ToolTip"))
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me._ButtonInstGapi)
        Me.GroupBox1.Controls.Add(Me._ButtonSelectPath)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me._GapiPath)
        Me.ErrorProvider1.SetError(Me.GroupBox1, resources.GetString("GroupBox1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.GroupBox1, CType(resources.GetObject("GroupBox1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.GroupBox1, CType(resources.GetObject("GroupBox1.IconPadding"), Integer))
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        '_ButtonInstGapi
        '
        resources.ApplyResources(Me._ButtonInstGapi, "_ButtonInstGapi")
        Me.ErrorProvider1.SetError(Me._ButtonInstGapi, resources.GetString("_ButtonInstGapi.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._ButtonInstGapi, CType(resources.GetObject("_ButtonInstGapi.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._ButtonInstGapi, CType(resources.GetObject("_ButtonInstGapi.IconPadding"), Integer))
        Me._ButtonInstGapi.Name = "_ButtonInstGapi"
        Me.ToolTip1.SetToolTip(Me._ButtonInstGapi, resources.GetString("_ButtonInstGapi.ToolTip"))
        Me._ButtonInstGapi.UseVisualStyleBackColor = True
        '
        '_ButtonSelectPath
        '
        resources.ApplyResources(Me._ButtonSelectPath, "_ButtonSelectPath")
        Me.ErrorProvider1.SetError(Me._ButtonSelectPath, resources.GetString("_ButtonSelectPath.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._ButtonSelectPath, CType(resources.GetObject("_ButtonSelectPath.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._ButtonSelectPath, CType(resources.GetObject("_ButtonSelectPath.IconPadding"), Integer))
        Me._ButtonSelectPath.Image = My.Resources.Resources.openHS
        Me._ButtonSelectPath.Name = "_ButtonSelectPath"
        Me.ToolTip1.SetToolTip(Me._ButtonSelectPath, resources.GetString("_ButtonSelectPath.ToolTip"))
        Me._ButtonSelectPath.UseVisualStyleBackColor = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.ErrorProvider1.SetError(Me.Label22, resources.GetString("Label22.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label22, CType(resources.GetObject("Label22.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label22, CType(resources.GetObject("Label22.IconPadding"), Integer))
        Me.Label22.Name = "Label22"
        Me.ToolTip1.SetToolTip(Me.Label22, resources.GetString("Label22.ToolTip"))
        '
        '_GapiPath
        '
        resources.ApplyResources(Me._GapiPath, "_GapiPath")
        Me.ErrorProvider1.SetError(Me._GapiPath, resources.GetString("_GapiPath.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._GapiPath, CType(resources.GetObject("_GapiPath.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._GapiPath, CType(resources.GetObject("_GapiPath.IconPadding"), Integer))
        Me._GapiPath.Name = "_GapiPath"
        Me.ToolTip1.SetToolTip(Me._GapiPath, resources.GetString("_GapiPath.ToolTip"))
        '
        'G2
        '
        resources.ApplyResources(Me.G2, "G2")
        Me.G2.Controls.Add(Me._DWSTMPNAME)
        Me.G2.Controls.Add(Me._CBXSTMP)
        Me.G2.Controls.Add(Me._DWWB)
        Me.G2.Controls.Add(Me._chkWB)
        Me.G2.Controls.Add(Me._btnDisconnect)
        Me.G2.Controls.Add(Me.Label7)
        Me.G2.Controls.Add(Me._btnConnect)
        Me.G2.Controls.Add(Me.Label12)
        Me.G2.Controls.Add(Me.Label11)
        Me.G2.Controls.Add(Me._DWDialog)
        Me.G2.Controls.Add(Me._DWFC)
        Me.ErrorProvider1.SetError(Me.G2, resources.GetString("G2.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G2, CType(resources.GetObject("G2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G2, CType(resources.GetObject("G2.IconPadding"), Integer))
        Me.G2.Name = "G2"
        Me.G2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G2, resources.GetString("G2.ToolTip"))
        '
        '_DWSTMPNAME
        '
        resources.ApplyResources(Me._DWSTMPNAME, "_DWSTMPNAME")
        Me._DWSTMPNAME.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWSTMPNAME, resources.GetString("_DWSTMPNAME.Error"))
        Me._DWSTMPNAME.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWSTMPNAME, CType(resources.GetObject("_DWSTMPNAME.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWSTMPNAME, CType(resources.GetObject("_DWSTMPNAME.IconPadding"), Integer))
        Me._DWSTMPNAME.Name = "_DWSTMPNAME"
        Me.ToolTip1.SetToolTip(Me._DWSTMPNAME, resources.GetString("_DWSTMPNAME.ToolTip"))
        '
        '_CBXSTMP
        '
        resources.ApplyResources(Me._CBXSTMP, "_CBXSTMP")
        Me.ErrorProvider1.SetError(Me._CBXSTMP, resources.GetString("_CBXSTMP.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._CBXSTMP, CType(resources.GetObject("_CBXSTMP.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._CBXSTMP, CType(resources.GetObject("_CBXSTMP.IconPadding"), Integer))
        Me._CBXSTMP.Name = "_CBXSTMP"
        Me.ToolTip1.SetToolTip(Me._CBXSTMP, resources.GetString("_CBXSTMP.ToolTip"))
        Me._CBXSTMP.UseVisualStyleBackColor = True
        '
        '_DWWB
        '
        resources.ApplyResources(Me._DWWB, "_DWWB")
        Me._DWWB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWWB, resources.GetString("_DWWB.Error"))
        Me._DWWB.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWWB, CType(resources.GetObject("_DWWB.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWWB, CType(resources.GetObject("_DWWB.IconPadding"), Integer))
        Me._DWWB.Name = "_DWWB"
        Me.ToolTip1.SetToolTip(Me._DWWB, resources.GetString("_DWWB.ToolTip"))
        '
        '_chkWB
        '
        resources.ApplyResources(Me._chkWB, "_chkWB")
        Me.ErrorProvider1.SetError(Me._chkWB, resources.GetString("_chkWB.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._chkWB, CType(resources.GetObject("_chkWB.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._chkWB, CType(resources.GetObject("_chkWB.IconPadding"), Integer))
        Me._chkWB.Name = "_chkWB"
        Me.ToolTip1.SetToolTip(Me._chkWB, resources.GetString("_chkWB.ToolTip"))
        Me._chkWB.UseVisualStyleBackColor = True
        '
        '_btnDisconnect
        '
        resources.ApplyResources(Me._btnDisconnect, "_btnDisconnect")
        Me.ErrorProvider1.SetError(Me._btnDisconnect, resources.GetString("_btnDisconnect.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnDisconnect, CType(resources.GetObject("_btnDisconnect.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnDisconnect, CType(resources.GetObject("_btnDisconnect.IconPadding"), Integer))
        Me._btnDisconnect.Name = "_btnDisconnect"
        Me.ToolTip1.SetToolTip(Me._btnDisconnect, resources.GetString("_btnDisconnect.ToolTip"))
        Me._btnDisconnect.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.ErrorProvider1.SetError(Me.Label7, resources.GetString("Label7.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label7, CType(resources.GetObject("Label7.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label7, CType(resources.GetObject("Label7.IconPadding"), Integer))
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        '_btnConnect
        '
        resources.ApplyResources(Me._btnConnect, "_btnConnect")
        Me.ErrorProvider1.SetError(Me._btnConnect, resources.GetString("_btnConnect.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnConnect, CType(resources.GetObject("_btnConnect.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnConnect, CType(resources.GetObject("_btnConnect.IconPadding"), Integer))
        Me._btnConnect.Name = "_btnConnect"
        Me.ToolTip1.SetToolTip(Me._btnConnect, resources.GetString("_btnConnect.ToolTip"))
        Me._btnConnect.UseVisualStyleBackColor = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.ErrorProvider1.SetError(Me.Label12, resources.GetString("Label12.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label12, CType(resources.GetObject("Label12.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label12, CType(resources.GetObject("Label12.IconPadding"), Integer))
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.ErrorProvider1.SetError(Me.Label11, resources.GetString("Label11.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label11, CType(resources.GetObject("Label11.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label11, CType(resources.GetObject("Label11.IconPadding"), Integer))
        Me.Label11.Name = "Label11"
        Me.ToolTip1.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        '_DWDialog
        '
        resources.ApplyResources(Me._DWDialog, "_DWDialog")
        Me._DWDialog.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWDialog, resources.GetString("_DWDialog.Error"))
        Me._DWDialog.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWDialog, CType(resources.GetObject("_DWDialog.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWDialog, CType(resources.GetObject("_DWDialog.IconPadding"), Integer))
        Me._DWDialog.Name = "_DWDialog"
        Me.ToolTip1.SetToolTip(Me._DWDialog, resources.GetString("_DWDialog.ToolTip"))
        '
        '_DWFC
        '
        resources.ApplyResources(Me._DWFC, "_DWFC")
        Me._DWFC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWFC, resources.GetString("_DWFC.Error"))
        Me._DWFC.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWFC, CType(resources.GetObject("_DWFC.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWFC, CType(resources.GetObject("_DWFC.IconPadding"), Integer))
        Me._DWFC.Name = "_DWFC"
        Me.ToolTip1.SetToolTip(Me._DWFC, resources.GetString("_DWFC.ToolTip"))
        '
        'TabPage4
        '
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Controls.Add(Me.G9)
        Me.TabPage4.Controls.Add(Me.G8)
        Me.TabPage4.Name = "TabPage4"
        Me.ToolTip1.SetToolTip(Me.TabPage4, resources.GetString("TabPage4.ToolTip"))
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'G9
        '
        resources.ApplyResources(Me.G9, "G9")
        Me.G9.Controls.Add(Me.Label9)
        Me.G9.Controls.Add(Me._fFixedOut)
        Me.G9.Controls.Add(Me._fUseSQL)
        Me.G9.Controls.Add(Me._fnotSelektiv)
        Me.G9.Controls.Add(Me._sqlQuery)
        Me.G9.Controls.Add(Me._sqlConnection)
        Me.G9.Controls.Add(Me._btnEditConnection)
        Me.G9.Controls.Add(Me._btnSQLTest)
        Me.G9.Controls.Add(Me._sqlOnFocus)
        Me.G9.Controls.Add(Me.Label21)
        Me.G9.Controls.Add(Me.Label20)
        Me.G9.Controls.Add(Me.Label19)
        Me.G9.Controls.Add(Me._sqlType)
        Me.G9.Controls.Add(Me._fNotEmpty)
        Me.G9.Controls.Add(Me._fInStoreMask)
        Me.G9.Controls.Add(Me._fReadOnly)
        Me.G9.Controls.Add(Me._fOnlySelectlist)
        Me.G9.Controls.Add(Me.Label18)
        Me.G9.Controls.Add(Me._fMailPropTextSent)
        Me.G9.Controls.Add(Me._fFixed)
        Me.G9.Controls.Add(Me.Label17)
        Me.G9.Controls.Add(Me.Label16)
        Me.G9.Controls.Add(Me._fMailPropTextRec)
        Me.G9.Controls.Add(Me.Label15)
        Me.G9.Controls.Add(Me._fDWField)
        Me.G9.Controls.Add(Me._fLabel)
        Me.G9.Controls.Add(Me.Label14)
        Me.ErrorProvider1.SetError(Me.G9, resources.GetString("G9.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G9, CType(resources.GetObject("G9.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G9, CType(resources.GetObject("G9.IconPadding"), Integer))
        Me.G9.Name = "G9"
        Me.G9.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G9, resources.GetString("G9.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.ErrorProvider1.SetError(Me.Label9, resources.GetString("Label9.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label9, CType(resources.GetObject("Label9.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label9, CType(resources.GetObject("Label9.IconPadding"), Integer))
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        '_fFixedOut
        '
        resources.ApplyResources(Me._fFixedOut, "_fFixedOut")
        Me.ErrorProvider1.SetError(Me._fFixedOut, resources.GetString("_fFixedOut.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fFixedOut, CType(resources.GetObject("_fFixedOut.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fFixedOut, CType(resources.GetObject("_fFixedOut.IconPadding"), Integer))
        Me._fFixedOut.Name = "_fFixedOut"
        Me.ToolTip1.SetToolTip(Me._fFixedOut, resources.GetString("_fFixedOut.ToolTip"))
        '
        '_fUseSQL
        '
        resources.ApplyResources(Me._fUseSQL, "_fUseSQL")
        Me.ErrorProvider1.SetError(Me._fUseSQL, resources.GetString("_fUseSQL.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fUseSQL, CType(resources.GetObject("_fUseSQL.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fUseSQL, CType(resources.GetObject("_fUseSQL.IconPadding"), Integer))
        Me._fUseSQL.Name = "_fUseSQL"
        Me.ToolTip1.SetToolTip(Me._fUseSQL, resources.GetString("_fUseSQL.ToolTip"))
        Me._fUseSQL.UseVisualStyleBackColor = True
        '
        '_fnotSelektiv
        '
        resources.ApplyResources(Me._fnotSelektiv, "_fnotSelektiv")
        Me.ErrorProvider1.SetError(Me._fnotSelektiv, resources.GetString("_fnotSelektiv.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fnotSelektiv, CType(resources.GetObject("_fnotSelektiv.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fnotSelektiv, CType(resources.GetObject("_fnotSelektiv.IconPadding"), Integer))
        Me._fnotSelektiv.Name = "_fnotSelektiv"
        Me.ToolTip1.SetToolTip(Me._fnotSelektiv, resources.GetString("_fnotSelektiv.ToolTip"))
        Me._fnotSelektiv.UseVisualStyleBackColor = True
        '
        '_sqlQuery
        '
        resources.ApplyResources(Me._sqlQuery, "_sqlQuery")
        Me.ErrorProvider1.SetError(Me._sqlQuery, resources.GetString("_sqlQuery.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._sqlQuery, CType(resources.GetObject("_sqlQuery.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._sqlQuery, CType(resources.GetObject("_sqlQuery.IconPadding"), Integer))
        Me._sqlQuery.Name = "_sqlQuery"
        Me.ToolTip1.SetToolTip(Me._sqlQuery, resources.GetString("_sqlQuery.ToolTip"))
        '
        '_sqlConnection
        '
        resources.ApplyResources(Me._sqlConnection, "_sqlConnection")
        Me.ErrorProvider1.SetError(Me._sqlConnection, resources.GetString("_sqlConnection.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._sqlConnection, CType(resources.GetObject("_sqlConnection.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._sqlConnection, CType(resources.GetObject("_sqlConnection.IconPadding"), Integer))
        Me._sqlConnection.Name = "_sqlConnection"
        Me.ToolTip1.SetToolTip(Me._sqlConnection, resources.GetString("_sqlConnection.ToolTip"))
        '
        '_btnEditConnection
        '
        resources.ApplyResources(Me._btnEditConnection, "_btnEditConnection")
        Me.ErrorProvider1.SetError(Me._btnEditConnection, resources.GetString("_btnEditConnection.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnEditConnection, CType(resources.GetObject("_btnEditConnection.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnEditConnection, CType(resources.GetObject("_btnEditConnection.IconPadding"), Integer))
        Me._btnEditConnection.Image = My.Resources.Resources.EditInformationHS
        Me._btnEditConnection.Name = "_btnEditConnection"
        Me.ToolTip1.SetToolTip(Me._btnEditConnection, resources.GetString("_btnEditConnection.ToolTip"))
        Me._btnEditConnection.UseVisualStyleBackColor = True
        '
        '_btnSQLTest
        '
        resources.ApplyResources(Me._btnSQLTest, "_btnSQLTest")
        Me.ErrorProvider1.SetError(Me._btnSQLTest, resources.GetString("_btnSQLTest.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnSQLTest, CType(resources.GetObject("_btnSQLTest.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnSQLTest, CType(resources.GetObject("_btnSQLTest.IconPadding"), Integer))
        Me._btnSQLTest.Name = "_btnSQLTest"
        Me.ToolTip1.SetToolTip(Me._btnSQLTest, resources.GetString("_btnSQLTest.ToolTip"))
        Me._btnSQLTest.UseVisualStyleBackColor = True
        '
        '_sqlOnFocus
        '
        resources.ApplyResources(Me._sqlOnFocus, "_sqlOnFocus")
        Me.ErrorProvider1.SetError(Me._sqlOnFocus, resources.GetString("_sqlOnFocus.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._sqlOnFocus, CType(resources.GetObject("_sqlOnFocus.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._sqlOnFocus, CType(resources.GetObject("_sqlOnFocus.IconPadding"), Integer))
        Me._sqlOnFocus.Name = "_sqlOnFocus"
        Me.ToolTip1.SetToolTip(Me._sqlOnFocus, resources.GetString("_sqlOnFocus.ToolTip"))
        Me._sqlOnFocus.UseVisualStyleBackColor = True
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.ErrorProvider1.SetError(Me.Label21, resources.GetString("Label21.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label21, CType(resources.GetObject("Label21.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label21, CType(resources.GetObject("Label21.IconPadding"), Integer))
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.ErrorProvider1.SetError(Me.Label20, resources.GetString("Label20.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label20, CType(resources.GetObject("Label20.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label20, CType(resources.GetObject("Label20.IconPadding"), Integer))
        Me.Label20.Name = "Label20"
        Me.ToolTip1.SetToolTip(Me.Label20, resources.GetString("Label20.ToolTip"))
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.ErrorProvider1.SetError(Me.Label19, resources.GetString("Label19.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label19, CType(resources.GetObject("Label19.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label19, CType(resources.GetObject("Label19.IconPadding"), Integer))
        Me.Label19.Name = "Label19"
        Me.ToolTip1.SetToolTip(Me.Label19, resources.GetString("Label19.ToolTip"))
        '
        '_sqlType
        '
        resources.ApplyResources(Me._sqlType, "_sqlType")
        Me._sqlType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._sqlType, resources.GetString("_sqlType.Error"))
        Me._sqlType.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._sqlType, CType(resources.GetObject("_sqlType.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._sqlType, CType(resources.GetObject("_sqlType.IconPadding"), Integer))
        Me._sqlType.Items.AddRange(New Object() {resources.GetString("_sqlType.Items"), resources.GetString("_sqlType.Items1"), resources.GetString("_sqlType.Items2"), resources.GetString("_sqlType.Items3")})
        Me._sqlType.Name = "_sqlType"
        Me.ToolTip1.SetToolTip(Me._sqlType, resources.GetString("_sqlType.ToolTip"))
        '
        '_fNotEmpty
        '
        resources.ApplyResources(Me._fNotEmpty, "_fNotEmpty")
        Me.ErrorProvider1.SetError(Me._fNotEmpty, resources.GetString("_fNotEmpty.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fNotEmpty, CType(resources.GetObject("_fNotEmpty.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fNotEmpty, CType(resources.GetObject("_fNotEmpty.IconPadding"), Integer))
        Me._fNotEmpty.Name = "_fNotEmpty"
        Me.ToolTip1.SetToolTip(Me._fNotEmpty, resources.GetString("_fNotEmpty.ToolTip"))
        Me._fNotEmpty.UseVisualStyleBackColor = True
        '
        '_fInStoreMask
        '
        resources.ApplyResources(Me._fInStoreMask, "_fInStoreMask")
        Me.ErrorProvider1.SetError(Me._fInStoreMask, resources.GetString("_fInStoreMask.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fInStoreMask, CType(resources.GetObject("_fInStoreMask.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fInStoreMask, CType(resources.GetObject("_fInStoreMask.IconPadding"), Integer))
        Me._fInStoreMask.Name = "_fInStoreMask"
        Me.ToolTip1.SetToolTip(Me._fInStoreMask, resources.GetString("_fInStoreMask.ToolTip"))
        Me._fInStoreMask.UseVisualStyleBackColor = True
        '
        '_fReadOnly
        '
        resources.ApplyResources(Me._fReadOnly, "_fReadOnly")
        Me.ErrorProvider1.SetError(Me._fReadOnly, resources.GetString("_fReadOnly.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fReadOnly, CType(resources.GetObject("_fReadOnly.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fReadOnly, CType(resources.GetObject("_fReadOnly.IconPadding"), Integer))
        Me._fReadOnly.Name = "_fReadOnly"
        Me.ToolTip1.SetToolTip(Me._fReadOnly, resources.GetString("_fReadOnly.ToolTip"))
        Me._fReadOnly.UseVisualStyleBackColor = True
        '
        '_fOnlySelectlist
        '
        resources.ApplyResources(Me._fOnlySelectlist, "_fOnlySelectlist")
        Me.ErrorProvider1.SetError(Me._fOnlySelectlist, resources.GetString("_fOnlySelectlist.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fOnlySelectlist, CType(resources.GetObject("_fOnlySelectlist.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fOnlySelectlist, CType(resources.GetObject("_fOnlySelectlist.IconPadding"), Integer))
        Me._fOnlySelectlist.Name = "_fOnlySelectlist"
        Me.ToolTip1.SetToolTip(Me._fOnlySelectlist, resources.GetString("_fOnlySelectlist.ToolTip"))
        Me._fOnlySelectlist.UseVisualStyleBackColor = True
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.ErrorProvider1.SetError(Me.Label18, resources.GetString("Label18.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label18, CType(resources.GetObject("Label18.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label18, CType(resources.GetObject("Label18.IconPadding"), Integer))
        Me.Label18.Name = "Label18"
        Me.ToolTip1.SetToolTip(Me.Label18, resources.GetString("Label18.ToolTip"))
        '
        '_fMailPropTextSent
        '
        resources.ApplyResources(Me._fMailPropTextSent, "_fMailPropTextSent")
        Me._fMailPropTextSent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._fMailPropTextSent, resources.GetString("_fMailPropTextSent.Error"))
        Me._fMailPropTextSent.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fMailPropTextSent, CType(resources.GetObject("_fMailPropTextSent.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fMailPropTextSent, CType(resources.GetObject("_fMailPropTextSent.IconPadding"), Integer))
        Me._fMailPropTextSent.Items.AddRange(New Object() {resources.GetString("_fMailPropTextSent.Items"), resources.GetString("_fMailPropTextSent.Items1"), resources.GetString("_fMailPropTextSent.Items2"), resources.GetString("_fMailPropTextSent.Items3"), resources.GetString("_fMailPropTextSent.Items4"), resources.GetString("_fMailPropTextSent.Items5"), resources.GetString("_fMailPropTextSent.Items6"), resources.GetString("_fMailPropTextSent.Items7"), resources.GetString("_fMailPropTextSent.Items8"), resources.GetString("_fMailPropTextSent.Items9"), resources.GetString("_fMailPropTextSent.Items10"), resources.GetString("_fMailPropTextSent.Items11"), resources.GetString("_fMailPropTextSent.Items12"), resources.GetString("_fMailPropTextSent.Items13"), resources.GetString("_fMailPropTextSent.Items14"), resources.GetString("_fMailPropTextSent.Items15"), resources.GetString("_fMailPropTextSent.Items16"), resources.GetString("_fMailPropTextSent.Items17"), resources.GetString("_fMailPropTextSent.Items18"), resources.GetString("_fMailPropTextSent.Items19"), resources.GetString("_fMailPropTextSent.Items20")})
        Me._fMailPropTextSent.Name = "_fMailPropTextSent"
        Me.ToolTip1.SetToolTip(Me._fMailPropTextSent, resources.GetString("_fMailPropTextSent.ToolTip"))
        '
        '_fFixed
        '
        resources.ApplyResources(Me._fFixed, "_fFixed")
        Me.ErrorProvider1.SetError(Me._fFixed, resources.GetString("_fFixed.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fFixed, CType(resources.GetObject("_fFixed.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fFixed, CType(resources.GetObject("_fFixed.IconPadding"), Integer))
        Me._fFixed.Name = "_fFixed"
        Me.ToolTip1.SetToolTip(Me._fFixed, resources.GetString("_fFixed.ToolTip"))
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.ErrorProvider1.SetError(Me.Label17, resources.GetString("Label17.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label17, CType(resources.GetObject("Label17.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label17, CType(resources.GetObject("Label17.IconPadding"), Integer))
        Me.Label17.Name = "Label17"
        Me.ToolTip1.SetToolTip(Me.Label17, resources.GetString("Label17.ToolTip"))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.ErrorProvider1.SetError(Me.Label16, resources.GetString("Label16.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label16, CType(resources.GetObject("Label16.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label16, CType(resources.GetObject("Label16.IconPadding"), Integer))
        Me.Label16.Name = "Label16"
        Me.ToolTip1.SetToolTip(Me.Label16, resources.GetString("Label16.ToolTip"))
        '
        '_fMailPropTextRec
        '
        resources.ApplyResources(Me._fMailPropTextRec, "_fMailPropTextRec")
        Me._fMailPropTextRec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._fMailPropTextRec, resources.GetString("_fMailPropTextRec.Error"))
        Me._fMailPropTextRec.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fMailPropTextRec, CType(resources.GetObject("_fMailPropTextRec.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fMailPropTextRec, CType(resources.GetObject("_fMailPropTextRec.IconPadding"), Integer))
        Me._fMailPropTextRec.Items.AddRange(New Object() {resources.GetString("_fMailPropTextRec.Items"), resources.GetString("_fMailPropTextRec.Items1"), resources.GetString("_fMailPropTextRec.Items2"), resources.GetString("_fMailPropTextRec.Items3"), resources.GetString("_fMailPropTextRec.Items4"), resources.GetString("_fMailPropTextRec.Items5"), resources.GetString("_fMailPropTextRec.Items6"), resources.GetString("_fMailPropTextRec.Items7"), resources.GetString("_fMailPropTextRec.Items8"), resources.GetString("_fMailPropTextRec.Items9"), resources.GetString("_fMailPropTextRec.Items10"), resources.GetString("_fMailPropTextRec.Items11"), resources.GetString("_fMailPropTextRec.Items12"), resources.GetString("_fMailPropTextRec.Items13"), resources.GetString("_fMailPropTextRec.Items14"), resources.GetString("_fMailPropTextRec.Items15"), resources.GetString("_fMailPropTextRec.Items16"), resources.GetString("_fMailPropTextRec.Items17"), resources.GetString("_fMailPropTextRec.Items18"), resources.GetString("_fMailPropTextRec.Items19"), resources.GetString("_fMailPropTextRec.Items20")})
        Me._fMailPropTextRec.Name = "_fMailPropTextRec"
        Me.ToolTip1.SetToolTip(Me._fMailPropTextRec, resources.GetString("_fMailPropTextRec.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.ErrorProvider1.SetError(Me.Label15, resources.GetString("Label15.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label15, CType(resources.GetObject("Label15.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label15, CType(resources.GetObject("Label15.IconPadding"), Integer))
        Me.Label15.Name = "Label15"
        Me.ToolTip1.SetToolTip(Me.Label15, resources.GetString("Label15.ToolTip"))
        '
        '_fDWField
        '
        resources.ApplyResources(Me._fDWField, "_fDWField")
        Me._fDWField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._fDWField, resources.GetString("_fDWField.Error"))
        Me._fDWField.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWField, CType(resources.GetObject("_fDWField.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWField, CType(resources.GetObject("_fDWField.IconPadding"), Integer))
        Me._fDWField.Name = "_fDWField"
        Me.ToolTip1.SetToolTip(Me._fDWField, resources.GetString("_fDWField.ToolTip"))
        '
        '_fLabel
        '
        resources.ApplyResources(Me._fLabel, "_fLabel")
        Me.ErrorProvider1.SetError(Me._fLabel, resources.GetString("_fLabel.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._fLabel, CType(resources.GetObject("_fLabel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fLabel, CType(resources.GetObject("_fLabel.IconPadding"), Integer))
        Me._fLabel.Name = "_fLabel"
        Me.ToolTip1.SetToolTip(Me._fLabel, resources.GetString("_fLabel.ToolTip"))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.ErrorProvider1.SetError(Me.Label14, resources.GetString("Label14.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label14, CType(resources.GetObject("Label14.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label14, CType(resources.GetObject("Label14.IconPadding"), Integer))
        Me.Label14.Name = "Label14"
        Me.ToolTip1.SetToolTip(Me.Label14, resources.GetString("Label14.ToolTip"))
        '
        'G8
        '
        resources.ApplyResources(Me.G8, "G8")
        Me.G8.Controls.Add(Me._btnFieldRemove)
        Me.G8.Controls.Add(Me._btnDown)
        Me.G8.Controls.Add(Me._btnUp)
        Me.G8.Controls.Add(Me._lvFields)
        Me.G8.Controls.Add(Me._btnFieldAdd)
        Me.ErrorProvider1.SetError(Me.G8, resources.GetString("G8.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G8, CType(resources.GetObject("G8.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G8, CType(resources.GetObject("G8.IconPadding"), Integer))
        Me.G8.Name = "G8"
        Me.G8.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G8, resources.GetString("G8.ToolTip"))
        '
        '_btnFieldRemove
        '
        resources.ApplyResources(Me._btnFieldRemove, "_btnFieldRemove")
        Me.ErrorProvider1.SetError(Me._btnFieldRemove, resources.GetString("_btnFieldRemove.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnFieldRemove, CType(resources.GetObject("_btnFieldRemove.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnFieldRemove, CType(resources.GetObject("_btnFieldRemove.IconPadding"), Integer))
        Me._btnFieldRemove.Image = My.Resources.Resources.DoubleLeftArrowHS
        Me._btnFieldRemove.Name = "_btnFieldRemove"
        Me.ToolTip1.SetToolTip(Me._btnFieldRemove, resources.GetString("_btnFieldRemove.ToolTip"))
        Me._btnFieldRemove.UseVisualStyleBackColor = True
        '
        '_btnDown
        '
        resources.ApplyResources(Me._btnDown, "_btnDown")
        Me.ErrorProvider1.SetError(Me._btnDown, resources.GetString("_btnDown.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnDown, CType(resources.GetObject("_btnDown.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnDown, CType(resources.GetObject("_btnDown.IconPadding"), Integer))
        Me._btnDown.Image = My.Resources.Resources.DownArrowHS
        Me._btnDown.Name = "_btnDown"
        Me.ToolTip1.SetToolTip(Me._btnDown, resources.GetString("_btnDown.ToolTip"))
        Me._btnDown.UseVisualStyleBackColor = True
        '
        '_btnUp
        '
        resources.ApplyResources(Me._btnUp, "_btnUp")
        Me.ErrorProvider1.SetError(Me._btnUp, resources.GetString("_btnUp.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnUp, CType(resources.GetObject("_btnUp.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnUp, CType(resources.GetObject("_btnUp.IconPadding"), Integer))
        Me._btnUp.Image = My.Resources.Resources.UpArrowHS
        Me._btnUp.Name = "_btnUp"
        Me.ToolTip1.SetToolTip(Me._btnUp, resources.GetString("_btnUp.ToolTip"))
        Me._btnUp.UseVisualStyleBackColor = True
        '
        '_lvFields
        '
        resources.ApplyResources(Me._lvFields, "_lvFields")
        Me.ErrorProvider1.SetError(Me._lvFields, resources.GetString("_lvFields.Error"))
        Me._lvFields.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._lvFields, CType(resources.GetObject("_lvFields.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._lvFields, CType(resources.GetObject("_lvFields.IconPadding"), Integer))
        Me._lvFields.Name = "_lvFields"
        Me.ToolTip1.SetToolTip(Me._lvFields, resources.GetString("_lvFields.ToolTip"))
        '
        '_btnFieldAdd
        '
        resources.ApplyResources(Me._btnFieldAdd, "_btnFieldAdd")
        Me.ErrorProvider1.SetError(Me._btnFieldAdd, resources.GetString("_btnFieldAdd.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnFieldAdd, CType(resources.GetObject("_btnFieldAdd.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnFieldAdd, CType(resources.GetObject("_btnFieldAdd.IconPadding"), Integer))
        Me._btnFieldAdd.Image = My.Resources.Resources.DoubleRightArrowHS
        Me._btnFieldAdd.Name = "_btnFieldAdd"
        Me.ToolTip1.SetToolTip(Me._btnFieldAdd, resources.GetString("_btnFieldAdd.ToolTip"))
        Me._btnFieldAdd.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.G10)
        Me.TabPage2.Controls.Add(Me.G6)
        Me.TabPage2.Controls.Add(Me.G5)
        Me.TabPage2.Controls.Add(Me.G4)
        Me.TabPage2.Controls.Add(Me.G3)
        Me.TabPage2.Name = "TabPage2"
        Me.ToolTip1.SetToolTip(Me.TabPage2, resources.GetString("TabPage2.ToolTip"))
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'G10
        '
        resources.ApplyResources(Me.G10, "G10")
        Me.G10.Controls.Add(Me._btnWCWizzard)
        Me.G10.Controls.Add(Me._useWC)
        Me.G10.Controls.Add(Me.Label8)
        Me.G10.Controls.Add(Me._WebCLientURL)
        Me.ErrorProvider1.SetError(Me.G10, resources.GetString("G10.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G10, CType(resources.GetObject("G10.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G10, CType(resources.GetObject("G10.IconPadding"), Integer))
        Me.G10.Name = "G10"
        Me.G10.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G10, resources.GetString("G10.ToolTip"))
        '
        '_btnWCWizzard
        '
        resources.ApplyResources(Me._btnWCWizzard, "_btnWCWizzard")
        Me.ErrorProvider1.SetError(Me._btnWCWizzard, resources.GetString("_btnWCWizzard.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnWCWizzard, CType(resources.GetObject("_btnWCWizzard.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnWCWizzard, CType(resources.GetObject("_btnWCWizzard.IconPadding"), Integer))
        Me._btnWCWizzard.Image = My.Resources.Resources.EditInformationHS
        Me._btnWCWizzard.Name = "_btnWCWizzard"
        Me.ToolTip1.SetToolTip(Me._btnWCWizzard, resources.GetString("_btnWCWizzard.ToolTip"))
        Me._btnWCWizzard.UseVisualStyleBackColor = True
        '
        '_useWC
        '
        resources.ApplyResources(Me._useWC, "_useWC")
        Me.ErrorProvider1.SetError(Me._useWC, resources.GetString("_useWC.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._useWC, CType(resources.GetObject("_useWC.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._useWC, CType(resources.GetObject("_useWC.IconPadding"), Integer))
        Me._useWC.Name = "_useWC"
        Me.ToolTip1.SetToolTip(Me._useWC, resources.GetString("_useWC.ToolTip"))
        Me._useWC.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.ErrorProvider1.SetError(Me.Label8, resources.GetString("Label8.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label8, CType(resources.GetObject("Label8.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label8, CType(resources.GetObject("Label8.IconPadding"), Integer))
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        '_WebCLientURL
        '
        resources.ApplyResources(Me._WebCLientURL, "_WebCLientURL")
        Me.ErrorProvider1.SetError(Me._WebCLientURL, resources.GetString("_WebCLientURL.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._WebCLientURL, CType(resources.GetObject("_WebCLientURL.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._WebCLientURL, CType(resources.GetObject("_WebCLientURL.IconPadding"), Integer))
        Me._WebCLientURL.Name = "_WebCLientURL"
        Me.ToolTip1.SetToolTip(Me._WebCLientURL, resources.GetString("_WebCLientURL.ToolTip"))
        '
        'G6
        '
        resources.ApplyResources(Me.G6, "G6")
        Me.G6.Controls.Add(Me._DeleteMail)
        Me.G6.Controls.Add(Me._MarkMailLabel)
        Me.G6.Controls.Add(Me._MarkMail)
        Me.G6.Controls.Add(Me._StripMail)
        Me.ErrorProvider1.SetError(Me.G6, resources.GetString("G6.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G6, CType(resources.GetObject("G6.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G6, CType(resources.GetObject("G6.IconPadding"), Integer))
        Me.G6.Name = "G6"
        Me.G6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G6, resources.GetString("G6.ToolTip"))
        '
        '_DeleteMail
        '
        resources.ApplyResources(Me._DeleteMail, "_DeleteMail")
        Me.ErrorProvider1.SetError(Me._DeleteMail, resources.GetString("_DeleteMail.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._DeleteMail, CType(resources.GetObject("_DeleteMail.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DeleteMail, CType(resources.GetObject("_DeleteMail.IconPadding"), Integer))
        Me._DeleteMail.Name = "_DeleteMail"
        Me.ToolTip1.SetToolTip(Me._DeleteMail, resources.GetString("_DeleteMail.ToolTip"))
        Me._DeleteMail.UseVisualStyleBackColor = True
        '
        '_MarkMailLabel
        '
        resources.ApplyResources(Me._MarkMailLabel, "_MarkMailLabel")
        Me.ErrorProvider1.SetError(Me._MarkMailLabel, resources.GetString("_MarkMailLabel.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._MarkMailLabel, CType(resources.GetObject("_MarkMailLabel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._MarkMailLabel, CType(resources.GetObject("_MarkMailLabel.IconPadding"), Integer))
        Me._MarkMailLabel.Name = "_MarkMailLabel"
        Me.ToolTip1.SetToolTip(Me._MarkMailLabel, resources.GetString("_MarkMailLabel.ToolTip"))
        '
        '_MarkMail
        '
        resources.ApplyResources(Me._MarkMail, "_MarkMail")
        Me.ErrorProvider1.SetError(Me._MarkMail, resources.GetString("_MarkMail.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._MarkMail, CType(resources.GetObject("_MarkMail.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._MarkMail, CType(resources.GetObject("_MarkMail.IconPadding"), Integer))
        Me._MarkMail.Name = "_MarkMail"
        Me.ToolTip1.SetToolTip(Me._MarkMail, resources.GetString("_MarkMail.ToolTip"))
        '
        '_StripMail
        '
        resources.ApplyResources(Me._StripMail, "_StripMail")
        Me.ErrorProvider1.SetError(Me._StripMail, resources.GetString("_StripMail.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._StripMail, CType(resources.GetObject("_StripMail.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._StripMail, CType(resources.GetObject("_StripMail.IconPadding"), Integer))
        Me._StripMail.Name = "_StripMail"
        Me.ToolTip1.SetToolTip(Me._StripMail, resources.GetString("_StripMail.ToolTip"))
        Me._StripMail.UseVisualStyleBackColor = True
        '
        'G5
        '
        resources.ApplyResources(Me.G5, "G5")
        Me.G5.Controls.Add(Me._MailAtEnd)
        Me.G5.Controls.Add(Me._robotStore)
        Me.G5.Controls.Add(Me._SkipSilent)
        Me.G5.Controls.Add(Me._SkipInternal)
        Me.G5.Controls.Add(Me._OkCloseOnly)
        Me.G5.Controls.Add(Me._PreventSelectElements)
        Me.G5.Controls.Add(Me._PreviewMail)
        Me.G5.Controls.Add(Me._StoreOnSend)
        Me.G5.Controls.Add(Me._CheckDouble)
        Me.G5.Controls.Add(Me._KeepValues)
        Me.ErrorProvider1.SetError(Me.G5, resources.GetString("G5.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G5, CType(resources.GetObject("G5.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G5, CType(resources.GetObject("G5.IconPadding"), Integer))
        Me.G5.Name = "G5"
        Me.G5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G5, resources.GetString("G5.ToolTip"))
        '
        '_MailAtEnd
        '
        resources.ApplyResources(Me._MailAtEnd, "_MailAtEnd")
        Me.ErrorProvider1.SetError(Me._MailAtEnd, resources.GetString("_MailAtEnd.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._MailAtEnd, CType(resources.GetObject("_MailAtEnd.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._MailAtEnd, CType(resources.GetObject("_MailAtEnd.IconPadding"), Integer))
        Me._MailAtEnd.Name = "_MailAtEnd"
        Me.ToolTip1.SetToolTip(Me._MailAtEnd, resources.GetString("_MailAtEnd.ToolTip"))
        Me._MailAtEnd.UseVisualStyleBackColor = True
        '
        '_robotStore
        '
        resources.ApplyResources(Me._robotStore, "_robotStore")
        Me.ErrorProvider1.SetError(Me._robotStore, resources.GetString("_robotStore.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._robotStore, CType(resources.GetObject("_robotStore.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._robotStore, CType(resources.GetObject("_robotStore.IconPadding"), Integer))
        Me._robotStore.Name = "_robotStore"
        Me.ToolTip1.SetToolTip(Me._robotStore, resources.GetString("_robotStore.ToolTip"))
        Me._robotStore.UseVisualStyleBackColor = True
        '
        '_SkipSilent
        '
        resources.ApplyResources(Me._SkipSilent, "_SkipSilent")
        Me.ErrorProvider1.SetError(Me._SkipSilent, resources.GetString("_SkipSilent.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._SkipSilent, CType(resources.GetObject("_SkipSilent.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._SkipSilent, CType(resources.GetObject("_SkipSilent.IconPadding"), Integer))
        Me._SkipSilent.Name = "_SkipSilent"
        Me.ToolTip1.SetToolTip(Me._SkipSilent, resources.GetString("_SkipSilent.ToolTip"))
        Me._SkipSilent.UseVisualStyleBackColor = True
        '
        '_SkipInternal
        '
        resources.ApplyResources(Me._SkipInternal, "_SkipInternal")
        Me.ErrorProvider1.SetError(Me._SkipInternal, resources.GetString("_SkipInternal.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._SkipInternal, CType(resources.GetObject("_SkipInternal.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._SkipInternal, CType(resources.GetObject("_SkipInternal.IconPadding"), Integer))
        Me._SkipInternal.Name = "_SkipInternal"
        Me.ToolTip1.SetToolTip(Me._SkipInternal, resources.GetString("_SkipInternal.ToolTip"))
        Me._SkipInternal.UseVisualStyleBackColor = True
        '
        '_OkCloseOnly
        '
        resources.ApplyResources(Me._OkCloseOnly, "_OkCloseOnly")
        Me.ErrorProvider1.SetError(Me._OkCloseOnly, resources.GetString("_OkCloseOnly.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._OkCloseOnly, CType(resources.GetObject("_OkCloseOnly.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._OkCloseOnly, CType(resources.GetObject("_OkCloseOnly.IconPadding"), Integer))
        Me._OkCloseOnly.Name = "_OkCloseOnly"
        Me.ToolTip1.SetToolTip(Me._OkCloseOnly, resources.GetString("_OkCloseOnly.ToolTip"))
        Me._OkCloseOnly.UseVisualStyleBackColor = True
        '
        '_PreventSelectElements
        '
        resources.ApplyResources(Me._PreventSelectElements, "_PreventSelectElements")
        Me.ErrorProvider1.SetError(Me._PreventSelectElements, resources.GetString("_PreventSelectElements.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._PreventSelectElements, CType(resources.GetObject("_PreventSelectElements.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._PreventSelectElements, CType(resources.GetObject("_PreventSelectElements.IconPadding"), Integer))
        Me._PreventSelectElements.Name = "_PreventSelectElements"
        Me.ToolTip1.SetToolTip(Me._PreventSelectElements, resources.GetString("_PreventSelectElements.ToolTip"))
        Me._PreventSelectElements.UseVisualStyleBackColor = True
        '
        '_PreviewMail
        '
        resources.ApplyResources(Me._PreviewMail, "_PreviewMail")
        Me.ErrorProvider1.SetError(Me._PreviewMail, resources.GetString("_PreviewMail.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._PreviewMail, CType(resources.GetObject("_PreviewMail.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._PreviewMail, CType(resources.GetObject("_PreviewMail.IconPadding"), Integer))
        Me._PreviewMail.Name = "_PreviewMail"
        Me.ToolTip1.SetToolTip(Me._PreviewMail, resources.GetString("_PreviewMail.ToolTip"))
        Me._PreviewMail.UseVisualStyleBackColor = True
        '
        '_StoreOnSend
        '
        resources.ApplyResources(Me._StoreOnSend, "_StoreOnSend")
        Me.ErrorProvider1.SetError(Me._StoreOnSend, resources.GetString("_StoreOnSend.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._StoreOnSend, CType(resources.GetObject("_StoreOnSend.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._StoreOnSend, CType(resources.GetObject("_StoreOnSend.IconPadding"), Integer))
        Me._StoreOnSend.Name = "_StoreOnSend"
        Me.ToolTip1.SetToolTip(Me._StoreOnSend, resources.GetString("_StoreOnSend.ToolTip"))
        Me._StoreOnSend.UseVisualStyleBackColor = True
        '
        '_CheckDouble
        '
        resources.ApplyResources(Me._CheckDouble, "_CheckDouble")
        Me.ErrorProvider1.SetError(Me._CheckDouble, resources.GetString("_CheckDouble.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._CheckDouble, CType(resources.GetObject("_CheckDouble.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._CheckDouble, CType(resources.GetObject("_CheckDouble.IconPadding"), Integer))
        Me._CheckDouble.Name = "_CheckDouble"
        Me.ToolTip1.SetToolTip(Me._CheckDouble, resources.GetString("_CheckDouble.ToolTip"))
        Me._CheckDouble.UseVisualStyleBackColor = True
        '
        '_KeepValues
        '
        resources.ApplyResources(Me._KeepValues, "_KeepValues")
        Me.ErrorProvider1.SetError(Me._KeepValues, resources.GetString("_KeepValues.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._KeepValues, CType(resources.GetObject("_KeepValues.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._KeepValues, CType(resources.GetObject("_KeepValues.IconPadding"), Integer))
        Me._KeepValues.Name = "_KeepValues"
        Me.ToolTip1.SetToolTip(Me._KeepValues, resources.GetString("_KeepValues.ToolTip"))
        Me._KeepValues.UseVisualStyleBackColor = True
        '
        'G4
        '
        resources.ApplyResources(Me.G4, "G4")
        Me.G4.Controls.Add(Me.Label24)
        Me.G4.Controls.Add(Me.Label23)
        Me.G4.Controls.Add(Me.minFileSize)
        Me.G4.Controls.Add(Me._seperateElements)
        Me.G4.Controls.Add(Me.Label3)
        Me.G4.Controls.Add(Me._UseFilter)
        Me.G4.Controls.Add(Me._AttachmentFilter)
        Me.G4.Controls.Add(Me._MailFormat)
        Me.G4.Controls.Add(Me._StoreMail)
        Me.G4.Controls.Add(Me._StoreAttachment)
        Me.ErrorProvider1.SetError(Me.G4, resources.GetString("G4.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G4, CType(resources.GetObject("G4.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G4, CType(resources.GetObject("G4.IconPadding"), Integer))
        Me.G4.Name = "G4"
        Me.G4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G4, resources.GetString("G4.ToolTip"))
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.ErrorProvider1.SetError(Me.Label24, resources.GetString("Label24.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label24, CType(resources.GetObject("Label24.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label24, CType(resources.GetObject("Label24.IconPadding"), Integer))
        Me.Label24.Name = "Label24"
        Me.ToolTip1.SetToolTip(Me.Label24, resources.GetString("Label24.ToolTip"))
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.ErrorProvider1.SetError(Me.Label23, resources.GetString("Label23.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label23, CType(resources.GetObject("Label23.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label23, CType(resources.GetObject("Label23.IconPadding"), Integer))
        Me.Label23.Name = "Label23"
        Me.ToolTip1.SetToolTip(Me.Label23, resources.GetString("Label23.ToolTip"))
        '
        'minFileSize
        '
        resources.ApplyResources(Me.minFileSize, "minFileSize")
        Me.ErrorProvider1.SetError(Me.minFileSize, resources.GetString("minFileSize.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.minFileSize, CType(resources.GetObject("minFileSize.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.minFileSize, CType(resources.GetObject("minFileSize.IconPadding"), Integer))
        Me.minFileSize.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.minFileSize.Name = "minFileSize"
        Me.ToolTip1.SetToolTip(Me.minFileSize, resources.GetString("minFileSize.ToolTip"))
        '
        '_seperateElements
        '
        resources.ApplyResources(Me._seperateElements, "_seperateElements")
        Me.ErrorProvider1.SetError(Me._seperateElements, resources.GetString("_seperateElements.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._seperateElements, CType(resources.GetObject("_seperateElements.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._seperateElements, CType(resources.GetObject("_seperateElements.IconPadding"), Integer))
        Me._seperateElements.Name = "_seperateElements"
        Me.ToolTip1.SetToolTip(Me._seperateElements, resources.GetString("_seperateElements.ToolTip"))
        Me._seperateElements.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.ErrorProvider1.SetError(Me.Label3, resources.GetString("Label3.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label3, CType(resources.GetObject("Label3.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label3, CType(resources.GetObject("Label3.IconPadding"), Integer))
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        '_UseFilter
        '
        resources.ApplyResources(Me._UseFilter, "_UseFilter")
        Me.ErrorProvider1.SetError(Me._UseFilter, resources.GetString("_UseFilter.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._UseFilter, CType(resources.GetObject("_UseFilter.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._UseFilter, CType(resources.GetObject("_UseFilter.IconPadding"), Integer))
        Me._UseFilter.Name = "_UseFilter"
        Me.ToolTip1.SetToolTip(Me._UseFilter, resources.GetString("_UseFilter.ToolTip"))
        Me._UseFilter.UseVisualStyleBackColor = True
        '
        '_AttachmentFilter
        '
        resources.ApplyResources(Me._AttachmentFilter, "_AttachmentFilter")
        Me.ErrorProvider1.SetError(Me._AttachmentFilter, resources.GetString("_AttachmentFilter.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._AttachmentFilter, CType(resources.GetObject("_AttachmentFilter.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._AttachmentFilter, CType(resources.GetObject("_AttachmentFilter.IconPadding"), Integer))
        Me._AttachmentFilter.Name = "_AttachmentFilter"
        Me.ToolTip1.SetToolTip(Me._AttachmentFilter, resources.GetString("_AttachmentFilter.ToolTip"))
        '
        '_MailFormat
        '
        resources.ApplyResources(Me._MailFormat, "_MailFormat")
        Me._MailFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._MailFormat, resources.GetString("_MailFormat.Error"))
        Me._MailFormat.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._MailFormat, CType(resources.GetObject("_MailFormat.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._MailFormat, CType(resources.GetObject("_MailFormat.IconPadding"), Integer))
        Me._MailFormat.Items.AddRange(New Object() {resources.GetString("_MailFormat.Items"), resources.GetString("_MailFormat.Items1"), resources.GetString("_MailFormat.Items2"), resources.GetString("_MailFormat.Items3")})
        Me._MailFormat.Name = "_MailFormat"
        Me.ToolTip1.SetToolTip(Me._MailFormat, resources.GetString("_MailFormat.ToolTip"))
        '
        '_StoreMail
        '
        resources.ApplyResources(Me._StoreMail, "_StoreMail")
        Me.ErrorProvider1.SetError(Me._StoreMail, resources.GetString("_StoreMail.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._StoreMail, CType(resources.GetObject("_StoreMail.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._StoreMail, CType(resources.GetObject("_StoreMail.IconPadding"), Integer))
        Me._StoreMail.Name = "_StoreMail"
        Me.ToolTip1.SetToolTip(Me._StoreMail, resources.GetString("_StoreMail.ToolTip"))
        Me._StoreMail.UseVisualStyleBackColor = True
        '
        '_StoreAttachment
        '
        resources.ApplyResources(Me._StoreAttachment, "_StoreAttachment")
        Me.ErrorProvider1.SetError(Me._StoreAttachment, resources.GetString("_StoreAttachment.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._StoreAttachment, CType(resources.GetObject("_StoreAttachment.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._StoreAttachment, CType(resources.GetObject("_StoreAttachment.IconPadding"), Integer))
        Me._StoreAttachment.Name = "_StoreAttachment"
        Me.ToolTip1.SetToolTip(Me._StoreAttachment, resources.GetString("_StoreAttachment.ToolTip"))
        Me._StoreAttachment.UseVisualStyleBackColor = True
        '
        'G3
        '
        resources.ApplyResources(Me.G3, "G3")
        Me.G3.Controls.Add(Me._UseAdressbook)
        Me.G3.Controls.Add(Me._AddressbookPathLabel)
        Me.G3.Controls.Add(Me._AddressbookPath)
        Me.ErrorProvider1.SetError(Me.G3, resources.GetString("G3.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G3, CType(resources.GetObject("G3.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G3, CType(resources.GetObject("G3.IconPadding"), Integer))
        Me.G3.Name = "G3"
        Me.G3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G3, resources.GetString("G3.ToolTip"))
        '
        '_UseAdressbook
        '
        resources.ApplyResources(Me._UseAdressbook, "_UseAdressbook")
        Me.ErrorProvider1.SetError(Me._UseAdressbook, resources.GetString("_UseAdressbook.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._UseAdressbook, CType(resources.GetObject("_UseAdressbook.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._UseAdressbook, CType(resources.GetObject("_UseAdressbook.IconPadding"), Integer))
        Me._UseAdressbook.Name = "_UseAdressbook"
        Me.ToolTip1.SetToolTip(Me._UseAdressbook, resources.GetString("_UseAdressbook.ToolTip"))
        Me._UseAdressbook.UseVisualStyleBackColor = True
        '
        '_AddressbookPathLabel
        '
        resources.ApplyResources(Me._AddressbookPathLabel, "_AddressbookPathLabel")
        Me.ErrorProvider1.SetError(Me._AddressbookPathLabel, resources.GetString("_AddressbookPathLabel.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._AddressbookPathLabel, CType(resources.GetObject("_AddressbookPathLabel.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._AddressbookPathLabel, CType(resources.GetObject("_AddressbookPathLabel.IconPadding"), Integer))
        Me._AddressbookPathLabel.Name = "_AddressbookPathLabel"
        Me.ToolTip1.SetToolTip(Me._AddressbookPathLabel, resources.GetString("_AddressbookPathLabel.ToolTip"))
        '
        '_AddressbookPath
        '
        resources.ApplyResources(Me._AddressbookPath, "_AddressbookPath")
        Me.ErrorProvider1.SetError(Me._AddressbookPath, resources.GetString("_AddressbookPath.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._AddressbookPath, CType(resources.GetObject("_AddressbookPath.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._AddressbookPath, CType(resources.GetObject("_AddressbookPath.IconPadding"), Integer))
        Me._AddressbookPath.Name = "_AddressbookPath"
        Me.ToolTip1.SetToolTip(Me._AddressbookPath, resources.GetString("_AddressbookPath.ToolTip"))
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.G7)
        Me.TabPage3.Name = "TabPage3"
        Me.ToolTip1.SetToolTip(Me.TabPage3, resources.GetString("TabPage3.ToolTip"))
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'G7
        '
        resources.ApplyResources(Me.G7, "G7")
        Me.G7.Controls.Add(Me.chkSubs)
        Me.G7.Controls.Add(Me.chkNewMonitor)
        Me.G7.Controls.Add(Me._lvMonitoredFolders)
        Me.G7.Controls.Add(Me._btnDeleteAllMonitored)
        Me.G7.Controls.Add(Me._btnDeleteMonitored)
        Me.G7.Controls.Add(Me._btnAddFolder)
        Me.G7.Controls.Add(Me.Label13)
        Me.G7.Controls.Add(Me._txtFolderPath)
        Me.G7.Controls.Add(Me._CheckFoldersOnStart)
        Me.G7.Controls.Add(Me.Label10)
        Me.ErrorProvider1.SetError(Me.G7, resources.GetString("G7.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G7, CType(resources.GetObject("G7.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G7, CType(resources.GetObject("G7.IconPadding"), Integer))
        Me.G7.Name = "G7"
        Me.G7.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G7, resources.GetString("G7.ToolTip"))
        '
        'chkSubs
        '
        resources.ApplyResources(Me.chkSubs, "chkSubs")
        Me.ErrorProvider1.SetError(Me.chkSubs, resources.GetString("chkSubs.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.chkSubs, CType(resources.GetObject("chkSubs.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.chkSubs, CType(resources.GetObject("chkSubs.IconPadding"), Integer))
        Me.chkSubs.Name = "chkSubs"
        Me.ToolTip1.SetToolTip(Me.chkSubs, resources.GetString("chkSubs.ToolTip"))
        Me.chkSubs.UseVisualStyleBackColor = True
        '
        'chkNewMonitor
        '
        resources.ApplyResources(Me.chkNewMonitor, "chkNewMonitor")
        Me.ErrorProvider1.SetError(Me.chkNewMonitor, resources.GetString("chkNewMonitor.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.chkNewMonitor, CType(resources.GetObject("chkNewMonitor.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.chkNewMonitor, CType(resources.GetObject("chkNewMonitor.IconPadding"), Integer))
        Me.chkNewMonitor.Name = "chkNewMonitor"
        Me.ToolTip1.SetToolTip(Me.chkNewMonitor, resources.GetString("chkNewMonitor.ToolTip"))
        Me.chkNewMonitor.UseVisualStyleBackColor = True
        '
        '_lvMonitoredFolders
        '
        resources.ApplyResources(Me._lvMonitoredFolders, "_lvMonitoredFolders")
        Me.ErrorProvider1.SetError(Me._lvMonitoredFolders, resources.GetString("_lvMonitoredFolders.Error"))
        Me._lvMonitoredFolders.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._lvMonitoredFolders, CType(resources.GetObject("_lvMonitoredFolders.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._lvMonitoredFolders, CType(resources.GetObject("_lvMonitoredFolders.IconPadding"), Integer))
        Me._lvMonitoredFolders.Name = "_lvMonitoredFolders"
        Me.ToolTip1.SetToolTip(Me._lvMonitoredFolders, resources.GetString("_lvMonitoredFolders.ToolTip"))
        '
        '_btnDeleteAllMonitored
        '
        resources.ApplyResources(Me._btnDeleteAllMonitored, "_btnDeleteAllMonitored")
        Me.ErrorProvider1.SetError(Me._btnDeleteAllMonitored, resources.GetString("_btnDeleteAllMonitored.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnDeleteAllMonitored, CType(resources.GetObject("_btnDeleteAllMonitored.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnDeleteAllMonitored, CType(resources.GetObject("_btnDeleteAllMonitored.IconPadding"), Integer))
        Me._btnDeleteAllMonitored.Name = "_btnDeleteAllMonitored"
        Me.ToolTip1.SetToolTip(Me._btnDeleteAllMonitored, resources.GetString("_btnDeleteAllMonitored.ToolTip"))
        Me._btnDeleteAllMonitored.UseVisualStyleBackColor = True
        '
        '_btnDeleteMonitored
        '
        resources.ApplyResources(Me._btnDeleteMonitored, "_btnDeleteMonitored")
        Me.ErrorProvider1.SetError(Me._btnDeleteMonitored, resources.GetString("_btnDeleteMonitored.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnDeleteMonitored, CType(resources.GetObject("_btnDeleteMonitored.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnDeleteMonitored, CType(resources.GetObject("_btnDeleteMonitored.IconPadding"), Integer))
        Me._btnDeleteMonitored.Name = "_btnDeleteMonitored"
        Me.ToolTip1.SetToolTip(Me._btnDeleteMonitored, resources.GetString("_btnDeleteMonitored.ToolTip"))
        Me._btnDeleteMonitored.UseVisualStyleBackColor = True
        '
        '_btnAddFolder
        '
        resources.ApplyResources(Me._btnAddFolder, "_btnAddFolder")
        Me.ErrorProvider1.SetError(Me._btnAddFolder, resources.GetString("_btnAddFolder.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnAddFolder, CType(resources.GetObject("_btnAddFolder.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnAddFolder, CType(resources.GetObject("_btnAddFolder.IconPadding"), Integer))
        Me._btnAddFolder.Name = "_btnAddFolder"
        Me.ToolTip1.SetToolTip(Me._btnAddFolder, resources.GetString("_btnAddFolder.ToolTip"))
        Me._btnAddFolder.UseVisualStyleBackColor = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.ErrorProvider1.SetError(Me.Label13, resources.GetString("Label13.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label13, CType(resources.GetObject("Label13.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label13, CType(resources.GetObject("Label13.IconPadding"), Integer))
        Me.Label13.Name = "Label13"
        Me.ToolTip1.SetToolTip(Me.Label13, resources.GetString("Label13.ToolTip"))
        '
        '_txtFolderPath
        '
        resources.ApplyResources(Me._txtFolderPath, "_txtFolderPath")
        Me.ErrorProvider1.SetError(Me._txtFolderPath, resources.GetString("_txtFolderPath.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._txtFolderPath, CType(resources.GetObject("_txtFolderPath.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._txtFolderPath, CType(resources.GetObject("_txtFolderPath.IconPadding"), Integer))
        Me._txtFolderPath.Name = "_txtFolderPath"
        Me.ToolTip1.SetToolTip(Me._txtFolderPath, resources.GetString("_txtFolderPath.ToolTip"))
        '
        '_CheckFoldersOnStart
        '
        resources.ApplyResources(Me._CheckFoldersOnStart, "_CheckFoldersOnStart")
        Me.ErrorProvider1.SetError(Me._CheckFoldersOnStart, resources.GetString("_CheckFoldersOnStart.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._CheckFoldersOnStart, CType(resources.GetObject("_CheckFoldersOnStart.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._CheckFoldersOnStart, CType(resources.GetObject("_CheckFoldersOnStart.IconPadding"), Integer))
        Me._CheckFoldersOnStart.Name = "_CheckFoldersOnStart"
        Me.ToolTip1.SetToolTip(Me._CheckFoldersOnStart, resources.GetString("_CheckFoldersOnStart.ToolTip"))
        Me._CheckFoldersOnStart.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.ErrorProvider1.SetError(Me.Label10, resources.GetString("Label10.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.Label10, CType(resources.GetObject("Label10.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.Label10, CType(resources.GetObject("Label10.IconPadding"), Integer))
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        '_DWSTMPID
        '
        resources.ApplyResources(Me._DWSTMPID, "_DWSTMPID")
        Me._DWSTMPID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWSTMPID, resources.GetString("_DWSTMPID.Error"))
        Me._DWSTMPID.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWSTMPID, CType(resources.GetObject("_DWSTMPID.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWSTMPID, CType(resources.GetObject("_DWSTMPID.IconPadding"), Integer))
        Me._DWSTMPID.Name = "_DWSTMPID"
        Me.ToolTip1.SetToolTip(Me._DWSTMPID, resources.GetString("_DWSTMPID.ToolTip"))
        '
        '_DWWBGUID
        '
        resources.ApplyResources(Me._DWWBGUID, "_DWWBGUID")
        Me._DWWBGUID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ErrorProvider1.SetError(Me._DWWBGUID, resources.GetString("_DWWBGUID.Error"))
        Me._DWWBGUID.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWWBGUID, CType(resources.GetObject("_DWWBGUID.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWWBGUID, CType(resources.GetObject("_DWWBGUID.IconPadding"), Integer))
        Me._DWWBGUID.Name = "_DWWBGUID"
        Me.ToolTip1.SetToolTip(Me._DWWBGUID, resources.GetString("_DWWBGUID.ToolTip"))
        '
        '_DWDialogGUID
        '
        resources.ApplyResources(Me._DWDialogGUID, "_DWDialogGUID")
        Me.ErrorProvider1.SetError(Me._DWDialogGUID, resources.GetString("_DWDialogGUID.Error"))
        Me._DWDialogGUID.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWDialogGUID, CType(resources.GetObject("_DWDialogGUID.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWDialogGUID, CType(resources.GetObject("_DWDialogGUID.IconPadding"), Integer))
        Me._DWDialogGUID.Name = "_DWDialogGUID"
        Me.ToolTip1.SetToolTip(Me._DWDialogGUID, resources.GetString("_DWDialogGUID.ToolTip"))
        '
        '_DWFCGUID
        '
        resources.ApplyResources(Me._DWFCGUID, "_DWFCGUID")
        Me.ErrorProvider1.SetError(Me._DWFCGUID, resources.GetString("_DWFCGUID.Error"))
        Me._DWFCGUID.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._DWFCGUID, CType(resources.GetObject("_DWFCGUID.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._DWFCGUID, CType(resources.GetObject("_DWFCGUID.IconPadding"), Integer))
        Me._DWFCGUID.Name = "_DWFCGUID"
        Me.ToolTip1.SetToolTip(Me._DWFCGUID, resources.GetString("_DWFCGUID.ToolTip"))
        '
        '_fMailPropValSent
        '
        resources.ApplyResources(Me._fMailPropValSent, "_fMailPropValSent")
        Me.ErrorProvider1.SetError(Me._fMailPropValSent, resources.GetString("_fMailPropValSent.Error"))
        Me._fMailPropValSent.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fMailPropValSent, CType(resources.GetObject("_fMailPropValSent.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fMailPropValSent, CType(resources.GetObject("_fMailPropValSent.IconPadding"), Integer))
        Me._fMailPropValSent.Items.AddRange(New Object() {resources.GetString("_fMailPropValSent.Items"), resources.GetString("_fMailPropValSent.Items1"), resources.GetString("_fMailPropValSent.Items2"), resources.GetString("_fMailPropValSent.Items3"), resources.GetString("_fMailPropValSent.Items4"), resources.GetString("_fMailPropValSent.Items5"), resources.GetString("_fMailPropValSent.Items6"), resources.GetString("_fMailPropValSent.Items7"), resources.GetString("_fMailPropValSent.Items8"), resources.GetString("_fMailPropValSent.Items9"), resources.GetString("_fMailPropValSent.Items10"), resources.GetString("_fMailPropValSent.Items11"), resources.GetString("_fMailPropValSent.Items12"), resources.GetString("_fMailPropValSent.Items13"), resources.GetString("_fMailPropValSent.Items14"), resources.GetString("_fMailPropValSent.Items15"), resources.GetString("_fMailPropValSent.Items16"), resources.GetString("_fMailPropValSent.Items17"), resources.GetString("_fMailPropValSent.Items18"), resources.GetString("_fMailPropValSent.Items19"), resources.GetString("_fMailPropValSent.Items20")})
        Me._fMailPropValSent.Name = "_fMailPropValSent"
        Me.ToolTip1.SetToolTip(Me._fMailPropValSent, resources.GetString("_fMailPropValSent.ToolTip"))
        '
        '_fDWFieldType
        '
        resources.ApplyResources(Me._fDWFieldType, "_fDWFieldType")
        Me.ErrorProvider1.SetError(Me._fDWFieldType, resources.GetString("_fDWFieldType.Error"))
        Me._fDWFieldType.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWFieldType, CType(resources.GetObject("_fDWFieldType.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWFieldType, CType(resources.GetObject("_fDWFieldType.IconPadding"), Integer))
        Me._fDWFieldType.Name = "_fDWFieldType"
        Me.ToolTip1.SetToolTip(Me._fDWFieldType, resources.GetString("_fDWFieldType.ToolTip"))
        '
        '_fDWFieldDB
        '
        resources.ApplyResources(Me._fDWFieldDB, "_fDWFieldDB")
        Me.ErrorProvider1.SetError(Me._fDWFieldDB, resources.GetString("_fDWFieldDB.Error"))
        Me._fDWFieldDB.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWFieldDB, CType(resources.GetObject("_fDWFieldDB.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWFieldDB, CType(resources.GetObject("_fDWFieldDB.IconPadding"), Integer))
        Me._fDWFieldDB.Name = "_fDWFieldDB"
        Me.ToolTip1.SetToolTip(Me._fDWFieldDB, resources.GetString("_fDWFieldDB.ToolTip"))
        '
        '_fMailPropValRec
        '
        resources.ApplyResources(Me._fMailPropValRec, "_fMailPropValRec")
        Me.ErrorProvider1.SetError(Me._fMailPropValRec, resources.GetString("_fMailPropValRec.Error"))
        Me._fMailPropValRec.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fMailPropValRec, CType(resources.GetObject("_fMailPropValRec.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fMailPropValRec, CType(resources.GetObject("_fMailPropValRec.IconPadding"), Integer))
        Me._fMailPropValRec.Items.AddRange(New Object() {resources.GetString("_fMailPropValRec.Items"), resources.GetString("_fMailPropValRec.Items1"), resources.GetString("_fMailPropValRec.Items2"), resources.GetString("_fMailPropValRec.Items3"), resources.GetString("_fMailPropValRec.Items4"), resources.GetString("_fMailPropValRec.Items5"), resources.GetString("_fMailPropValRec.Items6"), resources.GetString("_fMailPropValRec.Items7"), resources.GetString("_fMailPropValRec.Items8"), resources.GetString("_fMailPropValRec.Items9"), resources.GetString("_fMailPropValRec.Items10"), resources.GetString("_fMailPropValRec.Items11"), resources.GetString("_fMailPropValRec.Items12"), resources.GetString("_fMailPropValRec.Items13"), resources.GetString("_fMailPropValRec.Items14"), resources.GetString("_fMailPropValRec.Items15"), resources.GetString("_fMailPropValRec.Items16"), resources.GetString("_fMailPropValRec.Items17"), resources.GetString("_fMailPropValRec.Items18"), resources.GetString("_fMailPropValRec.Items19"), resources.GetString("_fMailPropValRec.Items20")})
        Me._fMailPropValRec.Name = "_fMailPropValRec"
        Me.ToolTip1.SetToolTip(Me._fMailPropValRec, resources.GetString("_fMailPropValRec.ToolTip"))
        '
        '_btnSave
        '
        resources.ApplyResources(Me._btnSave, "_btnSave")
        Me.ErrorProvider1.SetError(Me._btnSave, resources.GetString("_btnSave.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnSave, CType(resources.GetObject("_btnSave.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnSave, CType(resources.GetObject("_btnSave.IconPadding"), Integer))
        Me._btnSave.Name = "_btnSave"
        Me.ToolTip1.SetToolTip(Me._btnSave, resources.GetString("_btnSave.ToolTip"))
        Me._btnSave.UseVisualStyleBackColor = True
        '
        '_btnSaveAs
        '
        resources.ApplyResources(Me._btnSaveAs, "_btnSaveAs")
        Me.ErrorProvider1.SetError(Me._btnSaveAs, resources.GetString("_btnSaveAs.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me._btnSaveAs, CType(resources.GetObject("_btnSaveAs.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._btnSaveAs, CType(resources.GetObject("_btnSaveAs.IconPadding"), Integer))
        Me._btnSaveAs.Name = "_btnSaveAs"
        Me.ToolTip1.SetToolTip(Me._btnSaveAs, resources.GetString("_btnSaveAs.ToolTip"))
        Me._btnSaveAs.UseVisualStyleBackColor = True
        '
        'FolderBrowserDialog
        '
        resources.ApplyResources(Me.FolderBrowserDialog, "FolderBrowserDialog")
        '
        'UpdateController
        '
        Me.UpdateController.ApplicationId = New System.Guid("00000000-0000-0000-0000-000000000000")
        Me.UpdateController.BypassProxyOnLocal = True
        Me.UpdateController.ElevationType = Kjs.AppLife.Update.Controller.UpdateElevationType.UpdateService
        Me.UpdateController.PublicKeyToken = resources.GetString("UpdateController.PublicKeyToken")
        Me.UpdateController.UpdateLocation = "http://updates.example/downloads/updates/MailConnect/"
        '
        'StatusStrip1
        '
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.ErrorProvider1.SetError(Me.StatusStrip1, resources.GetString("StatusStrip1.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.StatusStrip1, CType(resources.GetObject("StatusStrip1.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.StatusStrip1, CType(resources.GetObject("StatusStrip1.IconPadding"), Integer))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusVersion, Me.ToolStripStatusLabel1, Me.ToolStripStatusLicense, Me.ToolStripStatusLabel2, Me.ToolStripStatusUpdate})
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.SizingGrip = False
        Me.ToolTip1.SetToolTip(Me.StatusStrip1, resources.GetString("StatusStrip1.ToolTip"))
        '
        'ToolStripStatusVersion
        '
        resources.ApplyResources(Me.ToolStripStatusVersion, "ToolStripStatusVersion")
        Me.ToolStripStatusVersion.Name = "ToolStripStatusVersion"
        '
        'ToolStripStatusLabel1
        '
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLicense
        '
        resources.ApplyResources(Me.ToolStripStatusLicense, "ToolStripStatusLicense")
        Me.ToolStripStatusLicense.Name = "ToolStripStatusLicense"
        '
        'ToolStripStatusLabel2
        '
        resources.ApplyResources(Me.ToolStripStatusLabel2, "ToolStripStatusLabel2")
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        '
        'ToolStripStatusUpdate
        '
        resources.ApplyResources(Me.ToolStripStatusUpdate, "ToolStripStatusUpdate")
        Me.ToolStripStatusUpdate.Name = "ToolStripStatusUpdate"
        '
        'G99
        '
        resources.ApplyResources(Me.G99, "G99")
        Me.G99.Controls.Add(Me._fDWFieldRegExError)
        Me.G99.Controls.Add(Me._fDWFieldRegEx)
        Me.G99.Controls.Add(Me._fDWFieldLength)
        Me.G99.Controls.Add(Me._DWFCGUID)
        Me.G99.Controls.Add(Me._fDWFieldDB)
        Me.G99.Controls.Add(Me._fDWFieldType)
        Me.G99.Controls.Add(Me._DWDialogGUID)
        Me.ErrorProvider1.SetError(Me.G99, resources.GetString("G99.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.G99, CType(resources.GetObject("G99.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.G99, CType(resources.GetObject("G99.IconPadding"), Integer))
        Me.G99.Name = "G99"
        Me.G99.TabStop = False
        Me.ToolTip1.SetToolTip(Me.G99, resources.GetString("G99.ToolTip"))
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me._fMailPropValSent)
        Me.GroupBox2.Controls.Add(Me._fMailPropValRec)
        Me.ErrorProvider1.SetError(Me.GroupBox2, resources.GetString("GroupBox2.Error"))
        Me.ErrorProvider1.SetIconAlignment(Me.GroupBox2, CType(resources.GetObject("GroupBox2.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me.GroupBox2, CType(resources.GetObject("GroupBox2.IconPadding"), Integer))
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "mcs"
        resources.ApplyResources(Me.SaveFileDialog, "SaveFileDialog")
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.DefaultExt = "mcs"
        resources.ApplyResources(Me.OpenFileDialog, "OpenFileDialog")
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        resources.ApplyResources(Me.ErrorProvider1, "ErrorProvider1")
        '
        '_fDWFieldLength
        '
        resources.ApplyResources(Me._fDWFieldLength, "_fDWFieldLength")
        Me.ErrorProvider1.SetError(Me._fDWFieldLength, resources.GetString("_fDWFieldLength.Error"))
        Me._fDWFieldLength.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWFieldLength, CType(resources.GetObject("_fDWFieldLength.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWFieldLength, CType(resources.GetObject("_fDWFieldLength.IconPadding"), Integer))
        Me._fDWFieldLength.Name = "_fDWFieldLength"
        Me.ToolTip1.SetToolTip(Me._fDWFieldLength, resources.GetString("_fDWFieldLength.ToolTip"))
        '
        '_fDWFieldRegEx
        '
        resources.ApplyResources(Me._fDWFieldRegEx, "_fDWFieldRegEx")
        Me.ErrorProvider1.SetError(Me._fDWFieldRegEx, resources.GetString("_fDWFieldRegEx.Error"))
        Me._fDWFieldRegEx.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWFieldRegEx, CType(resources.GetObject("_fDWFieldRegEx.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWFieldRegEx, CType(resources.GetObject("_fDWFieldRegEx.IconPadding"), Integer))
        Me._fDWFieldRegEx.Name = "_fDWFieldRegEx"
        Me.ToolTip1.SetToolTip(Me._fDWFieldRegEx, resources.GetString("_fDWFieldRegEx.ToolTip"))
        '
        '_fDWFieldRegExError
        '
        resources.ApplyResources(Me._fDWFieldRegExError, "_fDWFieldRegExError")
        Me.ErrorProvider1.SetError(Me._fDWFieldRegExError, resources.GetString("_fDWFieldRegExError.Error"))
        Me._fDWFieldRegExError.FormattingEnabled = True
        Me.ErrorProvider1.SetIconAlignment(Me._fDWFieldRegExError, CType(resources.GetObject("_fDWFieldRegExError.IconAlignment"), System.Windows.Forms.ErrorIconAlignment))
        Me.ErrorProvider1.SetIconPadding(Me._fDWFieldRegExError, CType(resources.GetObject("_fDWFieldRegExError.IconPadding"), Integer))
        Me._fDWFieldRegExError.Name = "_fDWFieldRegExError"
        Me.ToolTip1.SetToolTip(Me._fDWFieldRegExError, resources.GetString("_fDWFieldRegExError.ToolTip"))
        '
        'fMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._DWSTMPID)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.G99)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._DWWBGUID)
        Me.Controls.Add(Me._btnSaveAs)
        Me.Controls.Add(Me._btnSave)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "fMain"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me._G1.ResumeLayout(False)
        Me._G1.PerformLayout()
        Me._Credentials.ResumeLayout(False)
        Me._Credentials.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.G2.ResumeLayout(False)
        Me.G2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.G9.ResumeLayout(False)
        Me.G9.PerformLayout()
        Me.G8.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.G10.ResumeLayout(False)
        Me.G10.PerformLayout()
        Me.G6.ResumeLayout(False)
        Me.G6.PerformLayout()
        Me.G5.ResumeLayout(False)
        Me.G5.PerformLayout()
        Me.G4.ResumeLayout(False)
        Me.G4.PerformLayout()
        CType(Me.minFileSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.G3.ResumeLayout(False)
        Me.G3.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.G7.ResumeLayout(False)
        Me.G7.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.G99.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
