Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class frmResponse
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Starts False for each new form.
	''' </summary>
	Private MeIsLoaded As Boolean = False
	''' <summary>
	''' VB runs field initializers right after MyBase.New returns and before InitializeComponent, so
	''' this tooltip already exists while the controls are being built; since it is not WithEvents,
	''' no Handles clause can attach to it.
	''' </summary>
	Friend TTip As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip

#Region " Windows Form Designer generated code "

	''' <summary>
	''' InitializeComponent creates every control below, so they are all Nothing until it returns.
	''' </summary>
	Public Sub New()
		' MyBase.New has to be the first statement, and the initializers for MeIsLoaded and TTip
		' run straight after it, before any control exists.
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		' Managed components are released only on the Dispose() path; on the finalizer path
		' (disposing False) other objects may already be finalized, so they are left alone.
		If disposing Then
			' The designer creates components only when some component needs a container, so it
			' can be Nothing here.
			If Not components Is Nothing Then
				' Disposing the container disposes each component that was added to it, such as
				' timers or image lists that have no parent control to release them.
				components.Dispose()
			End If
		End If
		' Always called, on both paths, so the base form releases its window handle and child
		' controls.
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' Handles clauses on these WithEvents fields attach when a field is assigned, so assigning a
	''' new object to a field moves its handlers to that object.
	''' </summary>
	Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
	''' <summary>
	''' A MainMenu takes effect only once it is assigned to the form's Menu property; until then its
	''' items raise no Click events.
	''' </summary>
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
	''' <summary>
	''' Controls on a TabPage that has not yet been shown may not have created their window handles,
	''' so code that needs a handle can act differently on the hidden tab.
	''' </summary>
	Friend WithEvents tabResponse As System.Windows.Forms.TabControl
	Friend WithEvents tlbCommands As System.Windows.Forms.ToolBar
	Friend WithEvents tbpOptions As System.Windows.Forms.TabPage
	''' <summary>
	''' These DataColumn fields point at the same objects held in the tables' Columns collections,
	''' so a column renamed or removed through the collection stays renamed or removed when reached
	''' through its field.
	''' </summary>
	Friend WithEvents tblSteps As System.Data.DataTable
	Friend WithEvents clnStepNumber As System.Data.DataColumn
	Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
	Friend WithEvents tblChannels As System.Data.DataTable
	Friend WithEvents clnName As System.Data.DataColumn
	Friend WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents Label15 As System.Windows.Forms.Label
	Friend WithEvents Label16 As System.Windows.Forms.Label
	Friend WithEvents clnADCNum As System.Data.DataColumn
	Friend WithEvents clnADCRange As System.Data.DataColumn
	Friend WithEvents clnUserLevelOf0 As System.Data.DataColumn
	Friend WithEvents clnUserUnit As System.Data.DataColumn
    Friend WithEvents clnUnitsPerVolt As System.Data.DataColumn
	''' <summary>
	''' A MenuItem can belong to only one parent menu at a time; adding it to a second menu takes it
	''' out of the first, so each context menu needs its own item objects.
	''' </summary>
	Friend WithEvents cmnChannelOptions As System.Windows.Forms.ContextMenu
	Friend WithEvents mnuEditChannelOptions As System.Windows.Forms.MenuItem
	Friend WithEvents grbGeneralOptions As System.Windows.Forms.GroupBox
	Friend WithEvents grbLogicalChannelParameters As System.Windows.Forms.GroupBox
	Friend WithEvents tbpSteps As System.Windows.Forms.TabPage
	Friend WithEvents clnStepStatus As System.Data.DataColumn
	Friend WithEvents clnStepType As System.Data.DataColumn
	Friend WithEvents clnRegistration As System.Data.DataColumn
	Friend WithEvents clnSynchronization As System.Data.DataColumn
	Friend WithEvents clnOutput0 As System.Data.DataColumn
	Friend WithEvents mnuStepEdit As System.Windows.Forms.MenuItem
	Friend WithEvents mnuStepInsert As System.Windows.Forms.MenuItem
	Friend WithEvents mnuStepDelete As System.Windows.Forms.MenuItem
	Friend WithEvents cmnStep As System.Windows.Forms.ContextMenu
	Friend WithEvents clnUserRange As System.Data.DataColumn
	''' <summary>
	''' A DataGridTableStyle applies only to the table whose name equals its MappingName, and each
	''' DataGridTextBoxColumn only to the column whose name equals its MappingName; renaming a table
	''' or column without updating the matching style makes the grid fall back to default columns.
	''' </summary>
	Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents ChannelName As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelADCNum As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelADCRange As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelUserLevelOf0 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelUserUnit As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelUnitsPerVolt As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents ChannelUserRange As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents clnType As System.Data.DataColumn
    Friend WithEvents ChannelType As System.Windows.Forms.DataGridTextBoxColumn
	''' <summary>
	''' These three fields are Public while the rest are Friend, so code in other assemblies can
	''' reach the data set and both grids directly.
	''' </summary>
	Public WithEvents dstExperiment As System.Data.DataSet
	''' <summary>
	''' A DataGrid holds a cell edit until the current cell or row changes or the edit is ended, so
	''' a row can still hold the old value while the cell shows the new one.
	''' </summary>
	Public WithEvents dgrChannels As System.Windows.Forms.DataGrid
	Public WithEvents dgrSteps As System.Windows.Forms.DataGrid
	Friend WithEvents mnuStepNew As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileSaveAs As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileNewBlank As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
	''' <summary>
	''' ShowDialog returns a DialogResult, and FileName is meaningful only when that result is OK; a
	''' cancelled dialog leaves FileName holding whatever it had before.
	''' </summary>
	Friend WithEvents dlgSaveFile As System.Windows.Forms.SaveFileDialog
	Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
	''' <summary>
	''' A ToolBarButton's ImageIndex is a position in the toolbar's ImageList, so inserting or
	''' reordering images here moves the icons shown on the buttons.
	''' </summary>
	Friend WithEvents imlButtons As System.Windows.Forms.ImageList
	Friend WithEvents mnuFileNewOn As System.Windows.Forms.MenuItem
	''' <summary>
	''' A ToolBar raises one ButtonClick event for all its buttons, so the handler has to compare
	''' the clicked button against these fields.
	''' </summary>
	Friend WithEvents tbbFileNewBlank As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbFileNewOn As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbFileOpen As System.Windows.Forms.ToolBarButton
	''' <summary>
	''' Dispose above releases this container only when it is not Nothing, so the field may stay
	''' unset.
	''' </summary>
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' These two flags are plain Booleans with no initializer, so they read False until some code
	''' assigns them.
	''' </summary>
	Friend OptionsEditEnabled As Boolean
	Friend StepEditEnabled As Boolean
	Friend WithEvents ChannelADCThreshold As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn4 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn5 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn6 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn7 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents DataGridTextBoxColumn8 As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
	Friend WithEvents clnADCThreshold As System.Data.DataColumn
	''' <summary>
	''' A ComboBox reports SelectedIndex as -1 while nothing is selected, so code that indexes with
	''' it has to handle that case.
	''' </summary>
	Friend WithEvents cmbReg As System.Windows.Forms.ComboBox
	Friend WithEvents cmbSync As System.Windows.Forms.ComboBox
	''' <summary>
	''' ColorDialog.Color is worth reading only after ShowDialog returns OK; on Cancel it keeps the
	''' earlier color.
	''' </summary>
	Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
	''' <summary>
	''' When the user moves a scroll bar, Value stays between Minimum and Maximum - LargeChange + 1;
	''' for example Minimum 0, Maximum 100 and LargeChange 10 give at most 91 by scrolling.
	''' </summary>
	Friend WithEvents hsbReg As System.Windows.Forms.HScrollBar
	Friend WithEvents hsbSync As System.Windows.Forms.HScrollBar
	Friend WithEvents labComment As System.Windows.Forms.Label
	Friend WithEvents lblChanged As System.Windows.Forms.Label
	Friend WithEvents mnuExp As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExpManualStep As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExpReset As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExpStart As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExpStop As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileDAQOffLine As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMStep As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMStepDelete As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMStepEdit As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMStepInsert As System.Windows.Forms.MenuItem
	Friend WithEvents mnuMStepNew As System.Windows.Forms.MenuItem
	Friend WithEvents pnlCommon As System.Windows.Forms.Panel
	Friend WithEvents pnlSelect As System.Windows.Forms.Panel
	Friend WithEvents sep1 As System.Windows.Forms.ToolBarButton
	Friend WithEvents sep11 As System.Windows.Forms.ToolBarButton
	Friend WithEvents sep2 As System.Windows.Forms.ToolBarButton
	Friend WithEvents sep21 As System.Windows.Forms.ToolBarButton
	Friend WithEvents sep3 As System.Windows.Forms.ToolBarButton
	Friend WithEvents sep31 As System.Windows.Forms.ToolBarButton
	''' <summary>
	''' The toolbar raises no ButtonClick for a button whose Enabled is False, so disabling a button
	''' here blocks its command from the toolbar even while the matching menu item stays enabled.
	''' </summary>
	Friend WithEvents tbbExcel As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbExpManualStep As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbExpReset As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbExpStart As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbExpStop As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbFileSave As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbFileSaveAs As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbInsertStep As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbStepDelete As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbStepEdit As System.Windows.Forms.ToolBarButton
	Friend WithEvents tbbStepNew As System.Windows.Forms.ToolBarButton
	''' <summary>
	''' Text on these boxes is always a string, so numeric entries such as the ADC frequency or
	''' point count must be parsed before use, and that parse can fail on what the user types.
	''' </summary>
	Friend WithEvents txtComment As System.Windows.Forms.TextBox
	Friend WithEvents txtDate As System.Windows.Forms.TextBox
	Friend WithEvents txtExecutor As System.Windows.Forms.TextBox
	Friend WithEvents txtExpADCFrequency As System.Windows.Forms.TextBox
	Friend WithEvents txtExpRegPoints As System.Windows.Forms.TextBox
	Friend WithEvents txtExperiment As System.Windows.Forms.TextBox
	Friend WithEvents txtScenario As System.Windows.Forms.TextBox
	Friend WithEvents txtStatus As System.Windows.Forms.TextBox
#End Region

End Class
