Partial Public Class frmResponse
   Inherits System.Windows.Forms.Form

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' The Windows Form Designer can be used to modify this procedure.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmResponse))
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.tlbCommands = New System.Windows.Forms.ToolBar
        Me.tbbFileNewBlank = New System.Windows.Forms.ToolBarButton
        Me.tbbFileNewOn = New System.Windows.Forms.ToolBarButton
        Me.tbbFileOpen = New System.Windows.Forms.ToolBarButton
        Me.tbbFileSave = New System.Windows.Forms.ToolBarButton
        Me.tbbFileSaveAs = New System.Windows.Forms.ToolBarButton
        Me.sep1 = New System.Windows.Forms.ToolBarButton
        Me.sep11 = New System.Windows.Forms.ToolBarButton
        Me.tbbExpStart = New System.Windows.Forms.ToolBarButton
        Me.tbbExpStop = New System.Windows.Forms.ToolBarButton
        Me.tbbExpManualStep = New System.Windows.Forms.ToolBarButton
        Me.tbbExpReset = New System.Windows.Forms.ToolBarButton
        Me.sep2 = New System.Windows.Forms.ToolBarButton
        Me.sep21 = New System.Windows.Forms.ToolBarButton
        Me.tbbStepEdit = New System.Windows.Forms.ToolBarButton
        Me.tbbStepNew = New System.Windows.Forms.ToolBarButton
        Me.tbbInsertStep = New System.Windows.Forms.ToolBarButton
        Me.tbbStepDelete = New System.Windows.Forms.ToolBarButton
        Me.sep3 = New System.Windows.Forms.ToolBarButton
        Me.sep31 = New System.Windows.Forms.ToolBarButton
        Me.tbbExcel = New System.Windows.Forms.ToolBarButton
        Me.imlButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileNewBlank = New System.Windows.Forms.MenuItem
        Me.mnuFileNewOn = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuFileSave = New System.Windows.Forms.MenuItem
        Me.mnuFileSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuFileDAQOffLine = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.mnuExp = New System.Windows.Forms.MenuItem
        Me.mnuExpStart = New System.Windows.Forms.MenuItem
        Me.mnuExpStop = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.mnuExpManualStep = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuExpReset = New System.Windows.Forms.MenuItem
        Me.mnuMStep = New System.Windows.Forms.MenuItem
        Me.mnuMStepEdit = New System.Windows.Forms.MenuItem
        Me.mnuMStepNew = New System.Windows.Forms.MenuItem
        Me.mnuMStepInsert = New System.Windows.Forms.MenuItem
        Me.mnuMStepDelete = New System.Windows.Forms.MenuItem
        Me.mnuMCP = New System.Windows.Forms.MenuItem
        Me.mnuMCPAdd = New System.Windows.Forms.MenuItem
        Me.mnuMCPRename = New System.Windows.Forms.MenuItem
        Me.mnuMCPRemove = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMCPLeft = New System.Windows.Forms.MenuItem
        Me.mnuMCPRight = New System.Windows.Forms.MenuItem
        Me.mnuMCPTop = New System.Windows.Forms.MenuItem
        Me.mnuMCPBottom = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuMCPFullReg = New System.Windows.Forms.MenuItem
        Me.mnuMCPFullSync = New System.Windows.Forms.MenuItem
        Me.tabResponse = New System.Windows.Forms.TabControl
        Me.tbpSteps = New System.Windows.Forms.TabPage
        Me.pnlCommon = New System.Windows.Forms.Panel
        Me.txtTime = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblChanged = New System.Windows.Forms.Label
        Me.txtStatus = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtExecutor = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtExperiment = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtScenario = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgrSteps = New System.Windows.Forms.DataGrid
        Me.cmnStep = New System.Windows.Forms.ContextMenu
        Me.mnuStepEdit = New System.Windows.Forms.MenuItem
        Me.mnuStepNew = New System.Windows.Forms.MenuItem
        Me.mnuStepInsert = New System.Windows.Forms.MenuItem
        Me.mnuStepDelete = New System.Windows.Forms.MenuItem
        Me.dstExperiment = New System.Data.DataSet
        Me.tblSteps = New System.Data.DataTable
        Me.clnStepNumber = New System.Data.DataColumn
        Me.clnStepStatus = New System.Data.DataColumn
        Me.clnStepType = New System.Data.DataColumn
        Me.clnRegistration = New System.Data.DataColumn
        Me.clnSynchronization = New System.Data.DataColumn
        Me.clnOutput0 = New System.Data.DataColumn
        Me.clnFrequencyDetection = New System.Data.DataColumn
        Me.DataColumn1 = New System.Data.DataColumn
        Me.tblChannels = New System.Data.DataTable
        Me.clnType = New System.Data.DataColumn
        Me.clnName = New System.Data.DataColumn
        Me.clnADCThreshold = New System.Data.DataColumn
        Me.clnADCNum = New System.Data.DataColumn
        Me.clnADCRange = New System.Data.DataColumn
        Me.clnUserLevelOf0 = New System.Data.DataColumn
        Me.clnUserUnit = New System.Data.DataColumn
        Me.clnUnitsPerVolt = New System.Data.DataColumn
        Me.clnUserRange = New System.Data.DataColumn
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn4 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn5 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn6 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn7 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn9 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.tbpResults = New System.Windows.Forms.TabPage
        Me.tabResults = New System.Windows.Forms.TabControl
        Me.tbpCharts = New System.Windows.Forms.TabPage
        Me.pnl3 = New System.Windows.Forms.Panel
        Me.lblAverage3 = New System.Windows.Forms.Label
        Me.chbDot3 = New System.Windows.Forms.CheckBox
        Me.btnColor3 = New System.Windows.Forms.Button
        Me.pnlF3 = New System.Windows.Forms.Panel
        Me.cmbScale3 = New System.Windows.Forms.ComboBox
        Me.cmbChannel3 = New System.Windows.Forms.ComboBox
        Me.pnlGridY3 = New System.Windows.Forms.Panel
        Me.pnlGridX3 = New System.Windows.Forms.Panel
        Me.lblChannel3 = New System.Windows.Forms.Label
        Me.pnl2 = New System.Windows.Forms.Panel
        Me.lblAverage2 = New System.Windows.Forms.Label
        Me.chbDot2 = New System.Windows.Forms.CheckBox
        Me.btnColor2 = New System.Windows.Forms.Button
        Me.pnlF2 = New System.Windows.Forms.Panel
        Me.cmbScale2 = New System.Windows.Forms.ComboBox
        Me.cmbChannel2 = New System.Windows.Forms.ComboBox
        Me.pnlGridY2 = New System.Windows.Forms.Panel
        Me.pnlGridX2 = New System.Windows.Forms.Panel
        Me.lblChannel2 = New System.Windows.Forms.Label
        Me.pnl1 = New System.Windows.Forms.Panel
        Me.lblAverage1 = New System.Windows.Forms.Label
        Me.chbDot1 = New System.Windows.Forms.CheckBox
        Me.btnColor1 = New System.Windows.Forms.Button
        Me.pnlF1 = New System.Windows.Forms.Panel
        Me.cmbScale1 = New System.Windows.Forms.ComboBox
        Me.cmbChannel1 = New System.Windows.Forms.ComboBox
        Me.pnlGridY1 = New System.Windows.Forms.Panel
        Me.pnlGridX1 = New System.Windows.Forms.Panel
        Me.lblChannel1 = New System.Windows.Forms.Label
        Me.pnl0 = New System.Windows.Forms.Panel
        Me.lblAverage0 = New System.Windows.Forms.Label
        Me.chbDot0 = New System.Windows.Forms.CheckBox
        Me.btnColor0 = New System.Windows.Forms.Button
        Me.pnlF0 = New System.Windows.Forms.Panel
        Me.cmbScale0 = New System.Windows.Forms.ComboBox
        Me.cmbChannel0 = New System.Windows.Forms.ComboBox
        Me.pnlGridY0 = New System.Windows.Forms.Panel
        Me.pnlGridX0 = New System.Windows.Forms.Panel
        Me.lblChannel0 = New System.Windows.Forms.Label
        Me.pnlSelect = New System.Windows.Forms.Panel
        Me.lblSyncStart_mks = New System.Windows.Forms.Label
        Me.lblRegStart_mks = New System.Windows.Forms.Label
        Me.btnDeleteChartTabPage = New System.Windows.Forms.Button
        Me.btnNewChartTabPage = New System.Windows.Forms.Button
        Me.lblSyncStartDate = New System.Windows.Forms.Label
        Me.lblRegStartDate = New System.Windows.Forms.Label
        Me.hsbSync = New System.Windows.Forms.HScrollBar
        Me.cmbSync = New System.Windows.Forms.ComboBox
        Me.hsbReg = New System.Windows.Forms.HScrollBar
        Me.cmbReg = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.tbpOptions = New System.Windows.Forms.TabPage
        Me.grbGeneralOptions = New System.Windows.Forms.GroupBox
        Me.lblDebug = New System.Windows.Forms.Label
        Me.labComment = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtExpADCFrequency = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtExpRegPoints = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.grbLogicalChannelParameters = New System.Windows.Forms.GroupBox
        Me.dgrChannels = New System.Windows.Forms.DataGrid
        Me.cmnChannelOptions = New System.Windows.Forms.ContextMenu
        Me.mnuEditChannelOptions = New System.Windows.Forms.MenuItem
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.ChannelType = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelName = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelADCNum = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelADCRange = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelADCThreshold = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelUserLevelOf0 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelUserUnit = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelUnitsPerVolt = New System.Windows.Forms.DataGridTextBoxColumn
        Me.ChannelUserRange = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dlgSaveFile = New System.Windows.Forms.SaveFileDialog
        Me.dlgOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.DataGridTextBoxColumn8 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dlgColor = New System.Windows.Forms.ColorDialog
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.tabResponse.SuspendLayout()
        Me.tbpSteps.SuspendLayout()
        Me.pnlCommon.SuspendLayout()
        CType(Me.dgrSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dstExperiment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tblSteps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tblChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpResults.SuspendLayout()
        Me.tabResults.SuspendLayout()
        Me.tbpCharts.SuspendLayout()
        Me.pnl3.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.pnl1.SuspendLayout()
        Me.pnl0.SuspendLayout()
        Me.pnlSelect.SuspendLayout()
        Me.tbpOptions.SuspendLayout()
        Me.grbGeneralOptions.SuspendLayout()
        Me.grbLogicalChannelParameters.SuspendLayout()
        CType(Me.dgrChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 497)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(936, 16)
        Me.StatusBar1.TabIndex = 0
        Me.StatusBar1.Text = "Response™ 1.1 L1450, ©Copyright 2003-2005 Example Author, E-mail: author@mail." & _
            "example, ph. +1 (555) 010-0100"
        '
        'tlbCommands
        '
        Me.tlbCommands.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbFileNewBlank, Me.tbbFileNewOn, Me.tbbFileOpen, Me.tbbFileSave, Me.tbbFileSaveAs, Me.sep1, Me.sep11, Me.tbbExpStart, Me.tbbExpStop, Me.tbbExpManualStep, Me.tbbExpReset, Me.sep2, Me.sep21, Me.tbbStepEdit, Me.tbbStepNew, Me.tbbInsertStep, Me.tbbStepDelete, Me.sep3, Me.sep31, Me.tbbExcel})
        Me.tlbCommands.ButtonSize = New System.Drawing.Size(69, 24)
        Me.tlbCommands.Divider = False
        Me.tlbCommands.DropDownArrows = True
        Me.tlbCommands.ImageList = Me.imlButtons
        Me.tlbCommands.Location = New System.Drawing.Point(0, 0)
        Me.tlbCommands.Name = "tlbCommands"
        Me.tlbCommands.ShowToolTips = True
        Me.tlbCommands.Size = New System.Drawing.Size(936, 76)
        Me.tlbCommands.TabIndex = 1
        Me.tlbCommands.TabStop = True
        Me.tlbCommands.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'tbbFileNewBlank
        '
        Me.tbbFileNewBlank.ImageIndex = 0
        Me.tbbFileNewBlank.Tag = "FileNewBlank"
        Me.tbbFileNewBlank.Text = "Blank"
        Me.tbbFileNewBlank.ToolTipText = "New Blank Experiment"
        '
        'tbbFileNewOn
        '
        Me.tbbFileNewOn.ImageIndex = 1
        Me.tbbFileNewOn.Tag = "FileNewOn"
        Me.tbbFileNewOn.Text = "New On"
        Me.tbbFileNewOn.ToolTipText = "New Experiment on Scenario of ..."
        '
        'tbbFileOpen
        '
        Me.tbbFileOpen.ImageIndex = 2
        Me.tbbFileOpen.Tag = "FileOpen"
        Me.tbbFileOpen.Text = "Open"
        Me.tbbFileOpen.ToolTipText = "Open Experiment ..."
        '
        'tbbFileSave
        '
        Me.tbbFileSave.ImageIndex = 3
        Me.tbbFileSave.Tag = "FileSave"
        Me.tbbFileSave.Text = "Save"
        Me.tbbFileSave.ToolTipText = "Save Experiment"
        '
        'tbbFileSaveAs
        '
        Me.tbbFileSaveAs.ImageIndex = 3
        Me.tbbFileSaveAs.Tag = "FileSaveAs"
        Me.tbbFileSaveAs.Text = "Save As"
        Me.tbbFileSaveAs.ToolTipText = "Save Experiment As ..."
        '
        'sep1
        '
        Me.sep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'sep11
        '
        Me.sep11.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbExpStart
        '
        Me.tbbExpStart.ImageIndex = 4
        Me.tbbExpStart.Tag = "ExpStart"
        Me.tbbExpStart.Text = "Start"
        Me.tbbExpStart.ToolTipText = "Start Experiment"
        '
        'tbbExpStop
        '
        Me.tbbExpStop.ImageIndex = 5
        Me.tbbExpStop.Tag = "ExpStop"
        Me.tbbExpStop.Text = "Stop"
        Me.tbbExpStop.ToolTipText = "Stop Experiment"
        '
        'tbbExpManualStep
        '
        Me.tbbExpManualStep.ImageIndex = 6
        Me.tbbExpManualStep.Tag = "ExpManualStep"
        Me.tbbExpManualStep.Text = "Manual"
        Me.tbbExpManualStep.ToolTipText = "Add and Execute Manual Step"
        '
        'tbbExpReset
        '
        Me.tbbExpReset.ImageIndex = 7
        Me.tbbExpReset.Tag = "ExpReset"
        Me.tbbExpReset.Text = "Reset"
        Me.tbbExpReset.ToolTipText = "Clear Results and Reset Experiment"
        '
        'sep2
        '
        Me.sep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'sep21
        '
        Me.sep21.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbStepEdit
        '
        Me.tbbStepEdit.ImageIndex = 8
        Me.tbbStepEdit.Tag = "StepEdit"
        Me.tbbStepEdit.Text = "Edit"
        Me.tbbStepEdit.ToolTipText = "Edit Selected Step"
        '
        'tbbStepNew
        '
        Me.tbbStepNew.ImageIndex = 9
        Me.tbbStepNew.Tag = "StepNew"
        Me.tbbStepNew.Text = "Add"
        Me.tbbStepNew.ToolTipText = "Add New Step at the End"
        '
        'tbbInsertStep
        '
        Me.tbbInsertStep.ImageIndex = 9
        Me.tbbInsertStep.Tag = "StepInsert"
        Me.tbbInsertStep.Text = "Insert"
        Me.tbbInsertStep.ToolTipText = "Insert New Step before Selected"
        '
        'tbbStepDelete
        '
        Me.tbbStepDelete.ImageIndex = 10
        Me.tbbStepDelete.Tag = "StepDelete"
        Me.tbbStepDelete.Text = "Delete"
        Me.tbbStepDelete.ToolTipText = "Delete Selected Step"
        '
        'sep3
        '
        Me.sep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'sep31
        '
        Me.sep31.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbExcel
        '
        Me.tbbExcel.ImageIndex = 11
        Me.tbbExcel.Tag = "Excel"
        Me.tbbExcel.Text = "Excel"
        '
        'imlButtons
        '
        Me.imlButtons.ColorDepth = System.Windows.Forms.ColorDepth.Depth4Bit
        Me.imlButtons.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlButtons.ImageStream = CType(resources.GetObject("imlButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlButtons.TransparentColor = System.Drawing.Color.Transparent
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuExp, Me.mnuMStep, Me.mnuMCP})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNewBlank, Me.mnuFileNewOn, Me.MenuItem6, Me.mnuFileOpen, Me.MenuItem2, Me.mnuFileSave, Me.mnuFileSaveAs, Me.MenuItem7, Me.mnuFileDAQOffLine, Me.MenuItem3, Me.mnuFileExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNewBlank
        '
        Me.mnuFileNewBlank.Index = 0
        Me.mnuFileNewBlank.Shortcut = System.Windows.Forms.Shortcut.ShiftF4
        Me.mnuFileNewBlank.Text = "New &Blank Experiment"
        '
        'mnuFileNewOn
        '
        Me.mnuFileNewOn.Index = 1
        Me.mnuFileNewOn.Shortcut = System.Windows.Forms.Shortcut.F4
        Me.mnuFileNewOn.Text = "&New Experiment on Scenario of ..."
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "-"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Index = 3
        Me.mnuFileOpen.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mnuFileOpen.Text = "&Open Experiment ..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "-"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Index = 5
        Me.mnuFileSave.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mnuFileSave.Text = "&Save Experiment"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Index = 6
        Me.mnuFileSaveAs.Shortcut = System.Windows.Forms.Shortcut.ShiftF2
        Me.mnuFileSaveAs.Text = "Save Experiment &As ..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 7
        Me.MenuItem7.Text = "-"
        '
        'mnuFileDAQOffLine
        '
        Me.mnuFileDAQOffLine.Index = 8
        Me.mnuFileDAQOffLine.RadioCheck = True
        Me.mnuFileDAQOffLine.Shortcut = System.Windows.Forms.Shortcut.F12
        Me.mnuFileDAQOffLine.Text = "&DAQ Off Line"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 9
        Me.MenuItem3.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 10
        Me.mnuFileExit.Shortcut = System.Windows.Forms.Shortcut.F10
        Me.mnuFileExit.Text = "&Exit"
        '
        'mnuExp
        '
        Me.mnuExp.Index = 1
        Me.mnuExp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExpStart, Me.mnuExpStop, Me.MenuItem11, Me.mnuExpManualStep, Me.MenuItem5, Me.mnuExpReset})
        Me.mnuExp.Text = "&Experiment"
        '
        'mnuExpStart
        '
        Me.mnuExpStart.Index = 0
        Me.mnuExpStart.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnuExpStart.Text = "Start"
        '
        'mnuExpStop
        '
        Me.mnuExpStop.Index = 1
        Me.mnuExpStop.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.mnuExpStop.Text = "Stop"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 2
        Me.MenuItem11.Text = "-"
        '
        'mnuExpManualStep
        '
        Me.mnuExpManualStep.Index = 3
        Me.mnuExpManualStep.Shortcut = System.Windows.Forms.Shortcut.F7
        Me.mnuExpManualStep.Text = "Manual Step ..."
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "-"
        '
        'mnuExpReset
        '
        Me.mnuExpReset.Index = 5
        Me.mnuExpReset.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.mnuExpReset.Text = "Reset"
        '
        'mnuMStep
        '
        Me.mnuMStep.Index = 2
        Me.mnuMStep.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMStepEdit, Me.mnuMStepNew, Me.mnuMStepInsert, Me.mnuMStepDelete})
        Me.mnuMStep.Text = "&Step"
        '
        'mnuMStepEdit
        '
        Me.mnuMStepEdit.Index = 0
        Me.mnuMStepEdit.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.mnuMStepEdit.Text = "&Edit Selected Step"
        '
        'mnuMStepNew
        '
        Me.mnuMStepNew.Index = 1
        Me.mnuMStepNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuMStepNew.Text = "Add &New Step at the End"
        '
        'mnuMStepInsert
        '
        Me.mnuMStepInsert.Index = 2
        Me.mnuMStepInsert.Shortcut = System.Windows.Forms.Shortcut.CtrlI
        Me.mnuMStepInsert.Text = "&Insert New Step before Selected"
        '
        'mnuMStepDelete
        '
        Me.mnuMStepDelete.Index = 3
        Me.mnuMStepDelete.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.mnuMStepDelete.Text = "&Delete Selected Step"
        '
        'mnuMCP
        '
        Me.mnuMCP.Index = 3
        Me.mnuMCP.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMCPAdd, Me.mnuMCPRename, Me.mnuMCPRemove, Me.MenuItem1, Me.mnuMCPLeft, Me.mnuMCPRight, Me.mnuMCPTop, Me.mnuMCPBottom, Me.MenuItem4, Me.mnuMCPFullReg, Me.mnuMCPFullSync})
        Me.mnuMCP.Text = "MultiChart &Page"
        '
        'mnuMCPAdd
        '
        Me.mnuMCPAdd.Index = 0
        Me.mnuMCPAdd.Text = "&Add New MultiChart Page"
        '
        'mnuMCPRename
        '
        Me.mnuMCPRename.Index = 1
        Me.mnuMCPRename.Text = "Re&name Current MultiChart Page"
        '
        'mnuMCPRemove
        '
        Me.mnuMCPRemove.Index = 2
        Me.mnuMCPRemove.Text = "&Delete Current MultiChart Page"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "-"
        '
        'mnuMCPLeft
        '
        Me.mnuMCPLeft.Index = 4
        Me.mnuMCPLeft.Text = "Add MultiChart on the &Left"
        '
        'mnuMCPRight
        '
        Me.mnuMCPRight.Index = 5
        Me.mnuMCPRight.Text = "Add MultiChart on the &Right"
        '
        'mnuMCPTop
        '
        Me.mnuMCPTop.Index = 6
        Me.mnuMCPTop.Text = "Add MultiChart on the &Top"
        '
        'mnuMCPBottom
        '
        Me.mnuMCPBottom.Index = 7
        Me.mnuMCPBottom.Text = "Add MultiChart on the &Bottom"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 8
        Me.MenuItem4.Text = "-"
        '
        'mnuMCPFullReg
        '
        Me.mnuMCPFullReg.Index = 9
        Me.mnuMCPFullReg.Text = "Show only &Complete Registrations"
        '
        'mnuMCPFullSync
        '
        Me.mnuMCPFullSync.Index = 10
        Me.mnuMCPFullSync.Text = "Show only Complete &Synchronization Periods"
        '
        'tabResponse
        '
        Me.tabResponse.Controls.Add(Me.tbpSteps)
        Me.tabResponse.Controls.Add(Me.tbpResults)
        Me.tabResponse.Controls.Add(Me.tbpOptions)
        Me.tabResponse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResponse.HotTrack = True
        Me.tabResponse.Location = New System.Drawing.Point(0, 76)
        Me.tabResponse.Name = "tabResponse"
        Me.tabResponse.SelectedIndex = 0
        Me.tabResponse.ShowToolTips = True
        Me.tabResponse.Size = New System.Drawing.Size(936, 421)
        Me.tabResponse.TabIndex = 4
        '
        'tbpSteps
        '
        Me.tbpSteps.AutoScroll = True
        Me.tbpSteps.Controls.Add(Me.pnlCommon)
        Me.tbpSteps.Controls.Add(Me.dgrSteps)
        Me.tbpSteps.Location = New System.Drawing.Point(4, 22)
        Me.tbpSteps.Name = "tbpSteps"
        Me.tbpSteps.Size = New System.Drawing.Size(928, 395)
        Me.tbpSteps.TabIndex = 0
        Me.tbpSteps.Tag = "Steps"
        Me.tbpSteps.Text = "Experiment"
        Me.tbpSteps.ToolTipText = "Experiment Details"
        '
        'pnlCommon
        '
        Me.pnlCommon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCommon.Controls.Add(Me.txtTime)
        Me.pnlCommon.Controls.Add(Me.Label8)
        Me.pnlCommon.Controls.Add(Me.lblChanged)
        Me.pnlCommon.Controls.Add(Me.txtStatus)
        Me.pnlCommon.Controls.Add(Me.Label5)
        Me.pnlCommon.Controls.Add(Me.txtComment)
        Me.pnlCommon.Controls.Add(Me.txtDate)
        Me.pnlCommon.Controls.Add(Me.Label4)
        Me.pnlCommon.Controls.Add(Me.txtExecutor)
        Me.pnlCommon.Controls.Add(Me.Label3)
        Me.pnlCommon.Controls.Add(Me.txtExperiment)
        Me.pnlCommon.Controls.Add(Me.Label2)
        Me.pnlCommon.Controls.Add(Me.txtScenario)
        Me.pnlCommon.Controls.Add(Me.Label1)
        Me.pnlCommon.Location = New System.Drawing.Point(0, 0)
        Me.pnlCommon.Name = "pnlCommon"
        Me.pnlCommon.Size = New System.Drawing.Size(928, 100)
        Me.pnlCommon.TabIndex = 5
        '
        'txtTime
        '
        Me.txtTime.Location = New System.Drawing.Point(404, 76)
        Me.txtTime.Name = "txtTime"
        Me.txtTime.ReadOnly = True
        Me.txtTime.Size = New System.Drawing.Size(72, 20)
        Me.txtTime.TabIndex = 13
        Me.txtTime.TabStop = False
        Me.txtTime.Text = ""
        Me.txtTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(376, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 16)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Time"
        '
        'lblChanged
        '
        Me.lblChanged.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblChanged.Location = New System.Drawing.Point(272, 76)
        Me.lblChanged.Name = "lblChanged"
        Me.lblChanged.Size = New System.Drawing.Size(92, 20)
        Me.lblChanged.TabIndex = 11
        Me.lblChanged.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(64, 76)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.Size = New System.Drawing.Size(116, 20)
        Me.txtStatus.TabIndex = 10
        Me.txtStatus.TabStop = False
        Me.txtStatus.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Status"
        '
        'txtComment
        '
        Me.txtComment.AcceptsReturn = True
        Me.txtComment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.AutoSize = False
        Me.txtComment.Location = New System.Drawing.Point(480, 4)
        Me.txtComment.MaxLength = 1000
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComment.Size = New System.Drawing.Size(444, 92)
        Me.txtComment.TabIndex = 3
        Me.txtComment.Text = ""
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(404, 52)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.ReadOnly = True
        Me.txtDate.Size = New System.Drawing.Size(72, 20)
        Me.txtDate.TabIndex = 7
        Me.txtDate.TabStop = False
        Me.txtDate.Text = ""
        Me.txtDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(376, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Date"
        '
        'txtExecutor
        '
        Me.txtExecutor.Location = New System.Drawing.Point(64, 52)
        Me.txtExecutor.Name = "txtExecutor"
        Me.txtExecutor.Size = New System.Drawing.Size(300, 20)
        Me.txtExecutor.TabIndex = 2
        Me.txtExecutor.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Executor"
        '
        'txtExperiment
        '
        Me.txtExperiment.Location = New System.Drawing.Point(64, 4)
        Me.txtExperiment.Name = "txtExperiment"
        Me.txtExperiment.ReadOnly = True
        Me.txtExperiment.Size = New System.Drawing.Size(412, 20)
        Me.txtExperiment.TabIndex = 0
        Me.txtExperiment.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Experiment"
        '
        'txtScenario
        '
        Me.txtScenario.Location = New System.Drawing.Point(64, 28)
        Me.txtScenario.Name = "txtScenario"
        Me.txtScenario.ReadOnly = True
        Me.txtScenario.Size = New System.Drawing.Size(412, 20)
        Me.txtScenario.TabIndex = 1
        Me.txtScenario.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Scenario"
        '
        'dgrSteps
        '
        Me.dgrSteps.AllowNavigation = False
        Me.dgrSteps.AllowSorting = False
        Me.dgrSteps.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgrSteps.CaptionVisible = False
        Me.dgrSteps.ContextMenu = Me.cmnStep
        ' Bound to the table itself, as dgrChannels is: under Mono a grid bound through the data
        ' set's "Steps" member does not follow the rows added to it.
        Me.dgrSteps.DataMember = ""
        Me.dgrSteps.DataSource = Me.tblSteps
        Me.dgrSteps.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgrSteps.Location = New System.Drawing.Point(0, 100)
        Me.dgrSteps.Name = "dgrSteps"
        Me.dgrSteps.ReadOnly = True
        Me.dgrSteps.RowHeaderWidth = 17
        Me.dgrSteps.Size = New System.Drawing.Size(928, 296)
        Me.dgrSteps.TabIndex = 0
        Me.dgrSteps.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'cmnStep
        '
        Me.cmnStep.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStepEdit, Me.mnuStepNew, Me.mnuStepInsert, Me.mnuStepDelete})
        '
        'mnuStepEdit
        '
        Me.mnuStepEdit.DefaultItem = True
        Me.mnuStepEdit.Index = 0
        Me.mnuStepEdit.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.mnuStepEdit.Text = "&Edit Selected Step"
        '
        'mnuStepNew
        '
        Me.mnuStepNew.Index = 1
        Me.mnuStepNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuStepNew.Text = "Add &New Step at the End"
        '
        'mnuStepInsert
        '
        Me.mnuStepInsert.Index = 2
        Me.mnuStepInsert.Shortcut = System.Windows.Forms.Shortcut.CtrlI
        Me.mnuStepInsert.Text = "&Insert New Step before Selected"
        '
        'mnuStepDelete
        '
        Me.mnuStepDelete.Index = 3
        Me.mnuStepDelete.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.mnuStepDelete.Text = "&Delete Selected Step"
        '
        'dstExperiment
        '
        Me.dstExperiment.DataSetName = "Experiment"
        Me.dstExperiment.EnforceConstraints = False
        Me.dstExperiment.Locale = New System.Globalization.CultureInfo("en")
        Me.dstExperiment.Tables.AddRange(New System.Data.DataTable() {Me.tblSteps, Me.tblChannels})
        '
        'tblSteps
        '
        Me.tblSteps.Columns.AddRange(New System.Data.DataColumn() {Me.clnStepNumber, Me.clnStepStatus, Me.clnStepType, Me.clnRegistration, Me.clnSynchronization, Me.clnOutput0, Me.clnFrequencyDetection, Me.DataColumn1})
        Me.tblSteps.TableName = "Steps"
        '
        'clnStepNumber
        '
        Me.clnStepNumber.Caption = "Number"
        Me.clnStepNumber.ColumnName = "StepNumber"
        Me.clnStepNumber.DefaultValue = ""
        '
        'clnStepStatus
        '
        Me.clnStepStatus.Caption = "Status"
        Me.clnStepStatus.ColumnName = "StepStatus"
        Me.clnStepStatus.DefaultValue = ""
        '
        'clnStepType
        '
        Me.clnStepType.Caption = "Type"
        Me.clnStepType.ColumnName = "StepType"
        Me.clnStepType.DefaultValue = ""
        '
        'clnRegistration
        '
        Me.clnRegistration.Caption = "Registration"
        Me.clnRegistration.ColumnName = "Registration"
        Me.clnRegistration.DefaultValue = ""
        '
        'clnSynchronization
        '
        Me.clnSynchronization.Caption = "Synchronization"
        Me.clnSynchronization.ColumnName = "Synchronization"
        Me.clnSynchronization.DefaultValue = ""
        '
        'clnOutput0
        '
        Me.clnOutput0.Caption = "Output Logical Channel Number 0"
        Me.clnOutput0.ColumnName = "Output0"
        Me.clnOutput0.DefaultValue = ""
        '
        'clnFrequencyDetection
        '
        Me.clnFrequencyDetection.Caption = "Output Logical Channel Number 1"
        Me.clnFrequencyDetection.ColumnName = "Output1"
        Me.clnFrequencyDetection.DefaultValue = ""
        '
        'DataColumn1
        '
        Me.DataColumn1.Caption = "Frequency Detection"
        Me.DataColumn1.ColumnName = "FrequencyDetection"
        Me.DataColumn1.DefaultValue = ""
        '
        'tblChannels
        '
        Me.tblChannels.Columns.AddRange(New System.Data.DataColumn() {Me.clnType, Me.clnName, Me.clnADCThreshold, Me.clnADCNum, Me.clnADCRange, Me.clnUserLevelOf0, Me.clnUserUnit, Me.clnUnitsPerVolt, Me.clnUserRange})
        Me.tblChannels.MinimumCapacity = 10
        Me.tblChannels.TableName = "Channels"
        '
        'clnType
        '
        Me.clnType.ColumnName = "Type"
        '
        'clnName
        '
        Me.clnName.ColumnName = "Name"
        '
        'clnADCThreshold
        '
        Me.clnADCThreshold.Caption = "ADC Threshold"
        Me.clnADCThreshold.ColumnName = "ADCThreshold"
        '
        'clnADCNum
        '
        Me.clnADCNum.Caption = "ADC #"
        Me.clnADCNum.ColumnName = "ADCNum"
        '
        'clnADCRange
        '
        Me.clnADCRange.Caption = "ADC Range"
        Me.clnADCRange.ColumnName = "ADCRange"
        '
        'clnUserLevelOf0
        '
        Me.clnUserLevelOf0.Caption = "Level of 0"
        Me.clnUserLevelOf0.ColumnName = "UserLevelOf0"
        '
        'clnUserUnit
        '
        Me.clnUserUnit.Caption = "Unit"
        Me.clnUserUnit.ColumnName = "UserUnit"
        '
        'clnUnitsPerVolt
        '
        Me.clnUnitsPerVolt.ColumnName = "UnitsPerVolt"
        '
        'clnUserRange
        '
        Me.clnUserRange.ColumnName = "UserRange"
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.AllowSorting = False
        Me.DataGridTableStyle1.DataGrid = Me.dgrSteps
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridTextBoxColumn1, Me.DataGridTextBoxColumn2, Me.DataGridTextBoxColumn3, Me.DataGridTextBoxColumn4, Me.DataGridTextBoxColumn5, Me.DataGridTextBoxColumn6, Me.DataGridTextBoxColumn7, Me.DataGridTextBoxColumn9})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = "Steps"
        Me.DataGridTableStyle1.ReadOnly = True
        Me.DataGridTableStyle1.RowHeaderWidth = 17
        '
        'DataGridTextBoxColumn1
        '
        Me.DataGridTextBoxColumn1.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.DataGridTextBoxColumn1.Format = ""
        Me.DataGridTextBoxColumn1.FormatInfo = Nothing
        Me.DataGridTextBoxColumn1.HeaderText = "Step"
        Me.DataGridTextBoxColumn1.MappingName = "StepNumber"
        Me.DataGridTextBoxColumn1.NullText = ""
        Me.DataGridTextBoxColumn1.ReadOnly = True
        Me.DataGridTextBoxColumn1.Width = 32
        '
        'DataGridTextBoxColumn2
        '
        Me.DataGridTextBoxColumn2.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridTextBoxColumn2.Format = ""
        Me.DataGridTextBoxColumn2.FormatInfo = Nothing
        Me.DataGridTextBoxColumn2.HeaderText = "Status"
        Me.DataGridTextBoxColumn2.MappingName = "StepStatus"
        Me.DataGridTextBoxColumn2.NullText = ""
        Me.DataGridTextBoxColumn2.ReadOnly = True
        Me.DataGridTextBoxColumn2.Width = 55
        '
        'DataGridTextBoxColumn3
        '
        Me.DataGridTextBoxColumn3.Format = ""
        Me.DataGridTextBoxColumn3.FormatInfo = Nothing
        Me.DataGridTextBoxColumn3.HeaderText = "End of Step Condition"
        Me.DataGridTextBoxColumn3.MappingName = "StepType"
        Me.DataGridTextBoxColumn3.NullText = ""
        Me.DataGridTextBoxColumn3.ReadOnly = True
        Me.DataGridTextBoxColumn3.Width = 200
        '
        'DataGridTextBoxColumn4
        '
        Me.DataGridTextBoxColumn4.Format = ""
        Me.DataGridTextBoxColumn4.FormatInfo = Nothing
        Me.DataGridTextBoxColumn4.HeaderText = "Registration"
        Me.DataGridTextBoxColumn4.MappingName = "Registration"
        Me.DataGridTextBoxColumn4.NullText = ""
        Me.DataGridTextBoxColumn4.ReadOnly = True
        Me.DataGridTextBoxColumn4.Width = 200
        '
        'DataGridTextBoxColumn5
        '
        Me.DataGridTextBoxColumn5.Format = ""
        Me.DataGridTextBoxColumn5.FormatInfo = Nothing
        Me.DataGridTextBoxColumn5.HeaderText = "Synchronization"
        Me.DataGridTextBoxColumn5.MappingName = "Synchronization"
        Me.DataGridTextBoxColumn5.NullText = ""
        Me.DataGridTextBoxColumn5.ReadOnly = True
        Me.DataGridTextBoxColumn5.Width = 200
        '
        'DataGridTextBoxColumn6
        '
        Me.DataGridTextBoxColumn6.Format = ""
        Me.DataGridTextBoxColumn6.FormatInfo = Nothing
        Me.DataGridTextBoxColumn6.HeaderText = "Output Channel 1 Pulsing"
        Me.DataGridTextBoxColumn6.MappingName = "Output0"
        Me.DataGridTextBoxColumn6.NullText = ""
        Me.DataGridTextBoxColumn6.ReadOnly = True
        Me.DataGridTextBoxColumn6.Width = 200
        '
        'DataGridTextBoxColumn7
        '
        Me.DataGridTextBoxColumn7.Format = ""
        Me.DataGridTextBoxColumn7.FormatInfo = Nothing
        Me.DataGridTextBoxColumn7.HeaderText = "Output Channel 2 Pulsing"
        Me.DataGridTextBoxColumn7.MappingName = "Output1"
        Me.DataGridTextBoxColumn7.NullText = ""
        Me.DataGridTextBoxColumn7.Width = 200
        '
        'DataGridTextBoxColumn9
        '
        Me.DataGridTextBoxColumn9.Format = ""
        Me.DataGridTextBoxColumn9.FormatInfo = Nothing
        Me.DataGridTextBoxColumn9.HeaderText = "Frequency Detection"
        Me.DataGridTextBoxColumn9.MappingName = "FrequencyDetection"
        Me.DataGridTextBoxColumn9.NullText = ""
        Me.DataGridTextBoxColumn9.Width = 240
        '
        'tbpResults
        '
        Me.tbpResults.AutoScroll = True
        Me.tbpResults.Controls.Add(Me.tabResults)
        Me.tbpResults.Controls.Add(Me.pnlSelect)
        Me.tbpResults.Location = New System.Drawing.Point(4, 22)
        Me.tbpResults.Name = "tbpResults"
        Me.tbpResults.Size = New System.Drawing.Size(928, 443)
        Me.tbpResults.TabIndex = 1
        Me.tbpResults.Tag = "Chart"
        Me.tbpResults.Text = "Results"
        Me.tbpResults.ToolTipText = "Experiment Results"
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.tbpCharts)
        Me.tabResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabResults.HotTrack = True
        Me.tabResults.Location = New System.Drawing.Point(0, 52)
        Me.tabResults.Multiline = True
        Me.tabResults.Name = "tabResults"
        Me.tabResults.SelectedIndex = 0
        Me.tabResults.Size = New System.Drawing.Size(928, 391)
        Me.tabResults.TabIndex = 34
        '
        'tbpCharts
        '
        Me.tbpCharts.Controls.Add(Me.pnl3)
        Me.tbpCharts.Controls.Add(Me.pnl2)
        Me.tbpCharts.Controls.Add(Me.pnl1)
        Me.tbpCharts.Controls.Add(Me.pnl0)
        Me.tbpCharts.Location = New System.Drawing.Point(4, 22)
        Me.tbpCharts.Name = "tbpCharts"
        Me.tbpCharts.Size = New System.Drawing.Size(920, 317)
        Me.tbpCharts.TabIndex = 1
        Me.tbpCharts.Tag = "0"
        Me.tbpCharts.Text = "Charts"
        '
        'pnl3
        '
        Me.pnl3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnl3.Controls.Add(Me.lblAverage3)
        Me.pnl3.Controls.Add(Me.chbDot3)
        Me.pnl3.Controls.Add(Me.btnColor3)
        Me.pnl3.Controls.Add(Me.pnlF3)
        Me.pnl3.Controls.Add(Me.cmbScale3)
        Me.pnl3.Controls.Add(Me.cmbChannel3)
        Me.pnl3.Controls.Add(Me.pnlGridY3)
        Me.pnl3.Controls.Add(Me.pnlGridX3)
        Me.pnl3.Controls.Add(Me.lblChannel3)
        Me.pnl3.Location = New System.Drawing.Point(352, 192)
        Me.pnl3.Name = "pnl3"
        Me.pnl3.Size = New System.Drawing.Size(340, 180)
        Me.pnl3.TabIndex = 17
        '
        'lblAverage3
        '
        Me.lblAverage3.Location = New System.Drawing.Point(264, 48)
        Me.lblAverage3.Name = "lblAverage3"
        Me.lblAverage3.Size = New System.Drawing.Size(56, 16)
        Me.lblAverage3.TabIndex = 44
        Me.lblAverage3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chbDot3
        '
        Me.chbDot3.Appearance = System.Windows.Forms.Appearance.Button
        Me.chbDot3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chbDot3.Location = New System.Drawing.Point(284, 0)
        Me.chbDot3.Name = "chbDot3"
        Me.chbDot3.Size = New System.Drawing.Size(21, 21)
        Me.chbDot3.TabIndex = 42
        Me.chbDot3.Tag = "3"
        Me.chbDot3.Text = "D"
        '
        'btnColor3
        '
        Me.btnColor3.Location = New System.Drawing.Point(312, 0)
        Me.btnColor3.Name = "btnColor3"
        Me.btnColor3.Size = New System.Drawing.Size(21, 21)
        Me.btnColor3.TabIndex = 43
        Me.btnColor3.Tag = "3"
        Me.btnColor3.Text = "C"
        '
        'pnlF3
        '
        Me.pnlF3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pnlF3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlF3.Location = New System.Drawing.Point(60, 20)
        Me.pnlF3.Name = "pnlF3"
        Me.pnlF3.Size = New System.Drawing.Size(200, 136)
        Me.pnlF3.TabIndex = 1
        Me.pnlF3.Tag = "3"
        '
        'cmbScale3
        '
        Me.cmbScale3.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbScale3.CausesValidation = False
        Me.cmbScale3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScale3.ItemHeight = 13
        Me.cmbScale3.Items.AddRange(New Object() {"100:1"})
        Me.cmbScale3.Location = New System.Drawing.Point(4, 156)
        Me.cmbScale3.MaxDropDownItems = 20
        Me.cmbScale3.Name = "cmbScale3"
        Me.cmbScale3.Size = New System.Drawing.Size(56, 21)
        Me.cmbScale3.TabIndex = 40
        Me.cmbScale3.Tag = "3"
        '
        'cmbChannel3
        '
        Me.cmbChannel3.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbChannel3.CausesValidation = False
        Me.cmbChannel3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel3.Location = New System.Drawing.Point(60, 0)
        Me.cmbChannel3.Name = "cmbChannel3"
        Me.cmbChannel3.Size = New System.Drawing.Size(200, 21)
        Me.cmbChannel3.TabIndex = 41
        Me.cmbChannel3.Tag = "3"
        '
        'pnlGridY3
        '
        Me.pnlGridY3.Location = New System.Drawing.Point(4, 20)
        Me.pnlGridY3.Name = "pnlGridY3"
        Me.pnlGridY3.Size = New System.Drawing.Size(56, 136)
        Me.pnlGridY3.TabIndex = 22
        Me.pnlGridY3.Tag = "3"
        '
        'pnlGridX3
        '
        Me.pnlGridX3.Location = New System.Drawing.Point(60, 156)
        Me.pnlGridX3.Name = "pnlGridX3"
        Me.pnlGridX3.Size = New System.Drawing.Size(276, 20)
        Me.pnlGridX3.TabIndex = 23
        Me.pnlGridX3.Tag = "3"
        '
        'lblChannel3
        '
        Me.lblChannel3.Location = New System.Drawing.Point(4, 4)
        Me.lblChannel3.Name = "lblChannel3"
        Me.lblChannel3.Size = New System.Drawing.Size(50, 16)
        Me.lblChannel3.TabIndex = 17
        Me.lblChannel3.Tag = "3"
        Me.lblChannel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnl2
        '
        Me.pnl2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnl2.Controls.Add(Me.lblAverage2)
        Me.pnl2.Controls.Add(Me.chbDot2)
        Me.pnl2.Controls.Add(Me.btnColor2)
        Me.pnl2.Controls.Add(Me.pnlF2)
        Me.pnl2.Controls.Add(Me.cmbScale2)
        Me.pnl2.Controls.Add(Me.cmbChannel2)
        Me.pnl2.Controls.Add(Me.pnlGridY2)
        Me.pnl2.Controls.Add(Me.pnlGridX2)
        Me.pnl2.Controls.Add(Me.lblChannel2)
        Me.pnl2.Location = New System.Drawing.Point(8, 192)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(340, 180)
        Me.pnl2.TabIndex = 16
        '
        'lblAverage2
        '
        Me.lblAverage2.Location = New System.Drawing.Point(264, 44)
        Me.lblAverage2.Name = "lblAverage2"
        Me.lblAverage2.Size = New System.Drawing.Size(56, 16)
        Me.lblAverage2.TabIndex = 41
        Me.lblAverage2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chbDot2
        '
        Me.chbDot2.Appearance = System.Windows.Forms.Appearance.Button
        Me.chbDot2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chbDot2.Location = New System.Drawing.Point(288, 0)
        Me.chbDot2.Name = "chbDot2"
        Me.chbDot2.Size = New System.Drawing.Size(21, 21)
        Me.chbDot2.TabIndex = 39
        Me.chbDot2.Tag = "2"
        Me.chbDot2.Text = "D"
        '
        'btnColor2
        '
        Me.btnColor2.Location = New System.Drawing.Point(312, 0)
        Me.btnColor2.Name = "btnColor2"
        Me.btnColor2.Size = New System.Drawing.Size(21, 21)
        Me.btnColor2.TabIndex = 40
        Me.btnColor2.Tag = "2"
        Me.btnColor2.Text = "C"
        '
        'pnlF2
        '
        Me.pnlF2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pnlF2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlF2.Location = New System.Drawing.Point(60, 20)
        Me.pnlF2.Name = "pnlF2"
        Me.pnlF2.Size = New System.Drawing.Size(200, 136)
        Me.pnlF2.TabIndex = 1
        Me.pnlF2.Tag = "2"
        '
        'cmbScale2
        '
        Me.cmbScale2.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbScale2.CausesValidation = False
        Me.cmbScale2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScale2.ItemHeight = 13
        Me.cmbScale2.Items.AddRange(New Object() {"100:1"})
        Me.cmbScale2.Location = New System.Drawing.Point(4, 156)
        Me.cmbScale2.MaxDropDownItems = 20
        Me.cmbScale2.Name = "cmbScale2"
        Me.cmbScale2.Size = New System.Drawing.Size(56, 21)
        Me.cmbScale2.TabIndex = 37
        Me.cmbScale2.Tag = "2"
        '
        'cmbChannel2
        '
        Me.cmbChannel2.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbChannel2.CausesValidation = False
        Me.cmbChannel2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel2.Location = New System.Drawing.Point(60, 0)
        Me.cmbChannel2.Name = "cmbChannel2"
        Me.cmbChannel2.Size = New System.Drawing.Size(200, 21)
        Me.cmbChannel2.TabIndex = 38
        Me.cmbChannel2.Tag = "2"
        '
        'pnlGridY2
        '
        Me.pnlGridY2.Location = New System.Drawing.Point(4, 20)
        Me.pnlGridY2.Name = "pnlGridY2"
        Me.pnlGridY2.Size = New System.Drawing.Size(56, 136)
        Me.pnlGridY2.TabIndex = 22
        Me.pnlGridY2.Tag = "2"
        '
        'pnlGridX2
        '
        Me.pnlGridX2.Location = New System.Drawing.Point(60, 156)
        Me.pnlGridX2.Name = "pnlGridX2"
        Me.pnlGridX2.Size = New System.Drawing.Size(276, 20)
        Me.pnlGridX2.TabIndex = 23
        Me.pnlGridX2.Tag = "2"
        '
        'lblChannel2
        '
        Me.lblChannel2.Location = New System.Drawing.Point(4, 4)
        Me.lblChannel2.Name = "lblChannel2"
        Me.lblChannel2.Size = New System.Drawing.Size(50, 16)
        Me.lblChannel2.TabIndex = 17
        Me.lblChannel2.Tag = "2"
        Me.lblChannel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnl1
        '
        Me.pnl1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnl1.Controls.Add(Me.lblAverage1)
        Me.pnl1.Controls.Add(Me.chbDot1)
        Me.pnl1.Controls.Add(Me.btnColor1)
        Me.pnl1.Controls.Add(Me.pnlF1)
        Me.pnl1.Controls.Add(Me.cmbScale1)
        Me.pnl1.Controls.Add(Me.cmbChannel1)
        Me.pnl1.Controls.Add(Me.pnlGridY1)
        Me.pnl1.Controls.Add(Me.pnlGridX1)
        Me.pnl1.Controls.Add(Me.lblChannel1)
        Me.pnl1.Location = New System.Drawing.Point(352, 8)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(340, 180)
        Me.pnl1.TabIndex = 15
        '
        'lblAverage1
        '
        Me.lblAverage1.Location = New System.Drawing.Point(4, 156)
        Me.lblAverage1.Name = "lblAverage1"
        Me.lblAverage1.Size = New System.Drawing.Size(56, 16)
        Me.lblAverage1.TabIndex = 38
        Me.lblAverage1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chbDot1
        '
        Me.chbDot1.Appearance = System.Windows.Forms.Appearance.Button
        Me.chbDot1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chbDot1.Location = New System.Drawing.Point(284, 0)
        Me.chbDot1.Name = "chbDot1"
        Me.chbDot1.Size = New System.Drawing.Size(21, 21)
        Me.chbDot1.TabIndex = 36
        Me.chbDot1.Tag = "1"
        Me.chbDot1.Text = "D"
        '
        'btnColor1
        '
        Me.btnColor1.Location = New System.Drawing.Point(312, 0)
        Me.btnColor1.Name = "btnColor1"
        Me.btnColor1.Size = New System.Drawing.Size(21, 21)
        Me.btnColor1.TabIndex = 37
        Me.btnColor1.Tag = "1"
        Me.btnColor1.Text = "C"
        '
        'pnlF1
        '
        Me.pnlF1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pnlF1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlF1.Location = New System.Drawing.Point(60, 20)
        Me.pnlF1.Name = "pnlF1"
        Me.pnlF1.Size = New System.Drawing.Size(200, 136)
        Me.pnlF1.TabIndex = 1
        Me.pnlF1.Tag = "1"
        '
        'cmbScale1
        '
        Me.cmbScale1.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbScale1.CausesValidation = False
        Me.cmbScale1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScale1.ItemHeight = 13
        Me.cmbScale1.Items.AddRange(New Object() {"100:1"})
        Me.cmbScale1.Location = New System.Drawing.Point(4, 0)
        Me.cmbScale1.MaxDropDownItems = 20
        Me.cmbScale1.Name = "cmbScale1"
        Me.cmbScale1.Size = New System.Drawing.Size(56, 21)
        Me.cmbScale1.TabIndex = 34
        Me.cmbScale1.Tag = "1"
        '
        'cmbChannel1
        '
        Me.cmbChannel1.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbChannel1.CausesValidation = False
        Me.cmbChannel1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel1.Location = New System.Drawing.Point(108, 0)
        Me.cmbChannel1.Name = "cmbChannel1"
        Me.cmbChannel1.Size = New System.Drawing.Size(200, 21)
        Me.cmbChannel1.TabIndex = 35
        Me.cmbChannel1.Tag = "1"
        '
        'pnlGridY1
        '
        Me.pnlGridY1.Location = New System.Drawing.Point(4, 20)
        Me.pnlGridY1.Name = "pnlGridY1"
        Me.pnlGridY1.Size = New System.Drawing.Size(56, 136)
        Me.pnlGridY1.TabIndex = 22
        Me.pnlGridY1.Tag = "1"
        '
        'pnlGridX1
        '
        Me.pnlGridX1.Location = New System.Drawing.Point(60, 156)
        Me.pnlGridX1.Name = "pnlGridX1"
        Me.pnlGridX1.Size = New System.Drawing.Size(276, 20)
        Me.pnlGridX1.TabIndex = 23
        Me.pnlGridX1.Tag = "1"
        '
        'lblChannel1
        '
        Me.lblChannel1.Location = New System.Drawing.Point(52, 4)
        Me.lblChannel1.Name = "lblChannel1"
        Me.lblChannel1.Size = New System.Drawing.Size(50, 16)
        Me.lblChannel1.TabIndex = 17
        Me.lblChannel1.Tag = "1"
        Me.lblChannel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnl0
        '
        Me.pnl0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnl0.Controls.Add(Me.lblAverage0)
        Me.pnl0.Controls.Add(Me.chbDot0)
        Me.pnl0.Controls.Add(Me.btnColor0)
        Me.pnl0.Controls.Add(Me.pnlF0)
        Me.pnl0.Controls.Add(Me.cmbScale0)
        Me.pnl0.Controls.Add(Me.cmbChannel0)
        Me.pnl0.Controls.Add(Me.pnlGridY0)
        Me.pnl0.Controls.Add(Me.pnlGridX0)
        Me.pnl0.Controls.Add(Me.lblChannel0)
        Me.pnl0.Location = New System.Drawing.Point(8, 8)
        Me.pnl0.Name = "pnl0"
        Me.pnl0.Size = New System.Drawing.Size(340, 180)
        Me.pnl0.TabIndex = 14
        '
        'lblAverage0
        '
        Me.lblAverage0.Location = New System.Drawing.Point(4, 150)
        Me.lblAverage0.Name = "lblAverage0"
        Me.lblAverage0.Size = New System.Drawing.Size(56, 25)
        Me.lblAverage0.TabIndex = 35
        Me.lblAverage0.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'chbDot0
        '
        Me.chbDot0.Appearance = System.Windows.Forms.Appearance.Button
        Me.chbDot0.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chbDot0.Location = New System.Drawing.Point(288, 0)
        Me.chbDot0.Name = "chbDot0"
        Me.chbDot0.Size = New System.Drawing.Size(21, 21)
        Me.chbDot0.TabIndex = 33
        Me.chbDot0.Tag = "0"
        Me.chbDot0.Text = "D"
        '
        'btnColor0
        '
        Me.btnColor0.Location = New System.Drawing.Point(312, 0)
        Me.btnColor0.Name = "btnColor0"
        Me.btnColor0.Size = New System.Drawing.Size(21, 21)
        Me.btnColor0.TabIndex = 34
        Me.btnColor0.Tag = "0"
        Me.btnColor0.Text = "C"
        '
        'pnlF0
        '
        Me.pnlF0.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pnlF0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlF0.Location = New System.Drawing.Point(60, 20)
        Me.pnlF0.Name = "pnlF0"
        Me.pnlF0.Size = New System.Drawing.Size(200, 136)
        Me.pnlF0.TabIndex = 1
        Me.pnlF0.Tag = "0"
        '
        'cmbScale0
        '
        Me.cmbScale0.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbScale0.CausesValidation = False
        Me.cmbScale0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScale0.ItemHeight = 13
        Me.cmbScale0.Items.AddRange(New Object() {"100:1"})
        Me.cmbScale0.Location = New System.Drawing.Point(4, 0)
        Me.cmbScale0.MaxDropDownItems = 20
        Me.cmbScale0.Name = "cmbScale0"
        Me.cmbScale0.Size = New System.Drawing.Size(56, 21)
        Me.cmbScale0.TabIndex = 31
        Me.cmbScale0.Tag = "0"
        '
        'cmbChannel0
        '
        Me.cmbChannel0.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbChannel0.CausesValidation = False
        Me.cmbChannel0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChannel0.Location = New System.Drawing.Point(64, 0)
        Me.cmbChannel0.Name = "cmbChannel0"
        Me.cmbChannel0.Size = New System.Drawing.Size(216, 21)
        Me.cmbChannel0.TabIndex = 32
        Me.cmbChannel0.Tag = "0"
        '
        'pnlGridY0
        '
        Me.pnlGridY0.Location = New System.Drawing.Point(4, 20)
        Me.pnlGridY0.Name = "pnlGridY0"
        Me.pnlGridY0.Size = New System.Drawing.Size(56, 136)
        Me.pnlGridY0.TabIndex = 22
        Me.pnlGridY0.Tag = "0"
        '
        'pnlGridX0
        '
        Me.pnlGridX0.Location = New System.Drawing.Point(60, 156)
        Me.pnlGridX0.Name = "pnlGridX0"
        Me.pnlGridX0.Size = New System.Drawing.Size(276, 20)
        Me.pnlGridX0.TabIndex = 23
        Me.pnlGridX0.Tag = "0"
        '
        'lblChannel0
        '
        Me.lblChannel0.Location = New System.Drawing.Point(60, 4)
        Me.lblChannel0.Name = "lblChannel0"
        Me.lblChannel0.Size = New System.Drawing.Size(50, 16)
        Me.lblChannel0.TabIndex = 17
        Me.lblChannel0.Tag = "0"
        Me.lblChannel0.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlSelect
        '
        Me.pnlSelect.Controls.Add(Me.lblSyncStart_mks)
        Me.pnlSelect.Controls.Add(Me.lblRegStart_mks)
        Me.pnlSelect.Controls.Add(Me.btnDeleteChartTabPage)
        Me.pnlSelect.Controls.Add(Me.btnNewChartTabPage)
        Me.pnlSelect.Controls.Add(Me.lblSyncStartDate)
        Me.pnlSelect.Controls.Add(Me.lblRegStartDate)
        Me.pnlSelect.Controls.Add(Me.hsbSync)
        Me.pnlSelect.Controls.Add(Me.cmbSync)
        Me.pnlSelect.Controls.Add(Me.hsbReg)
        Me.pnlSelect.Controls.Add(Me.cmbReg)
        Me.pnlSelect.Controls.Add(Me.Label7)
        Me.pnlSelect.Controls.Add(Me.Label6)
        Me.pnlSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSelect.Location = New System.Drawing.Point(0, 0)
        Me.pnlSelect.Name = "pnlSelect"
        Me.pnlSelect.Size = New System.Drawing.Size(928, 52)
        Me.pnlSelect.TabIndex = 5
        '
        'lblSyncStart_mks
        '
        Me.lblSyncStart_mks.Location = New System.Drawing.Point(300, 32)
        Me.lblSyncStart_mks.Name = "lblSyncStart_mks"
        Me.lblSyncStart_mks.Size = New System.Drawing.Size(132, 16)
        Me.lblSyncStart_mks.TabIndex = 36
        Me.lblSyncStart_mks.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRegStart_mks
        '
        Me.lblRegStart_mks.Location = New System.Drawing.Point(300, 8)
        Me.lblRegStart_mks.Name = "lblRegStart_mks"
        Me.lblRegStart_mks.Size = New System.Drawing.Size(132, 16)
        Me.lblRegStart_mks.TabIndex = 35
        Me.lblRegStart_mks.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnDeleteChartTabPage
        '
        Me.btnDeleteChartTabPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteChartTabPage.Image = CType(resources.GetObject("btnDeleteChartTabPage.Image"), System.Drawing.Image)
        Me.btnDeleteChartTabPage.Location = New System.Drawing.Point(900, 28)
        Me.btnDeleteChartTabPage.Name = "btnDeleteChartTabPage"
        Me.btnDeleteChartTabPage.Size = New System.Drawing.Size(24, 24)
        Me.btnDeleteChartTabPage.TabIndex = 33
        '
        'btnNewChartTabPage
        '
        Me.btnNewChartTabPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNewChartTabPage.Image = CType(resources.GetObject("btnNewChartTabPage.Image"), System.Drawing.Image)
        Me.btnNewChartTabPage.Location = New System.Drawing.Point(900, 4)
        Me.btnNewChartTabPage.Name = "btnNewChartTabPage"
        Me.btnNewChartTabPage.Size = New System.Drawing.Size(24, 24)
        Me.btnNewChartTabPage.TabIndex = 32
        '
        'lblSyncStartDate
        '
        Me.lblSyncStartDate.Location = New System.Drawing.Point(172, 32)
        Me.lblSyncStartDate.Name = "lblSyncStartDate"
        Me.lblSyncStartDate.Size = New System.Drawing.Size(128, 16)
        Me.lblSyncStartDate.TabIndex = 34
        Me.lblSyncStartDate.Text = "No Sync.Periods"
        Me.lblSyncStartDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRegStartDate
        '
        Me.lblRegStartDate.Location = New System.Drawing.Point(172, 8)
        Me.lblRegStartDate.Name = "lblRegStartDate"
        Me.lblRegStartDate.Size = New System.Drawing.Size(128, 16)
        Me.lblRegStartDate.TabIndex = 33
        Me.lblRegStartDate.Text = "02/02/2005 12:22 AM"
        Me.lblRegStartDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'hsbSync
        '
        Me.hsbSync.Location = New System.Drawing.Point(432, 32)
        Me.hsbSync.Name = "hsbSync"
        Me.hsbSync.Size = New System.Drawing.Size(460, 16)
        Me.hsbSync.TabIndex = 31
        Me.hsbSync.TabStop = True
        '
        'cmbSync
        '
        Me.cmbSync.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbSync.CausesValidation = False
        Me.cmbSync.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSync.ItemHeight = 13
        Me.cmbSync.Items.AddRange(New Object() {"1", "10"})
        Me.cmbSync.Location = New System.Drawing.Point(84, 28)
        Me.cmbSync.MaxDropDownItems = 30
        Me.cmbSync.Name = "cmbSync"
        Me.cmbSync.Size = New System.Drawing.Size(88, 21)
        Me.cmbSync.TabIndex = 29
        '
        'hsbReg
        '
        Me.hsbReg.Location = New System.Drawing.Point(432, 8)
        Me.hsbReg.Name = "hsbReg"
        Me.hsbReg.Size = New System.Drawing.Size(460, 16)
        Me.hsbReg.TabIndex = 30
        Me.hsbReg.TabStop = True
        '
        'cmbReg
        '
        Me.cmbReg.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmbReg.CausesValidation = False
        Me.cmbReg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReg.ItemHeight = 13
        Me.cmbReg.Items.AddRange(New Object() {"999/0002", "2/0002"})
        Me.cmbReg.Location = New System.Drawing.Point(84, 4)
        Me.cmbReg.MaxDropDownItems = 30
        Me.cmbReg.Name = "cmbReg"
        Me.cmbReg.Size = New System.Drawing.Size(88, 21)
        Me.cmbReg.TabIndex = 28
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(4, 32)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 16)
        Me.Label7.TabIndex = 30
        Me.Label7.Text = "Step/S.Periods"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 16)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Step/Reg.Num."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbpOptions
        '
        Me.tbpOptions.AutoScroll = True
        Me.tbpOptions.Controls.Add(Me.grbGeneralOptions)
        Me.tbpOptions.Controls.Add(Me.grbLogicalChannelParameters)
        Me.tbpOptions.Location = New System.Drawing.Point(4, 22)
        Me.tbpOptions.Name = "tbpOptions"
        Me.tbpOptions.Size = New System.Drawing.Size(928, 443)
        Me.tbpOptions.TabIndex = 3
        Me.tbpOptions.Tag = "Options"
        Me.tbpOptions.Text = "Logical Channels"
        Me.tbpOptions.ToolTipText = "Logical Channels Details and Common Options"
        '
        'grbGeneralOptions
        '
        Me.grbGeneralOptions.Controls.Add(Me.lblDebug)
        Me.grbGeneralOptions.Controls.Add(Me.labComment)
        Me.grbGeneralOptions.Controls.Add(Me.Label16)
        Me.grbGeneralOptions.Controls.Add(Me.txtExpADCFrequency)
        Me.grbGeneralOptions.Controls.Add(Me.Label15)
        Me.grbGeneralOptions.Controls.Add(Me.txtExpRegPoints)
        Me.grbGeneralOptions.Controls.Add(Me.Label14)
        Me.grbGeneralOptions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grbGeneralOptions.Location = New System.Drawing.Point(0, 383)
        Me.grbGeneralOptions.Name = "grbGeneralOptions"
        Me.grbGeneralOptions.Size = New System.Drawing.Size(928, 60)
        Me.grbGeneralOptions.TabIndex = 16
        Me.grbGeneralOptions.TabStop = False
        Me.grbGeneralOptions.Text = " General Options"
        '
        'lblDebug
        '
        Me.lblDebug.Location = New System.Drawing.Point(8, 40)
        Me.lblDebug.Name = "lblDebug"
        Me.lblDebug.Size = New System.Drawing.Size(324, 16)
        Me.lblDebug.TabIndex = 22
        '
        'labComment
        '
        Me.labComment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.labComment.Location = New System.Drawing.Point(340, 20)
        Me.labComment.Name = "labComment"
        Me.labComment.Size = New System.Drawing.Size(576, 32)
        Me.labComment.TabIndex = 21
        Me.labComment.Text = "Label8"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(264, 20)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(24, 16)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "kHz"
        '
        'txtExpADCFrequency
        '
        Me.txtExpADCFrequency.Location = New System.Drawing.Point(240, 16)
        Me.txtExpADCFrequency.MaxLength = 3
        Me.txtExpADCFrequency.Name = "txtExpADCFrequency"
        Me.txtExpADCFrequency.ReadOnly = True
        Me.txtExpADCFrequency.Size = New System.Drawing.Size(24, 20)
        Me.txtExpADCFrequency.TabIndex = 18
        Me.txtExpADCFrequency.Text = "100"
        Me.txtExpADCFrequency.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(156, 20)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(88, 16)
        Me.Label15.TabIndex = 17
        Me.Label15.Text = "ADC Frequency"
        '
        'txtExpRegPoints
        '
        Me.txtExpRegPoints.Location = New System.Drawing.Point(104, 16)
        Me.txtExpRegPoints.MaxLength = 4
        Me.txtExpRegPoints.Name = "txtExpRegPoints"
        Me.txtExpRegPoints.ReadOnly = True
        Me.txtExpRegPoints.Size = New System.Drawing.Size(32, 20)
        Me.txtExpRegPoints.TabIndex = 16
        Me.txtExpRegPoints.Text = "200"
        Me.txtExpRegPoints.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 20)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 16)
        Me.Label14.TabIndex = 15
        Me.Label14.Text = "Registration Points"
        '
        'grbLogicalChannelParameters
        '
        Me.grbLogicalChannelParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbLogicalChannelParameters.Controls.Add(Me.dgrChannels)
        Me.grbLogicalChannelParameters.Location = New System.Drawing.Point(0, 8)
        Me.grbLogicalChannelParameters.Name = "grbLogicalChannelParameters"
        Me.grbLogicalChannelParameters.Size = New System.Drawing.Size(928, 232)
        Me.grbLogicalChannelParameters.TabIndex = 17
        Me.grbLogicalChannelParameters.TabStop = False
        Me.grbLogicalChannelParameters.Text = " Logical Channel Parameters"
        '
        'dgrChannels
        '
        Me.dgrChannels.AllowNavigation = False
        Me.dgrChannels.AllowSorting = False
        Me.dgrChannels.CaptionVisible = False
        Me.dgrChannels.CausesValidation = False
        Me.dgrChannels.ContextMenu = Me.cmnChannelOptions
        Me.dgrChannels.DataMember = ""
        Me.dgrChannels.DataSource = Me.tblChannels
        Me.dgrChannels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgrChannels.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgrChannels.Location = New System.Drawing.Point(3, 16)
        Me.dgrChannels.Name = "dgrChannels"
        Me.dgrChannels.ParentRowsVisible = False
        Me.dgrChannels.PreferredColumnWidth = 100
        Me.dgrChannels.ReadOnly = True
        Me.dgrChannels.RowHeaderWidth = 17
        Me.dgrChannels.Size = New System.Drawing.Size(922, 213)
        Me.dgrChannels.TabIndex = 15
        Me.dgrChannels.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        '
        'cmnChannelOptions
        '
        Me.cmnChannelOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditChannelOptions})
        '
        'mnuEditChannelOptions
        '
        Me.mnuEditChannelOptions.DefaultItem = True
        Me.mnuEditChannelOptions.Index = 0
        Me.mnuEditChannelOptions.ShowShortcut = False
        Me.mnuEditChannelOptions.Text = "Edit"
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.AllowSorting = False
        Me.DataGridTableStyle2.DataGrid = Me.dgrChannels
        Me.DataGridTableStyle2.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.ChannelType, Me.ChannelName, Me.ChannelADCNum, Me.ChannelADCRange, Me.ChannelADCThreshold, Me.ChannelUserLevelOf0, Me.ChannelUserUnit, Me.ChannelUnitsPerVolt, Me.ChannelUserRange})
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle2.MappingName = "Channels"
        Me.DataGridTableStyle2.PreferredColumnWidth = 100
        Me.DataGridTableStyle2.ReadOnly = True
        Me.DataGridTableStyle2.RowHeaderWidth = 17
        '
        'ChannelType
        '
        Me.ChannelType.Format = ""
        Me.ChannelType.FormatInfo = Nothing
        Me.ChannelType.HeaderText = "Type"
        Me.ChannelType.MappingName = "Type"
        Me.ChannelType.NullText = ""
        Me.ChannelType.Width = 60
        '
        'ChannelName
        '
        Me.ChannelName.Format = ""
        Me.ChannelName.FormatInfo = Nothing
        Me.ChannelName.HeaderText = "Channel Name"
        Me.ChannelName.MappingName = "Name"
        Me.ChannelName.NullText = ""
        Me.ChannelName.Width = 220
        '
        'ChannelADCNum
        '
        Me.ChannelADCNum.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelADCNum.Format = ""
        Me.ChannelADCNum.FormatInfo = Nothing
        Me.ChannelADCNum.HeaderText = "ADC N "
        Me.ChannelADCNum.MappingName = "ADCNum"
        Me.ChannelADCNum.NullText = ""
        Me.ChannelADCNum.Width = 45
        '
        'ChannelADCRange
        '
        Me.ChannelADCRange.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelADCRange.Format = ""
        Me.ChannelADCRange.FormatInfo = Nothing
        Me.ChannelADCRange.HeaderText = "ADC Range "
        Me.ChannelADCRange.MappingName = "ADCRange"
        Me.ChannelADCRange.NullText = ""
        Me.ChannelADCRange.Width = 70
        '
        'ChannelADCThreshold
        '
        Me.ChannelADCThreshold.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelADCThreshold.Format = ""
        Me.ChannelADCThreshold.FormatInfo = Nothing
        Me.ChannelADCThreshold.HeaderText = "Op. Threshold"
        Me.ChannelADCThreshold.MappingName = "ADCThreshold"
        Me.ChannelADCThreshold.NullText = ""
        Me.ChannelADCThreshold.Width = 110
        '
        'ChannelUserLevelOf0
        '
        Me.ChannelUserLevelOf0.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelUserLevelOf0.Format = ""
        Me.ChannelUserLevelOf0.FormatInfo = Nothing
        Me.ChannelUserLevelOf0.HeaderText = "Level Of 0 "
        Me.ChannelUserLevelOf0.MappingName = "UserLevelOf0"
        Me.ChannelUserLevelOf0.NullText = ""
        Me.ChannelUserLevelOf0.Width = 75
        '
        'ChannelUserUnit
        '
        Me.ChannelUserUnit.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelUserUnit.Format = ""
        Me.ChannelUserUnit.FormatInfo = Nothing
        Me.ChannelUserUnit.HeaderText = "User Unit "
        Me.ChannelUserUnit.MappingName = "UserUnit"
        Me.ChannelUserUnit.NullText = ""
        Me.ChannelUserUnit.Width = 60
        '
        'ChannelUnitsPerVolt
        '
        Me.ChannelUnitsPerVolt.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.ChannelUnitsPerVolt.Format = ""
        Me.ChannelUnitsPerVolt.FormatInfo = Nothing
        Me.ChannelUnitsPerVolt.HeaderText = "User Units per Volt "
        Me.ChannelUnitsPerVolt.MappingName = "UnitsPerVolt"
        Me.ChannelUnitsPerVolt.NullText = ""
        Me.ChannelUnitsPerVolt.Width = 120
        '
        'ChannelUserRange
        '
        Me.ChannelUserRange.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.ChannelUserRange.Format = ""
        Me.ChannelUserRange.FormatInfo = Nothing
        Me.ChannelUserRange.HeaderText = "User Range"
        Me.ChannelUserRange.MappingName = "UserRange"
        Me.ChannelUserRange.NullText = ""
        Me.ChannelUserRange.Width = 220
        '
        'dlgSaveFile
        '
        Me.dlgSaveFile.DefaultExt = "csv"
        Me.dlgSaveFile.Filter = "Experiment Files|*.csv"
        Me.dlgSaveFile.Title = "Save Experiment As ..."
        '
        'dlgOpenFile
        '
        Me.dlgOpenFile.DefaultExt = "csv"
        Me.dlgOpenFile.Filter = "Experiment Files|*.csv"
        Me.dlgOpenFile.Title = "Select Experiment"
        '
        'DataGridTextBoxColumn8
        '
        Me.DataGridTextBoxColumn8.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.DataGridTextBoxColumn8.Format = ""
        Me.DataGridTextBoxColumn8.FormatInfo = Nothing
        Me.DataGridTextBoxColumn8.HeaderText = "0"
        Me.DataGridTextBoxColumn8.MappingName = "0"
        Me.DataGridTextBoxColumn8.NullText = ""
        Me.DataGridTextBoxColumn8.ReadOnly = True
        Me.DataGridTextBoxColumn8.Width = 50
        '
        'dlgColor
        '
        Me.dlgColor.AnyColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(916, 315)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "0"
        Me.TabPage1.Text = "MultiChart Page 1"
        '
        'frmResponse
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(936, 513)
        Me.Controls.Add(Me.tabResponse)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.tlbCommands)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmResponse"
        Me.Text = "Response"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tabResponse.ResumeLayout(False)
        Me.tbpSteps.ResumeLayout(False)
        Me.pnlCommon.ResumeLayout(False)
        CType(Me.dgrSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dstExperiment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tblSteps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tblChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpResults.ResumeLayout(False)
        Me.tabResults.ResumeLayout(False)
        Me.tbpCharts.ResumeLayout(False)
        Me.pnl3.ResumeLayout(False)
        Me.pnl2.ResumeLayout(False)
        Me.pnl1.ResumeLayout(False)
        Me.pnl0.ResumeLayout(False)
        Me.pnlSelect.ResumeLayout(False)
        Me.tbpOptions.ResumeLayout(False)
        Me.grbGeneralOptions.ResumeLayout(False)
        Me.grbLogicalChannelParameters.ResumeLayout(False)
        CType(Me.dgrChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
