Namespace SocketServer
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtAliasName As System.Windows.Forms.TextBox
    Friend WithEvents lblSecondaryAdr As System.Windows.Forms.Label
    Friend WithEvents txtPrimaryAdr As System.Windows.Forms.TextBox
    Friend WithEvents lblPrimaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblAliasName As System.Windows.Forms.Label
    Friend WithEvents comboCounters As System.Windows.Forms.ComboBox
    Friend WithEvents boxCountersList As System.Windows.Forms.GroupBox
    Friend WithEvents btnDeleteCounter As System.Windows.Forms.Button
    Friend WithEvents tabCounters As System.Windows.Forms.TabPage
    Friend WithEvents tabReadings As System.Windows.Forms.TabPage
    Friend WithEvents tabConfig As System.Windows.Forms.TabPage
    Friend WithEvents boxCounterSettings As System.Windows.Forms.GroupBox
    Friend WithEvents boxPCCom As System.Windows.Forms.GroupBox
    Friend WithEvents comboCOMBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblCOMBaudRate As System.Windows.Forms.Label
    Friend WithEvents lblCOMPort As System.Windows.Forms.Label
    Friend WithEvents comboCOMPort As System.Windows.Forms.ComboBox
    Friend WithEvents listReadCounters As System.Windows.Forms.ComboBox
    Friend WithEvents btnReadOut As System.Windows.Forms.Button
    Friend WithEvents lstReadings As System.Windows.Forms.ListBox
    Friend WithEvents tabCommand As System.Windows.Forms.TabPage
    Friend WithEvents boxMBusCommand As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnLong As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnShort As System.Windows.Forms.RadioButton
    Friend WithEvents txtCField As System.Windows.Forms.TextBox
    Friend WithEvents txtAField As System.Windows.Forms.TextBox
    Friend WithEvents txtCIField As System.Windows.Forms.TextBox
    Friend WithEvents lblCField As System.Windows.Forms.Label
    Friend WithEvents lblAField As System.Windows.Forms.Label
    Friend WithEvents btnSendGenericCmd As System.Windows.Forms.Button
    Friend WithEvents lblCIField As System.Windows.Forms.Label
    Friend WithEvents rbtnControl As System.Windows.Forms.RadioButton
    Friend WithEvents listCmdCounters As System.Windows.Forms.ComboBox
    Friend WithEvents txtDataField As System.Windows.Forms.TextBox
    Friend WithEvents lblDataField As System.Windows.Forms.Label
    Friend WithEvents boxManagement As System.Windows.Forms.GroupBox
    Friend WithEvents btnNewCounter As System.Windows.Forms.Button
    Friend WithEvents btnChangeCounter As System.Windows.Forms.Button
    Friend WithEvents listConfigCounters As System.Windows.Forms.ComboBox
    Friend WithEvents txtCfgPrimaryAdr As System.Windows.Forms.TextBox
    Friend WithEvents btnSendCfgCmd As System.Windows.Forms.Button
    Friend WithEvents lblSetPrimaryAdr As System.Windows.Forms.RadioButton
    Friend WithEvents lblSetSecondaryAdr As System.Windows.Forms.RadioButton
    Friend WithEvents lblSetBaudRate As System.Windows.Forms.RadioButton
    Friend WithEvents lblSetDateTime As System.Windows.Forms.RadioButton
    Friend WithEvents lblSetManufacturer As System.Windows.Forms.RadioButton
    Friend WithEvents txtCfgS1Adr As System.Windows.Forms.TextBox
    Friend WithEvents listCfgBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents pickerCfgDateTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtCfgManufacturer As System.Windows.Forms.TextBox
    Friend WithEvents lblCurSecondaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblCurPrimaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblCfgCurInfo As System.Windows.Forms.Label
    Friend WithEvents lblDetails As System.Windows.Forms.Label
    Friend WithEvents lblReadPrimaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblReadSecondaryAdr As System.Windows.Forms.Label
    Friend WithEvents lblManuf As System.Windows.Forms.Label
    Friend WithEvents lblMedium As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblMediumValue As System.Windows.Forms.Label
    Friend WithEvents lblManufValue As System.Windows.Forms.Label
    Friend WithEvents lblVersionValue As System.Windows.Forms.Label
    Friend WithEvents lblStatusValue As System.Windows.Forms.Label
    Friend WithEvents btnStoreManufacturer As System.Windows.Forms.Button
    Friend WithEvents lblRepeat As System.Windows.Forms.Label
    Friend WithEvents chkRepeat As System.Windows.Forms.CheckBox
    Friend WithEvents lblEvery As System.Windows.Forms.Label
    Friend WithEvents txtEvery As System.Windows.Forms.TextBox
    Friend WithEvents picDordanor As System.Windows.Forms.PictureBox
    Friend WithEvents picAlsara As System.Windows.Forms.PictureBox
    Friend WithEvents picLanvovex As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabCounters = New System.Windows.Forms.TabPage()
        Me.tabReadings = New System.Windows.Forms.TabPage()
        Me.tabConfig = New System.Windows.Forms.TabPage()
        Me.tabCommand = New System.Windows.Forms.TabPage()
        Me.tabMonitor = New System.Windows.Forms.TabPage()
        Me.tabStorage = New System.Windows.Forms.TabPage()
        Me.boxCountersList = New System.Windows.Forms.GroupBox()
        Me.lblCounterList = New System.Windows.Forms.Label()
        Me.comboCounters = New System.Windows.Forms.ComboBox()
        Me.lblAliasName = New System.Windows.Forms.Label()
        Me.txtAliasName = New System.Windows.Forms.TextBox()
        Me.lblPrimaryAdr = New System.Windows.Forms.Label()
        Me.txtPrimaryAdr = New System.Windows.Forms.TextBox()
        Me.lblSecondaryAdr = New System.Windows.Forms.Label()
        Me.txtS1Adr = New System.Windows.Forms.TextBox()
        Me.boxManagement = New System.Windows.Forms.GroupBox()
        Me.btnNewCounter = New System.Windows.Forms.Button()
        Me.btnChangeCounter = New System.Windows.Forms.Button()
        Me.btnDeleteCounter = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.boxSearch = New System.Windows.Forms.GroupBox()
        Me.lblSearchTesting = New System.Windows.Forms.Label()
        Me.lblSearchAdr = New System.Windows.Forms.Label()
        Me.lblSearchInterfaceID = New System.Windows.Forms.Label()
        Me.lblSearchSecondaryAdr = New System.Windows.Forms.Label()
        Me.lblSearchAlias = New System.Windows.Forms.Label()
        Me.txtSearchAlias = New System.Windows.Forms.TextBox()
        Me.btnStartSearch = New System.Windows.Forms.Button()
        Me.btnStopSearch = New System.Windows.Forms.Button()
        Me.btnAddFoundCounter = New System.Windows.Forms.Button()
        Me.picEcs = New System.Windows.Forms.PictureBox()
        Me.picJanitza = New System.Windows.Forms.PictureBox()
        Me.picIskra = New System.Windows.Forms.PictureBox()
        Me.picSiemens = New System.Windows.Forms.PictureBox()
        Me.picDordanor = New System.Windows.Forms.PictureBox()
        Me.picAlsara = New System.Windows.Forms.PictureBox()
        Me.picLanvovex = New System.Windows.Forms.PictureBox()
        Me.listReadCounters = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblReadPrimaryAdr = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblReadSecondaryAdr = New System.Windows.Forms.Label()
        Me.btnReadOut = New System.Windows.Forms.Button()
        Me.lstReadings = New System.Windows.Forms.ListBox()
        Me.lblDetails = New System.Windows.Forms.Label()
        Me.lblInterfaceType = New System.Windows.Forms.Label()
        Me.lblManuf = New System.Windows.Forms.Label()
        Me.lblManufValue = New System.Windows.Forms.Label()
        Me.lblMedium = New System.Windows.Forms.Label()
        Me.lblMediumValue = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblVersionValue = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblStatusValue = New System.Windows.Forms.Label()
        Me.chkRepeat = New System.Windows.Forms.CheckBox()
        Me.lblRepeat = New System.Windows.Forms.Label()
        Me.lblEvery = New System.Windows.Forms.Label()
        Me.txtEvery = New System.Windows.Forms.TextBox()
        Me.lblSecs = New System.Windows.Forms.Label()
        Me.chkTestMode = New System.Windows.Forms.CheckBox()
        Me.lblTestReport = New System.Windows.Forms.Label()
        Me.lblErrorMsg = New System.Windows.Forms.Label()
        Me.boxPCCom = New System.Windows.Forms.GroupBox()
        Me.lblCOMPort = New System.Windows.Forms.Label()
        Me.comboCOMPort = New System.Windows.Forms.ComboBox()
        Me.lblCOMBaudRate = New System.Windows.Forms.Label()
        Me.comboCOMBaudRate = New System.Windows.Forms.ComboBox()
        Me.boxCounterSettings = New System.Windows.Forms.GroupBox()
        Me.listConfigCounters = New System.Windows.Forms.ComboBox()
        Me.lblCfgCurInfo = New System.Windows.Forms.Label()
        Me.lblCurPrimaryAdr = New System.Windows.Forms.Label()
        Me.lblCurSecondaryAdr = New System.Windows.Forms.Label()
        Me.lblSetPrimaryAdr = New System.Windows.Forms.RadioButton()
        Me.txtCfgPrimaryAdr = New System.Windows.Forms.TextBox()
        Me.lblSetSecondaryAdr = New System.Windows.Forms.RadioButton()
        Me.txtCfgS1Adr = New System.Windows.Forms.TextBox()
        Me.lblSetBaudRate = New System.Windows.Forms.RadioButton()
        Me.listCfgBaudRate = New System.Windows.Forms.ComboBox()
        Me.lblSetDateTime = New System.Windows.Forms.RadioButton()
        Me.pickerCfgDateTime = New System.Windows.Forms.DateTimePicker()
        Me.lblSetManufacturer = New System.Windows.Forms.RadioButton()
        Me.txtCfgManufacturer = New System.Windows.Forms.TextBox()
        Me.btnStoreManufacturer = New System.Windows.Forms.Button()
        Me.btnSendCfgCmd = New System.Windows.Forms.Button()
        Me.boxSetInterfaceType = New System.Windows.Forms.GroupBox()
        Me.rbtnSetAnalyzer = New System.Windows.Forms.RadioButton()
        Me.rbtnSetEmeter = New System.Windows.Forms.RadioButton()
        Me.btnSetType = New System.Windows.Forms.Button()
        Me.listCmdCounters = New System.Windows.Forms.ComboBox()
        Me.lblCmdDetails = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblCmdPrimaryAdr = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblCmdSecondaryAdr = New System.Windows.Forms.Label()
        Me.boxEnergy = New System.Windows.Forms.GroupBox()
        Me.chkResetActiveEnergy = New System.Windows.Forms.CheckBox()
        Me.chkResetReactiveEnergy = New System.Windows.Forms.CheckBox()
        Me.btnResetEnergy = New System.Windows.Forms.Button()
        Me.boxMaintenance = New System.Windows.Forms.GroupBox()
        Me.lblInit = New System.Windows.Forms.Label()
        Me.btnInit = New System.Windows.Forms.Button()
        Me.boxParameterSet = New System.Windows.Forms.GroupBox()
        Me.rbtnParAll = New System.Windows.Forms.RadioButton()
        Me.rbtnParPower = New System.Windows.Forms.RadioButton()
        Me.rbtnParEnergy = New System.Windows.Forms.RadioButton()
        Me.btnParConfig = New System.Windows.Forms.Button()
        Me.boxMBusCommand = New System.Windows.Forms.GroupBox()
        Me.rbtnShort = New System.Windows.Forms.RadioButton()
        Me.rbtnControl = New System.Windows.Forms.RadioButton()
        Me.rbtnLong = New System.Windows.Forms.RadioButton()
        Me.lblCField = New System.Windows.Forms.Label()
        Me.txtCField = New System.Windows.Forms.TextBox()
        Me.lblAField = New System.Windows.Forms.Label()
        Me.txtAField = New System.Windows.Forms.TextBox()
        Me.lblCIField = New System.Windows.Forms.Label()
        Me.txtCIField = New System.Windows.Forms.TextBox()
        Me.lblDataField = New System.Windows.Forms.Label()
        Me.txtDataField = New System.Windows.Forms.TextBox()
        Me.btnSendGenericCmd = New System.Windows.Forms.Button()
        Me.lstStatus = New System.Windows.Forms.ListBox()
        Me.lblStartStorage = New System.Windows.Forms.Label()
        Me.pickerStartTime = New System.Windows.Forms.DateTimePicker()
        Me.lblStopStorage = New System.Windows.Forms.Label()
        Me.pickerStopTime = New System.Windows.Forms.DateTimePicker()
        Me.chkEnable = New System.Windows.Forms.CheckBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.lblStorageState = New System.Windows.Forms.Label()
        Me.boxAdvancedSettings = New System.Windows.Forms.GroupBox()
        Me.lblDecSeparator = New System.Windows.Forms.Label()
        Me.rbtnComma = New System.Windows.Forms.RadioButton()
        Me.rbtnDot = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.TabControl1.SuspendLayout()
        Me.tabCounters.SuspendLayout()
        Me.tabReadings.SuspendLayout()
        Me.tabConfig.SuspendLayout()
        Me.tabCommand.SuspendLayout()
        Me.tabMonitor.SuspendLayout()
        Me.tabStorage.SuspendLayout()
        Me.boxCountersList.SuspendLayout()
        Me.boxManagement.SuspendLayout()
        Me.boxSearch.SuspendLayout()
        Me.boxPCCom.SuspendLayout()
        Me.boxCounterSettings.SuspendLayout()
        Me.boxSetInterfaceType.SuspendLayout()
        Me.boxEnergy.SuspendLayout()
        Me.boxMaintenance.SuspendLayout()
        Me.boxParameterSet.SuspendLayout()
        Me.boxMBusCommand.SuspendLayout()
        Me.boxAdvancedSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabCounters)
        Me.TabControl1.Controls.Add(Me.tabReadings)
        Me.TabControl1.Controls.Add(Me.tabConfig)
        Me.TabControl1.Controls.Add(Me.tabCommand)
        Me.TabControl1.Controls.Add(Me.tabMonitor)
        Me.TabControl1.Controls.Add(Me.tabStorage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(624, 472)
        Me.TabControl1.TabIndex = 0
        '
        'tabCounters
        '
        Me.tabCounters.Controls.Add(Me.boxCountersList)
        Me.tabCounters.Controls.Add(Me.boxManagement)
        Me.tabCounters.Controls.Add(Me.boxSearch)
        Me.tabCounters.Controls.Add(Me.picEcs)
        Me.tabCounters.Controls.Add(Me.picJanitza)
        Me.tabCounters.Controls.Add(Me.picIskra)
        Me.tabCounters.Controls.Add(Me.picSiemens)
        Me.tabCounters.Controls.Add(Me.picDordanor)
        Me.tabCounters.Controls.Add(Me.picAlsara)
        Me.tabCounters.Controls.Add(Me.picLanvovex)
        Me.tabCounters.Location = New System.Drawing.Point(4, 22)
        Me.tabCounters.Name = "tabCounters"
        Me.tabCounters.Size = New System.Drawing.Size(616, 446)
        Me.tabCounters.TabIndex = 0
        Me.tabCounters.UseVisualStyleBackColor = True
        '
        'tabReadings
        '
        Me.tabReadings.Controls.Add(Me.listReadCounters)
        Me.tabReadings.Controls.Add(Me.Label4)
        Me.tabReadings.Controls.Add(Me.lblReadPrimaryAdr)
        Me.tabReadings.Controls.Add(Me.Label5)
        Me.tabReadings.Controls.Add(Me.lblReadSecondaryAdr)
        Me.tabReadings.Controls.Add(Me.btnReadOut)
        Me.tabReadings.Controls.Add(Me.lstReadings)
        Me.tabReadings.Controls.Add(Me.lblDetails)
        Me.tabReadings.Controls.Add(Me.lblInterfaceType)
        Me.tabReadings.Controls.Add(Me.lblManuf)
        Me.tabReadings.Controls.Add(Me.lblManufValue)
        Me.tabReadings.Controls.Add(Me.lblMedium)
        Me.tabReadings.Controls.Add(Me.lblMediumValue)
        Me.tabReadings.Controls.Add(Me.lblVersion)
        Me.tabReadings.Controls.Add(Me.lblVersionValue)
        Me.tabReadings.Controls.Add(Me.lblStatus)
        Me.tabReadings.Controls.Add(Me.lblStatusValue)
        Me.tabReadings.Controls.Add(Me.chkRepeat)
        Me.tabReadings.Controls.Add(Me.lblRepeat)
        Me.tabReadings.Controls.Add(Me.lblEvery)
        Me.tabReadings.Controls.Add(Me.txtEvery)
        Me.tabReadings.Controls.Add(Me.lblSecs)
        Me.tabReadings.Controls.Add(Me.chkTestMode)
        Me.tabReadings.Controls.Add(Me.lblTestReport)
        Me.tabReadings.Controls.Add(Me.lblErrorMsg)
        Me.tabReadings.Location = New System.Drawing.Point(4, 22)
        Me.tabReadings.Name = "tabReadings"
        Me.tabReadings.Size = New System.Drawing.Size(616, 446)
        Me.tabReadings.TabIndex = 1
        Me.tabReadings.UseVisualStyleBackColor = True
        '
        'tabConfig
        '
        Me.tabConfig.Controls.Add(Me.boxPCCom)
        Me.tabConfig.Controls.Add(Me.boxCounterSettings)
        Me.tabConfig.Controls.Add(Me.boxSetInterfaceType)
        Me.tabConfig.Location = New System.Drawing.Point(4, 22)
        Me.tabConfig.Name = "tabConfig"
        Me.tabConfig.Size = New System.Drawing.Size(616, 446)
        Me.tabConfig.TabIndex = 2
        Me.tabConfig.UseVisualStyleBackColor = True
        '
        'tabCommand
        '
        Me.tabCommand.Controls.Add(Me.listCmdCounters)
        Me.tabCommand.Controls.Add(Me.lblCmdDetails)
        Me.tabCommand.Controls.Add(Me.Label6)
        Me.tabCommand.Controls.Add(Me.lblCmdPrimaryAdr)
        Me.tabCommand.Controls.Add(Me.Label7)
        Me.tabCommand.Controls.Add(Me.lblCmdSecondaryAdr)
        Me.tabCommand.Controls.Add(Me.boxEnergy)
        Me.tabCommand.Controls.Add(Me.boxMaintenance)
        Me.tabCommand.Controls.Add(Me.boxParameterSet)
        Me.tabCommand.Controls.Add(Me.boxMBusCommand)
        Me.tabCommand.Location = New System.Drawing.Point(4, 22)
        Me.tabCommand.Name = "tabCommand"
        Me.tabCommand.Size = New System.Drawing.Size(616, 446)
        Me.tabCommand.TabIndex = 3
        Me.tabCommand.UseVisualStyleBackColor = True
        '
        'tabMonitor
        '
        Me.tabMonitor.Controls.Add(Me.lstStatus)
        Me.tabMonitor.Location = New System.Drawing.Point(4, 22)
        Me.tabMonitor.Name = "tabMonitor"
        Me.tabMonitor.Size = New System.Drawing.Size(616, 446)
        Me.tabMonitor.TabIndex = 4
        Me.tabMonitor.UseVisualStyleBackColor = True
        '
        'tabStorage
        '
        Me.tabStorage.Controls.Add(Me.lblStartStorage)
        Me.tabStorage.Controls.Add(Me.pickerStartTime)
        Me.tabStorage.Controls.Add(Me.lblStopStorage)
        Me.tabStorage.Controls.Add(Me.pickerStopTime)
        Me.tabStorage.Controls.Add(Me.chkEnable)
        Me.tabStorage.Controls.Add(Me.btnStart)
        Me.tabStorage.Controls.Add(Me.btnStop)
        Me.tabStorage.Controls.Add(Me.lblStorageState)
        Me.tabStorage.Controls.Add(Me.boxAdvancedSettings)
        Me.tabStorage.Location = New System.Drawing.Point(4, 22)
        Me.tabStorage.Name = "tabStorage"
        Me.tabStorage.Size = New System.Drawing.Size(616, 446)
        Me.tabStorage.TabIndex = 5
        Me.tabStorage.UseVisualStyleBackColor = True
        '
        'boxCountersList
        '
        Me.boxCountersList.Controls.Add(Me.lblCounterList)
        Me.boxCountersList.Controls.Add(Me.comboCounters)
        Me.boxCountersList.Controls.Add(Me.lblAliasName)
        Me.boxCountersList.Controls.Add(Me.txtAliasName)
        Me.boxCountersList.Controls.Add(Me.lblPrimaryAdr)
        Me.boxCountersList.Controls.Add(Me.txtPrimaryAdr)
        Me.boxCountersList.Controls.Add(Me.lblSecondaryAdr)
        Me.boxCountersList.Controls.Add(Me.txtS1Adr)
        Me.boxCountersList.Location = New System.Drawing.Point(8, 8)
        Me.boxCountersList.Name = "boxCountersList"
        Me.boxCountersList.Size = New System.Drawing.Size(296, 146)
        Me.boxCountersList.TabIndex = 0
        '
        'lblCounterList
        '
        Me.lblCounterList.Location = New System.Drawing.Point(12, 24)
        Me.lblCounterList.Name = "lblCounterList"
        Me.lblCounterList.Size = New System.Drawing.Size(104, 16)
        Me.lblCounterList.TabIndex = 0
        '
        'comboCounters
        '
        Me.comboCounters.Location = New System.Drawing.Point(120, 20)
        Me.comboCounters.Name = "comboCounters"
        Me.comboCounters.Size = New System.Drawing.Size(164, 21)
        Me.comboCounters.TabIndex = 1
        '
        'lblAliasName
        '
        Me.lblAliasName.Location = New System.Drawing.Point(12, 54)
        Me.lblAliasName.Name = "lblAliasName"
        Me.lblAliasName.Size = New System.Drawing.Size(104, 16)
        Me.lblAliasName.TabIndex = 2
        '
        'txtAliasName
        '
        Me.txtAliasName.Location = New System.Drawing.Point(120, 52)
        Me.txtAliasName.Name = "txtAliasName"
        Me.txtAliasName.Size = New System.Drawing.Size(164, 20)
        Me.txtAliasName.TabIndex = 3
        '
        'lblPrimaryAdr
        '
        Me.lblPrimaryAdr.Location = New System.Drawing.Point(12, 84)
        Me.lblPrimaryAdr.Name = "lblPrimaryAdr"
        Me.lblPrimaryAdr.Size = New System.Drawing.Size(104, 16)
        Me.lblPrimaryAdr.TabIndex = 4
        '
        'txtPrimaryAdr
        '
        Me.txtPrimaryAdr.Location = New System.Drawing.Point(120, 82)
        Me.txtPrimaryAdr.MaxLength = 3
        Me.txtPrimaryAdr.Name = "txtPrimaryAdr"
        Me.txtPrimaryAdr.Size = New System.Drawing.Size(60, 20)
        Me.txtPrimaryAdr.TabIndex = 5
        '
        'lblSecondaryAdr
        '
        Me.lblSecondaryAdr.Location = New System.Drawing.Point(12, 114)
        Me.lblSecondaryAdr.Name = "lblSecondaryAdr"
        Me.lblSecondaryAdr.Size = New System.Drawing.Size(104, 16)
        Me.lblSecondaryAdr.TabIndex = 6
        '
        'txtS1Adr
        '
        Me.txtS1Adr.Location = New System.Drawing.Point(120, 112)
        Me.txtS1Adr.MaxLength = 8
        Me.txtS1Adr.Name = "txtS1Adr"
        Me.txtS1Adr.Size = New System.Drawing.Size(100, 20)
        Me.txtS1Adr.TabIndex = 7
        '
        'boxManagement
        '
        Me.boxManagement.Controls.Add(Me.btnNewCounter)
        Me.boxManagement.Controls.Add(Me.btnChangeCounter)
        Me.boxManagement.Controls.Add(Me.btnDeleteCounter)
        Me.boxManagement.Controls.Add(Me.btnImport)
        Me.boxManagement.Controls.Add(Me.btnExport)
        Me.boxManagement.Location = New System.Drawing.Point(312, 8)
        Me.boxManagement.Name = "boxManagement"
        Me.boxManagement.Size = New System.Drawing.Size(292, 146)
        Me.boxManagement.TabIndex = 1
        '
        'btnNewCounter
        '
        Me.btnNewCounter.Location = New System.Drawing.Point(12, 24)
        Me.btnNewCounter.Name = "btnNewCounter"
        Me.btnNewCounter.Size = New System.Drawing.Size(84, 28)
        Me.btnNewCounter.TabIndex = 0
        '
        'btnChangeCounter
        '
        Me.btnChangeCounter.Location = New System.Drawing.Point(104, 24)
        Me.btnChangeCounter.Name = "btnChangeCounter"
        Me.btnChangeCounter.Size = New System.Drawing.Size(84, 28)
        Me.btnChangeCounter.TabIndex = 1
        '
        'btnDeleteCounter
        '
        Me.btnDeleteCounter.Location = New System.Drawing.Point(196, 24)
        Me.btnDeleteCounter.Name = "btnDeleteCounter"
        Me.btnDeleteCounter.Size = New System.Drawing.Size(84, 28)
        Me.btnDeleteCounter.TabIndex = 2
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(12, 100)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(84, 28)
        Me.btnImport.TabIndex = 3
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(104, 100)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(84, 28)
        Me.btnExport.TabIndex = 4
        '
        'boxSearch
        '
        Me.boxSearch.Controls.Add(Me.lblSearchTesting)
        Me.boxSearch.Controls.Add(Me.lblSearchAdr)
        Me.boxSearch.Controls.Add(Me.lblSearchInterfaceID)
        Me.boxSearch.Controls.Add(Me.lblSearchSecondaryAdr)
        Me.boxSearch.Controls.Add(Me.lblSearchAlias)
        Me.boxSearch.Controls.Add(Me.txtSearchAlias)
        Me.boxSearch.Controls.Add(Me.btnStartSearch)
        Me.boxSearch.Controls.Add(Me.btnStopSearch)
        Me.boxSearch.Controls.Add(Me.btnAddFoundCounter)
        Me.boxSearch.Location = New System.Drawing.Point(8, 162)
        Me.boxSearch.Name = "boxSearch"
        Me.boxSearch.Size = New System.Drawing.Size(596, 122)
        Me.boxSearch.TabIndex = 2
        '
        'lblSearchTesting
        '
        Me.lblSearchTesting.Location = New System.Drawing.Point(12, 26)
        Me.lblSearchTesting.Name = "lblSearchTesting"
        Me.lblSearchTesting.Size = New System.Drawing.Size(130, 16)
        Me.lblSearchTesting.TabIndex = 0
        '
        'lblSearchAdr
        '
        Me.lblSearchAdr.Location = New System.Drawing.Point(150, 26)
        Me.lblSearchAdr.Name = "lblSearchAdr"
        Me.lblSearchAdr.Size = New System.Drawing.Size(60, 16)
        Me.lblSearchAdr.TabIndex = 1
        Me.lblSearchAdr.Text = "000"
        '
        'lblSearchInterfaceID
        '
        Me.lblSearchInterfaceID.Location = New System.Drawing.Point(12, 54)
        Me.lblSearchInterfaceID.Name = "lblSearchInterfaceID"
        Me.lblSearchInterfaceID.Size = New System.Drawing.Size(130, 16)
        Me.lblSearchInterfaceID.TabIndex = 2
        '
        'lblSearchSecondaryAdr
        '
        Me.lblSearchSecondaryAdr.Location = New System.Drawing.Point(150, 54)
        Me.lblSearchSecondaryAdr.Name = "lblSearchSecondaryAdr"
        Me.lblSearchSecondaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblSearchSecondaryAdr.TabIndex = 3
        Me.lblSearchSecondaryAdr.Text = "*"
        '
        'lblSearchAlias
        '
        Me.lblSearchAlias.Location = New System.Drawing.Point(12, 86)
        Me.lblSearchAlias.Name = "lblSearchAlias"
        Me.lblSearchAlias.Size = New System.Drawing.Size(130, 16)
        Me.lblSearchAlias.TabIndex = 4
        '
        'txtSearchAlias
        '
        Me.txtSearchAlias.Enabled = False
        Me.txtSearchAlias.Location = New System.Drawing.Point(150, 84)
        Me.txtSearchAlias.Name = "txtSearchAlias"
        Me.txtSearchAlias.Size = New System.Drawing.Size(160, 20)
        Me.txtSearchAlias.TabIndex = 5
        '
        'btnStartSearch
        '
        Me.btnStartSearch.Location = New System.Drawing.Point(400, 20)
        Me.btnStartSearch.Name = "btnStartSearch"
        Me.btnStartSearch.Size = New System.Drawing.Size(90, 28)
        Me.btnStartSearch.TabIndex = 6
        '
        'btnStopSearch
        '
        Me.btnStopSearch.Enabled = False
        Me.btnStopSearch.Location = New System.Drawing.Point(496, 20)
        Me.btnStopSearch.Name = "btnStopSearch"
        Me.btnStopSearch.Size = New System.Drawing.Size(90, 28)
        Me.btnStopSearch.TabIndex = 7
        '
        'btnAddFoundCounter
        '
        Me.btnAddFoundCounter.Enabled = False
        Me.btnAddFoundCounter.Location = New System.Drawing.Point(400, 80)
        Me.btnAddFoundCounter.Name = "btnAddFoundCounter"
        Me.btnAddFoundCounter.Size = New System.Drawing.Size(90, 28)
        Me.btnAddFoundCounter.TabIndex = 8
        '
        'picEcs
        '
        Me.picEcs.Location = New System.Drawing.Point(8, 292)
        Me.picEcs.Name = "picEcs"
        Me.picEcs.Size = New System.Drawing.Size(160, 60)
        Me.picEcs.TabStop = False
        Me.picEcs.Visible = False
        '
        'picJanitza
        '
        Me.picJanitza.Location = New System.Drawing.Point(8, 292)
        Me.picJanitza.Name = "picJanitza"
        Me.picJanitza.Size = New System.Drawing.Size(160, 60)
        Me.picJanitza.TabStop = False
        Me.picJanitza.Visible = False
        '
        'picIskra
        '
        Me.picIskra.Location = New System.Drawing.Point(8, 292)
        Me.picIskra.Name = "picIskra"
        Me.picIskra.Size = New System.Drawing.Size(160, 60)
        Me.picIskra.TabStop = False
        Me.picIskra.Visible = False
        '
        'picSiemens
        '
        Me.picSiemens.Location = New System.Drawing.Point(8, 292)
        Me.picSiemens.Name = "picSiemens"
        Me.picSiemens.Size = New System.Drawing.Size(160, 60)
        Me.picSiemens.TabStop = False
        Me.picSiemens.Visible = False
        '
        'picDordanor
        '
        Me.picDordanor.Location = New System.Drawing.Point(8, 292)
        Me.picDordanor.Name = "picDordanor"
        Me.picDordanor.Size = New System.Drawing.Size(160, 60)
        Me.picDordanor.TabStop = False
        Me.picDordanor.Visible = False
        '
        'picAlsara
        '
        Me.picAlsara.Location = New System.Drawing.Point(8, 292)
        Me.picAlsara.Name = "picAlsara"
        Me.picAlsara.Size = New System.Drawing.Size(160, 60)
        Me.picAlsara.TabStop = False
        Me.picAlsara.Visible = False
        '
        'picLanvovex
        '
        Me.picLanvovex.Location = New System.Drawing.Point(8, 292)
        Me.picLanvovex.Name = "picLanvovex"
        Me.picLanvovex.Size = New System.Drawing.Size(160, 60)
        Me.picLanvovex.TabStop = False
        Me.picLanvovex.Visible = False
        '
        'listReadCounters
        '
        Me.listReadCounters.Location = New System.Drawing.Point(12, 14)
        Me.listReadCounters.Name = "listReadCounters"
        Me.listReadCounters.Size = New System.Drawing.Size(170, 21)
        Me.listReadCounters.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(200, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 16)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Primary address:"
        '
        'lblReadPrimaryAdr
        '
        Me.lblReadPrimaryAdr.Location = New System.Drawing.Point(324, 10)
        Me.lblReadPrimaryAdr.Name = "lblReadPrimaryAdr"
        Me.lblReadPrimaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblReadPrimaryAdr.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(200, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 16)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Secondary address:"
        '
        'lblReadSecondaryAdr
        '
        Me.lblReadSecondaryAdr.Location = New System.Drawing.Point(324, 30)
        Me.lblReadSecondaryAdr.Name = "lblReadSecondaryAdr"
        Me.lblReadSecondaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblReadSecondaryAdr.TabIndex = 4
        '
        'btnReadOut
        '
        Me.btnReadOut.Enabled = False
        Me.btnReadOut.Location = New System.Drawing.Point(496, 12)
        Me.btnReadOut.Name = "btnReadOut"
        Me.btnReadOut.Size = New System.Drawing.Size(100, 28)
        Me.btnReadOut.TabIndex = 5
        '
        'lstReadings
        '
        Me.lstReadings.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lstReadings.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.lstReadings.HorizontalScrollbar = True
        Me.lstReadings.Location = New System.Drawing.Point(12, 56)
        Me.lstReadings.Name = "lstReadings"
        Me.lstReadings.Size = New System.Drawing.Size(384, 290)
        Me.lstReadings.TabIndex = 6
        '
        'lblDetails
        '
        Me.lblDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblDetails.Location = New System.Drawing.Point(408, 56)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.Size = New System.Drawing.Size(188, 16)
        Me.lblDetails.TabIndex = 7
        '
        'lblInterfaceType
        '
        Me.lblInterfaceType.Location = New System.Drawing.Point(408, 76)
        Me.lblInterfaceType.Name = "lblInterfaceType"
        Me.lblInterfaceType.Size = New System.Drawing.Size(188, 16)
        Me.lblInterfaceType.TabIndex = 8
        '
        'lblManuf
        '
        Me.lblManuf.Location = New System.Drawing.Point(408, 100)
        Me.lblManuf.Name = "lblManuf"
        Me.lblManuf.Size = New System.Drawing.Size(90, 16)
        Me.lblManuf.TabIndex = 9
        '
        'lblManufValue
        '
        Me.lblManufValue.Location = New System.Drawing.Point(500, 100)
        Me.lblManufValue.Name = "lblManufValue"
        Me.lblManufValue.Size = New System.Drawing.Size(96, 16)
        Me.lblManufValue.TabIndex = 10
        '
        'lblMedium
        '
        Me.lblMedium.Location = New System.Drawing.Point(408, 120)
        Me.lblMedium.Name = "lblMedium"
        Me.lblMedium.Size = New System.Drawing.Size(90, 16)
        Me.lblMedium.TabIndex = 11
        '
        'lblMediumValue
        '
        Me.lblMediumValue.Location = New System.Drawing.Point(500, 120)
        Me.lblMediumValue.Name = "lblMediumValue"
        Me.lblMediumValue.Size = New System.Drawing.Size(96, 16)
        Me.lblMediumValue.TabIndex = 12
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(408, 140)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(90, 16)
        Me.lblVersion.TabIndex = 13
        '
        'lblVersionValue
        '
        Me.lblVersionValue.Location = New System.Drawing.Point(500, 140)
        Me.lblVersionValue.Name = "lblVersionValue"
        Me.lblVersionValue.Size = New System.Drawing.Size(96, 16)
        Me.lblVersionValue.TabIndex = 14
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(408, 160)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(90, 16)
        Me.lblStatus.TabIndex = 15
        '
        'lblStatusValue
        '
        Me.lblStatusValue.Location = New System.Drawing.Point(408, 180)
        Me.lblStatusValue.Name = "lblStatusValue"
        Me.lblStatusValue.Size = New System.Drawing.Size(188, 30)
        Me.lblStatusValue.TabIndex = 16
        '
        'chkRepeat
        '
        Me.chkRepeat.Location = New System.Drawing.Point(408, 228)
        Me.chkRepeat.Name = "chkRepeat"
        Me.chkRepeat.Size = New System.Drawing.Size(18, 20)
        Me.chkRepeat.TabIndex = 17
        '
        'lblRepeat
        '
        Me.lblRepeat.Location = New System.Drawing.Point(428, 231)
        Me.lblRepeat.Name = "lblRepeat"
        Me.lblRepeat.Size = New System.Drawing.Size(160, 16)
        Me.lblRepeat.TabIndex = 18
        '
        'lblEvery
        '
        Me.lblEvery.Enabled = False
        Me.lblEvery.Location = New System.Drawing.Point(408, 256)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.Size = New System.Drawing.Size(50, 16)
        Me.lblEvery.TabIndex = 19
        '
        'txtEvery
        '
        Me.txtEvery.Enabled = False
        Me.txtEvery.Location = New System.Drawing.Point(460, 254)
        Me.txtEvery.MaxLength = 4
        Me.txtEvery.Name = "txtEvery"
        Me.txtEvery.Size = New System.Drawing.Size(50, 20)
        Me.txtEvery.TabIndex = 20
        '
        'lblSecs
        '
        Me.lblSecs.Enabled = False
        Me.lblSecs.Location = New System.Drawing.Point(514, 256)
        Me.lblSecs.Name = "lblSecs"
        Me.lblSecs.Size = New System.Drawing.Size(40, 16)
        Me.lblSecs.TabIndex = 21
        Me.lblSecs.Text = "s"
        '
        'chkTestMode
        '
        Me.chkTestMode.Location = New System.Drawing.Point(408, 290)
        Me.chkTestMode.Name = "chkTestMode"
        Me.chkTestMode.Size = New System.Drawing.Size(188, 20)
        Me.chkTestMode.TabIndex = 22
        Me.chkTestMode.Text = "Test mode"
        '
        'lblTestReport
        '
        Me.lblTestReport.Location = New System.Drawing.Point(12, 356)
        Me.lblTestReport.Name = "lblTestReport"
        Me.lblTestReport.Size = New System.Drawing.Size(592, 16)
        Me.lblTestReport.TabIndex = 23
        '
        'lblErrorMsg
        '
        Me.lblErrorMsg.ForeColor = System.Drawing.Color.Red
        Me.lblErrorMsg.Location = New System.Drawing.Point(12, 378)
        Me.lblErrorMsg.Name = "lblErrorMsg"
        Me.lblErrorMsg.Size = New System.Drawing.Size(592, 16)
        Me.lblErrorMsg.TabIndex = 24
        '
        'boxPCCom
        '
        Me.boxPCCom.Controls.Add(Me.lblCOMPort)
        Me.boxPCCom.Controls.Add(Me.comboCOMPort)
        Me.boxPCCom.Controls.Add(Me.lblCOMBaudRate)
        Me.boxPCCom.Controls.Add(Me.comboCOMBaudRate)
        Me.boxPCCom.Location = New System.Drawing.Point(8, 8)
        Me.boxPCCom.Name = "boxPCCom"
        Me.boxPCCom.Size = New System.Drawing.Size(596, 56)
        Me.boxPCCom.TabIndex = 0
        '
        'lblCOMPort
        '
        Me.lblCOMPort.Location = New System.Drawing.Point(12, 26)
        Me.lblCOMPort.Name = "lblCOMPort"
        Me.lblCOMPort.Size = New System.Drawing.Size(90, 16)
        Me.lblCOMPort.TabIndex = 0
        '
        'comboCOMPort
        '
        Me.comboCOMPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCOMPort.Items.AddRange(New Object() {"COM1", "COM2", "COM3", "COM4", "COM5", "COM6", "COM7", "COM8"})
        Me.comboCOMPort.Location = New System.Drawing.Point(104, 22)
        Me.comboCOMPort.Name = "comboCOMPort"
        Me.comboCOMPort.Size = New System.Drawing.Size(90, 21)
        Me.comboCOMPort.TabIndex = 1
        '
        'lblCOMBaudRate
        '
        Me.lblCOMBaudRate.Location = New System.Drawing.Point(240, 26)
        Me.lblCOMBaudRate.Name = "lblCOMBaudRate"
        Me.lblCOMBaudRate.Size = New System.Drawing.Size(90, 16)
        Me.lblCOMBaudRate.TabIndex = 2
        '
        'comboCOMBaudRate
        '
        Me.comboCOMBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCOMBaudRate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400"})
        Me.comboCOMBaudRate.Location = New System.Drawing.Point(332, 22)
        Me.comboCOMBaudRate.Name = "comboCOMBaudRate"
        Me.comboCOMBaudRate.Size = New System.Drawing.Size(90, 21)
        Me.comboCOMBaudRate.TabIndex = 3
        '
        'boxCounterSettings
        '
        Me.boxCounterSettings.Controls.Add(Me.listConfigCounters)
        Me.boxCounterSettings.Controls.Add(Me.lblCfgCurInfo)
        Me.boxCounterSettings.Controls.Add(Me.lblCurPrimaryAdr)
        Me.boxCounterSettings.Controls.Add(Me.lblCurSecondaryAdr)
        Me.boxCounterSettings.Controls.Add(Me.lblSetPrimaryAdr)
        Me.boxCounterSettings.Controls.Add(Me.txtCfgPrimaryAdr)
        Me.boxCounterSettings.Controls.Add(Me.lblSetSecondaryAdr)
        Me.boxCounterSettings.Controls.Add(Me.txtCfgS1Adr)
        Me.boxCounterSettings.Controls.Add(Me.lblSetBaudRate)
        Me.boxCounterSettings.Controls.Add(Me.listCfgBaudRate)
        Me.boxCounterSettings.Controls.Add(Me.lblSetDateTime)
        Me.boxCounterSettings.Controls.Add(Me.pickerCfgDateTime)
        Me.boxCounterSettings.Controls.Add(Me.lblSetManufacturer)
        Me.boxCounterSettings.Controls.Add(Me.txtCfgManufacturer)
        Me.boxCounterSettings.Controls.Add(Me.btnStoreManufacturer)
        Me.boxCounterSettings.Controls.Add(Me.btnSendCfgCmd)
        Me.boxCounterSettings.Location = New System.Drawing.Point(8, 72)
        Me.boxCounterSettings.Name = "boxCounterSettings"
        Me.boxCounterSettings.Size = New System.Drawing.Size(596, 246)
        Me.boxCounterSettings.TabIndex = 1
        '
        'listConfigCounters
        '
        Me.listConfigCounters.Location = New System.Drawing.Point(12, 22)
        Me.listConfigCounters.Name = "listConfigCounters"
        Me.listConfigCounters.Size = New System.Drawing.Size(170, 21)
        Me.listConfigCounters.TabIndex = 0
        '
        'lblCfgCurInfo
        '
        Me.lblCfgCurInfo.Location = New System.Drawing.Point(200, 26)
        Me.lblCfgCurInfo.Name = "lblCfgCurInfo"
        Me.lblCfgCurInfo.Size = New System.Drawing.Size(130, 16)
        Me.lblCfgCurInfo.TabIndex = 1
        '
        'lblCurPrimaryAdr
        '
        Me.lblCurPrimaryAdr.Location = New System.Drawing.Point(334, 26)
        Me.lblCurPrimaryAdr.Name = "lblCurPrimaryAdr"
        Me.lblCurPrimaryAdr.Size = New System.Drawing.Size(60, 16)
        Me.lblCurPrimaryAdr.TabIndex = 2
        '
        'lblCurSecondaryAdr
        '
        Me.lblCurSecondaryAdr.Location = New System.Drawing.Point(400, 26)
        Me.lblCurSecondaryAdr.Name = "lblCurSecondaryAdr"
        Me.lblCurSecondaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblCurSecondaryAdr.TabIndex = 3
        '
        'lblSetPrimaryAdr
        '
        Me.lblSetPrimaryAdr.Enabled = False
        Me.lblSetPrimaryAdr.Location = New System.Drawing.Point(12, 58)
        Me.lblSetPrimaryAdr.Name = "lblSetPrimaryAdr"
        Me.lblSetPrimaryAdr.Size = New System.Drawing.Size(184, 20)
        Me.lblSetPrimaryAdr.TabIndex = 4
        '
        'txtCfgPrimaryAdr
        '
        Me.txtCfgPrimaryAdr.Enabled = False
        Me.txtCfgPrimaryAdr.Location = New System.Drawing.Point(200, 57)
        Me.txtCfgPrimaryAdr.MaxLength = 3
        Me.txtCfgPrimaryAdr.Name = "txtCfgPrimaryAdr"
        Me.txtCfgPrimaryAdr.Size = New System.Drawing.Size(60, 20)
        Me.txtCfgPrimaryAdr.TabIndex = 5
        '
        'lblSetSecondaryAdr
        '
        Me.lblSetSecondaryAdr.Enabled = False
        Me.lblSetSecondaryAdr.Location = New System.Drawing.Point(12, 86)
        Me.lblSetSecondaryAdr.Name = "lblSetSecondaryAdr"
        Me.lblSetSecondaryAdr.Size = New System.Drawing.Size(184, 20)
        Me.lblSetSecondaryAdr.TabIndex = 6
        '
        'txtCfgS1Adr
        '
        Me.txtCfgS1Adr.Enabled = False
        Me.txtCfgS1Adr.Location = New System.Drawing.Point(200, 85)
        Me.txtCfgS1Adr.MaxLength = 8
        Me.txtCfgS1Adr.Name = "txtCfgS1Adr"
        Me.txtCfgS1Adr.Size = New System.Drawing.Size(100, 20)
        Me.txtCfgS1Adr.TabIndex = 7
        '
        'lblSetBaudRate
        '
        Me.lblSetBaudRate.Enabled = False
        Me.lblSetBaudRate.Location = New System.Drawing.Point(12, 114)
        Me.lblSetBaudRate.Name = "lblSetBaudRate"
        Me.lblSetBaudRate.Size = New System.Drawing.Size(184, 20)
        Me.lblSetBaudRate.TabIndex = 8
        '
        'listCfgBaudRate
        '
        Me.listCfgBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.listCfgBaudRate.Enabled = False
        Me.listCfgBaudRate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400"})
        Me.listCfgBaudRate.Location = New System.Drawing.Point(200, 113)
        Me.listCfgBaudRate.Name = "listCfgBaudRate"
        Me.listCfgBaudRate.Size = New System.Drawing.Size(100, 21)
        Me.listCfgBaudRate.TabIndex = 9
        '
        'lblSetDateTime
        '
        Me.lblSetDateTime.Enabled = False
        Me.lblSetDateTime.Location = New System.Drawing.Point(12, 142)
        Me.lblSetDateTime.Name = "lblSetDateTime"
        Me.lblSetDateTime.Size = New System.Drawing.Size(184, 20)
        Me.lblSetDateTime.TabIndex = 10
        '
        'pickerCfgDateTime
        '
        Me.pickerCfgDateTime.CustomFormat = "yyyy-MM-dd HH:mm"
        Me.pickerCfgDateTime.Enabled = False
        Me.pickerCfgDateTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerCfgDateTime.Location = New System.Drawing.Point(200, 141)
        Me.pickerCfgDateTime.Name = "pickerCfgDateTime"
        Me.pickerCfgDateTime.Size = New System.Drawing.Size(160, 20)
        Me.pickerCfgDateTime.TabIndex = 11
        '
        'lblSetManufacturer
        '
        Me.lblSetManufacturer.Enabled = False
        Me.lblSetManufacturer.Location = New System.Drawing.Point(12, 170)
        Me.lblSetManufacturer.Name = "lblSetManufacturer"
        Me.lblSetManufacturer.Size = New System.Drawing.Size(184, 20)
        Me.lblSetManufacturer.TabIndex = 12
        '
        'txtCfgManufacturer
        '
        Me.txtCfgManufacturer.Enabled = False
        Me.txtCfgManufacturer.Location = New System.Drawing.Point(200, 169)
        Me.txtCfgManufacturer.MaxLength = 3
        Me.txtCfgManufacturer.Name = "txtCfgManufacturer"
        Me.txtCfgManufacturer.Size = New System.Drawing.Size(60, 20)
        Me.txtCfgManufacturer.TabIndex = 13
        '
        'btnStoreManufacturer
        '
        Me.btnStoreManufacturer.Enabled = False
        Me.btnStoreManufacturer.Location = New System.Drawing.Point(270, 166)
        Me.btnStoreManufacturer.Name = "btnStoreManufacturer"
        Me.btnStoreManufacturer.Size = New System.Drawing.Size(90, 26)
        Me.btnStoreManufacturer.TabIndex = 14
        '
        'btnSendCfgCmd
        '
        Me.btnSendCfgCmd.Enabled = False
        Me.btnSendCfgCmd.Location = New System.Drawing.Point(484, 204)
        Me.btnSendCfgCmd.Name = "btnSendCfgCmd"
        Me.btnSendCfgCmd.Size = New System.Drawing.Size(100, 28)
        Me.btnSendCfgCmd.TabIndex = 15
        '
        'boxSetInterfaceType
        '
        Me.boxSetInterfaceType.Controls.Add(Me.rbtnSetAnalyzer)
        Me.boxSetInterfaceType.Controls.Add(Me.rbtnSetEmeter)
        Me.boxSetInterfaceType.Controls.Add(Me.btnSetType)
        Me.boxSetInterfaceType.Location = New System.Drawing.Point(8, 326)
        Me.boxSetInterfaceType.Name = "boxSetInterfaceType"
        Me.boxSetInterfaceType.Size = New System.Drawing.Size(596, 56)
        Me.boxSetInterfaceType.TabIndex = 2
        Me.boxSetInterfaceType.Text = "Interface type"
        '
        'rbtnSetAnalyzer
        '
        Me.rbtnSetAnalyzer.Checked = True
        Me.rbtnSetAnalyzer.Location = New System.Drawing.Point(12, 24)
        Me.rbtnSetAnalyzer.Name = "rbtnSetAnalyzer"
        Me.rbtnSetAnalyzer.Size = New System.Drawing.Size(130, 20)
        Me.rbtnSetAnalyzer.TabIndex = 0
        Me.rbtnSetAnalyzer.TabStop = True
        Me.rbtnSetAnalyzer.Text = "Analyzer"
        '
        'rbtnSetEmeter
        '
        Me.rbtnSetEmeter.Location = New System.Drawing.Point(150, 24)
        Me.rbtnSetEmeter.Name = "rbtnSetEmeter"
        Me.rbtnSetEmeter.Size = New System.Drawing.Size(130, 20)
        Me.rbtnSetEmeter.TabIndex = 1
        Me.rbtnSetEmeter.Text = "Energy meter"
        '
        'btnSetType
        '
        Me.btnSetType.Location = New System.Drawing.Point(484, 18)
        Me.btnSetType.Name = "btnSetType"
        Me.btnSetType.Size = New System.Drawing.Size(100, 28)
        Me.btnSetType.TabIndex = 2
        Me.btnSetType.Text = "Set"
        '
        'listCmdCounters
        '
        Me.listCmdCounters.Location = New System.Drawing.Point(12, 14)
        Me.listCmdCounters.Name = "listCmdCounters"
        Me.listCmdCounters.Size = New System.Drawing.Size(170, 21)
        Me.listCmdCounters.TabIndex = 0
        '
        'lblCmdDetails
        '
        Me.lblCmdDetails.Location = New System.Drawing.Point(200, 10)
        Me.lblCmdDetails.Name = "lblCmdDetails"
        Me.lblCmdDetails.Size = New System.Drawing.Size(80, 16)
        Me.lblCmdDetails.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(284, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(120, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Primary address:"
        '
        'lblCmdPrimaryAdr
        '
        Me.lblCmdPrimaryAdr.Location = New System.Drawing.Point(408, 10)
        Me.lblCmdPrimaryAdr.Name = "lblCmdPrimaryAdr"
        Me.lblCmdPrimaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblCmdPrimaryAdr.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(284, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(120, 16)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Secondary address:"
        '
        'lblCmdSecondaryAdr
        '
        Me.lblCmdSecondaryAdr.Location = New System.Drawing.Point(408, 30)
        Me.lblCmdSecondaryAdr.Name = "lblCmdSecondaryAdr"
        Me.lblCmdSecondaryAdr.Size = New System.Drawing.Size(100, 16)
        Me.lblCmdSecondaryAdr.TabIndex = 5
        '
        'boxEnergy
        '
        Me.boxEnergy.Controls.Add(Me.chkResetActiveEnergy)
        Me.boxEnergy.Controls.Add(Me.chkResetReactiveEnergy)
        Me.boxEnergy.Controls.Add(Me.btnResetEnergy)
        Me.boxEnergy.Enabled = False
        Me.boxEnergy.Location = New System.Drawing.Point(8, 56)
        Me.boxEnergy.Name = "boxEnergy"
        Me.boxEnergy.Size = New System.Drawing.Size(296, 104)
        Me.boxEnergy.TabIndex = 6
        '
        'chkResetActiveEnergy
        '
        Me.chkResetActiveEnergy.Location = New System.Drawing.Point(12, 22)
        Me.chkResetActiveEnergy.Name = "chkResetActiveEnergy"
        Me.chkResetActiveEnergy.Size = New System.Drawing.Size(170, 20)
        Me.chkResetActiveEnergy.TabIndex = 0
        '
        'chkResetReactiveEnergy
        '
        Me.chkResetReactiveEnergy.Location = New System.Drawing.Point(12, 46)
        Me.chkResetReactiveEnergy.Name = "chkResetReactiveEnergy"
        Me.chkResetReactiveEnergy.Size = New System.Drawing.Size(170, 20)
        Me.chkResetReactiveEnergy.TabIndex = 1
        '
        'btnResetEnergy
        '
        Me.btnResetEnergy.Location = New System.Drawing.Point(194, 66)
        Me.btnResetEnergy.Name = "btnResetEnergy"
        Me.btnResetEnergy.Size = New System.Drawing.Size(90, 28)
        Me.btnResetEnergy.TabIndex = 2
        '
        'boxMaintenance
        '
        Me.boxMaintenance.Controls.Add(Me.lblInit)
        Me.boxMaintenance.Controls.Add(Me.btnInit)
        Me.boxMaintenance.Enabled = False
        Me.boxMaintenance.Location = New System.Drawing.Point(312, 56)
        Me.boxMaintenance.Name = "boxMaintenance"
        Me.boxMaintenance.Size = New System.Drawing.Size(292, 104)
        Me.boxMaintenance.TabIndex = 7
        '
        'lblInit
        '
        Me.lblInit.Location = New System.Drawing.Point(12, 24)
        Me.lblInit.Name = "lblInit"
        Me.lblInit.Size = New System.Drawing.Size(270, 32)
        Me.lblInit.TabIndex = 0
        '
        'btnInit
        '
        Me.btnInit.Location = New System.Drawing.Point(190, 66)
        Me.btnInit.Name = "btnInit"
        Me.btnInit.Size = New System.Drawing.Size(90, 28)
        Me.btnInit.TabIndex = 1
        '
        'boxParameterSet
        '
        Me.boxParameterSet.Controls.Add(Me.rbtnParAll)
        Me.boxParameterSet.Controls.Add(Me.rbtnParPower)
        Me.boxParameterSet.Controls.Add(Me.rbtnParEnergy)
        Me.boxParameterSet.Controls.Add(Me.btnParConfig)
        Me.boxParameterSet.Enabled = False
        Me.boxParameterSet.Location = New System.Drawing.Point(8, 166)
        Me.boxParameterSet.Name = "boxParameterSet"
        Me.boxParameterSet.Size = New System.Drawing.Size(596, 60)
        Me.boxParameterSet.TabIndex = 8
        '
        'rbtnParAll
        '
        Me.rbtnParAll.Checked = True
        Me.rbtnParAll.Location = New System.Drawing.Point(12, 24)
        Me.rbtnParAll.Name = "rbtnParAll"
        Me.rbtnParAll.Size = New System.Drawing.Size(110, 20)
        Me.rbtnParAll.TabIndex = 0
        Me.rbtnParAll.TabStop = True
        '
        'rbtnParPower
        '
        Me.rbtnParPower.Location = New System.Drawing.Point(130, 24)
        Me.rbtnParPower.Name = "rbtnParPower"
        Me.rbtnParPower.Size = New System.Drawing.Size(110, 20)
        Me.rbtnParPower.TabIndex = 1
        '
        'rbtnParEnergy
        '
        Me.rbtnParEnergy.Location = New System.Drawing.Point(248, 24)
        Me.rbtnParEnergy.Name = "rbtnParEnergy"
        Me.rbtnParEnergy.Size = New System.Drawing.Size(110, 20)
        Me.rbtnParEnergy.TabIndex = 2
        '
        'btnParConfig
        '
        Me.btnParConfig.Location = New System.Drawing.Point(494, 20)
        Me.btnParConfig.Name = "btnParConfig"
        Me.btnParConfig.Size = New System.Drawing.Size(90, 28)
        Me.btnParConfig.TabIndex = 3
        '
        'boxMBusCommand
        '
        Me.boxMBusCommand.Controls.Add(Me.rbtnShort)
        Me.boxMBusCommand.Controls.Add(Me.rbtnControl)
        Me.boxMBusCommand.Controls.Add(Me.rbtnLong)
        Me.boxMBusCommand.Controls.Add(Me.lblCField)
        Me.boxMBusCommand.Controls.Add(Me.txtCField)
        Me.boxMBusCommand.Controls.Add(Me.lblAField)
        Me.boxMBusCommand.Controls.Add(Me.txtAField)
        Me.boxMBusCommand.Controls.Add(Me.lblCIField)
        Me.boxMBusCommand.Controls.Add(Me.txtCIField)
        Me.boxMBusCommand.Controls.Add(Me.lblDataField)
        Me.boxMBusCommand.Controls.Add(Me.txtDataField)
        Me.boxMBusCommand.Controls.Add(Me.btnSendGenericCmd)
        Me.boxMBusCommand.Location = New System.Drawing.Point(8, 232)
        Me.boxMBusCommand.Name = "boxMBusCommand"
        Me.boxMBusCommand.Size = New System.Drawing.Size(596, 148)
        Me.boxMBusCommand.TabIndex = 9
        '
        'rbtnShort
        '
        Me.rbtnShort.Location = New System.Drawing.Point(12, 22)
        Me.rbtnShort.Name = "rbtnShort"
        Me.rbtnShort.Size = New System.Drawing.Size(130, 20)
        Me.rbtnShort.TabIndex = 0
        Me.rbtnShort.Text = "Short frame"
        '
        'rbtnControl
        '
        Me.rbtnControl.Location = New System.Drawing.Point(150, 22)
        Me.rbtnControl.Name = "rbtnControl"
        Me.rbtnControl.Size = New System.Drawing.Size(130, 20)
        Me.rbtnControl.TabIndex = 1
        Me.rbtnControl.Text = "Control frame"
        '
        'rbtnLong
        '
        Me.rbtnLong.Checked = True
        Me.rbtnLong.Location = New System.Drawing.Point(288, 22)
        Me.rbtnLong.Name = "rbtnLong"
        Me.rbtnLong.Size = New System.Drawing.Size(130, 20)
        Me.rbtnLong.TabIndex = 2
        Me.rbtnLong.TabStop = True
        Me.rbtnLong.Text = "Long frame"
        '
        'lblCField
        '
        Me.lblCField.Location = New System.Drawing.Point(12, 54)
        Me.lblCField.Name = "lblCField"
        Me.lblCField.Size = New System.Drawing.Size(60, 16)
        Me.lblCField.TabIndex = 3
        '
        'txtCField
        '
        Me.txtCField.Location = New System.Drawing.Point(12, 72)
        Me.txtCField.MaxLength = 2
        Me.txtCField.Name = "txtCField"
        Me.txtCField.Size = New System.Drawing.Size(50, 20)
        Me.txtCField.TabIndex = 4
        '
        'lblAField
        '
        Me.lblAField.Location = New System.Drawing.Point(80, 54)
        Me.lblAField.Name = "lblAField"
        Me.lblAField.Size = New System.Drawing.Size(60, 16)
        Me.lblAField.TabIndex = 5
        '
        'txtAField
        '
        Me.txtAField.Location = New System.Drawing.Point(80, 72)
        Me.txtAField.MaxLength = 2
        Me.txtAField.Name = "txtAField"
        Me.txtAField.Size = New System.Drawing.Size(50, 20)
        Me.txtAField.TabIndex = 6
        '
        'lblCIField
        '
        Me.lblCIField.Location = New System.Drawing.Point(148, 54)
        Me.lblCIField.Name = "lblCIField"
        Me.lblCIField.Size = New System.Drawing.Size(60, 16)
        Me.lblCIField.TabIndex = 7
        '
        'txtCIField
        '
        Me.txtCIField.Location = New System.Drawing.Point(148, 72)
        Me.txtCIField.MaxLength = 2
        Me.txtCIField.Name = "txtCIField"
        Me.txtCIField.Size = New System.Drawing.Size(50, 20)
        Me.txtCIField.TabIndex = 8
        '
        'lblDataField
        '
        Me.lblDataField.Location = New System.Drawing.Point(216, 54)
        Me.lblDataField.Name = "lblDataField"
        Me.lblDataField.Size = New System.Drawing.Size(300, 16)
        Me.lblDataField.TabIndex = 9
        '
        'txtDataField
        '
        Me.txtDataField.Location = New System.Drawing.Point(216, 72)
        Me.txtDataField.Name = "txtDataField"
        Me.txtDataField.Size = New System.Drawing.Size(368, 20)
        Me.txtDataField.TabIndex = 10
        '
        'btnSendGenericCmd
        '
        Me.btnSendGenericCmd.Location = New System.Drawing.Point(494, 108)
        Me.btnSendGenericCmd.Name = "btnSendGenericCmd"
        Me.btnSendGenericCmd.Size = New System.Drawing.Size(90, 28)
        Me.btnSendGenericCmd.TabIndex = 11
        '
        'lstStatus
        '
        Me.lstStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstStatus.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.lstStatus.HorizontalScrollbar = True
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.TabIndex = 0
        '
        'lblStartStorage
        '
        Me.lblStartStorage.Location = New System.Drawing.Point(12, 16)
        Me.lblStartStorage.Name = "lblStartStorage"
        Me.lblStartStorage.Size = New System.Drawing.Size(104, 16)
        Me.lblStartStorage.TabIndex = 0
        '
        'pickerStartTime
        '
        Me.pickerStartTime.CustomFormat = "yyyy-MM-dd HH:mm"
        Me.pickerStartTime.Enabled = False
        Me.pickerStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerStartTime.Location = New System.Drawing.Point(120, 12)
        Me.pickerStartTime.Name = "pickerStartTime"
        Me.pickerStartTime.Size = New System.Drawing.Size(160, 20)
        Me.pickerStartTime.TabIndex = 1
        '
        'lblStopStorage
        '
        Me.lblStopStorage.Location = New System.Drawing.Point(12, 46)
        Me.lblStopStorage.Name = "lblStopStorage"
        Me.lblStopStorage.Size = New System.Drawing.Size(104, 16)
        Me.lblStopStorage.TabIndex = 2
        '
        'pickerStopTime
        '
        Me.pickerStopTime.CustomFormat = "yyyy-MM-dd HH:mm"
        Me.pickerStopTime.Enabled = False
        Me.pickerStopTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerStopTime.Location = New System.Drawing.Point(120, 42)
        Me.pickerStopTime.Name = "pickerStopTime"
        Me.pickerStopTime.Size = New System.Drawing.Size(160, 20)
        Me.pickerStopTime.TabIndex = 3
        '
        'chkEnable
        '
        Me.chkEnable.Location = New System.Drawing.Point(12, 74)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(300, 20)
        Me.chkEnable.TabIndex = 4
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(12, 108)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(90, 28)
        Me.btnStart.TabIndex = 5
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(110, 108)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(90, 28)
        Me.btnStop.TabIndex = 6
        '
        'lblStorageState
        '
        Me.lblStorageState.Location = New System.Drawing.Point(220, 114)
        Me.lblStorageState.Name = "lblStorageState"
        Me.lblStorageState.Size = New System.Drawing.Size(300, 16)
        Me.lblStorageState.TabIndex = 7
        '
        'boxAdvancedSettings
        '
        Me.boxAdvancedSettings.Controls.Add(Me.lblDecSeparator)
        Me.boxAdvancedSettings.Controls.Add(Me.rbtnComma)
        Me.boxAdvancedSettings.Controls.Add(Me.rbtnDot)
        Me.boxAdvancedSettings.Location = New System.Drawing.Point(8, 152)
        Me.boxAdvancedSettings.Name = "boxAdvancedSettings"
        Me.boxAdvancedSettings.Size = New System.Drawing.Size(312, 76)
        Me.boxAdvancedSettings.TabIndex = 8
        '
        'lblDecSeparator
        '
        Me.lblDecSeparator.Location = New System.Drawing.Point(12, 22)
        Me.lblDecSeparator.Name = "lblDecSeparator"
        Me.lblDecSeparator.Size = New System.Drawing.Size(290, 16)
        Me.lblDecSeparator.TabIndex = 0
        '
        'rbtnComma
        '
        Me.rbtnComma.Checked = True
        Me.rbtnComma.Location = New System.Drawing.Point(12, 44)
        Me.rbtnComma.Name = "rbtnComma"
        Me.rbtnComma.Size = New System.Drawing.Size(130, 20)
        Me.rbtnComma.TabIndex = 1
        Me.rbtnComma.TabStop = True
        '
        'rbtnDot
        '
        Me.rbtnDot.Location = New System.Drawing.Point(150, 44)
        Me.rbtnDot.Name = "rbtnDot"
        Me.rbtnDot.Size = New System.Drawing.Size(130, 20)
        Me.rbtnDot.TabIndex = 2
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(624, 472)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.boxAdvancedSettings.ResumeLayout(False)
        Me.boxMBusCommand.ResumeLayout(False)
        Me.boxParameterSet.ResumeLayout(False)
        Me.boxMaintenance.ResumeLayout(False)
        Me.boxEnergy.ResumeLayout(False)
        Me.boxSetInterfaceType.ResumeLayout(False)
        Me.boxCounterSettings.ResumeLayout(False)
        Me.boxPCCom.ResumeLayout(False)
        Me.boxSearch.ResumeLayout(False)
        Me.boxManagement.ResumeLayout(False)
        Me.boxCountersList.ResumeLayout(False)
        Me.tabStorage.ResumeLayout(False)
        Me.tabMonitor.ResumeLayout(False)
        Me.tabCommand.ResumeLayout(False)
        Me.tabConfig.ResumeLayout(False)
        Me.tabReadings.ResumeLayout(False)
        Me.tabCounters.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
