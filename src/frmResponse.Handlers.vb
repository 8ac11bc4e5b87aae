' Event handlers for the response form. They load the form, keep the steps and channels grids on
' one highlighted row, and route toolbar buttons, menus and keys to the experiment, file and step
' routines. They also keep the result pickers in step with their scroll bars and forward chart and
' multichart page actions. Mouse-down handlers set OptionsEditEnabled and StepEditEnabled;
' double-click and context-menu handlers read them. MeIsLoaded and Charts_State decide whether
' resize and repaint requests reach the chart code. Every command that would discard work first
' passes Is_Safe_To_OverWrite.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel

Imports System.IO

Partial Public Class frmResponse
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Fills the channels grid first, then sets MeIsLoaded, then builds charts and multichart
	''' pages, loads an experiment and sets navigation. Chart resize handlers do nothing until
	''' MeIsLoaded is set.
	''' </summary>
	Private Sub frmResponse_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'*********************************
		'*** Form Response - initialize ***
		'*********************************
		
		'INITIALIZE MAIN FORM ITEMS
		Me.Text = Assembly_Name
		' Refresh repaints the form at once, so the new caption shows while the rest of loading
		' runs.
		Me.Refresh()
		
		' The two boxes show the current point count and ADC frequency as text.
		txtExpRegPoints.Text = CStr(ExpRegPoints)
		txtExpADCFrequency.Text = CStr(ExpADCFrequency)
		
		' The 5 and 10 microsecond channel shifts are written as constants. For example,
		' ADCPBlockTime_mks = 100 gives "ADC channel sampling period is 100 mks (with 5 mks
		' channels shift)."
		labComment.Text = "ADC channel sampling period is " & CStr(ADCPBlockTime_mks) & _
		                  " mks (with " & CStr(5#) & " mks channels shift)." & vbCrLf & _
		                  "DAC channel sampling period is " & CStr(DACPBlockTime_mks) & _
		                  " mks (with " & CStr(10#) & " mks channels shift)."
		
		'INITIALIZE Logical Channel
		Fill_Channels()
		
		' Set before Charts_Init, so a resize raised while the charts are built already reaches
		' Charts_Resize.
		MeIsLoaded = True
		
		'INITIALIZE CHARTS and MULTICHARTS
		Charts_Init()
		
		' The tab control is reached through Main.fResponse rather than Me, so this assumes
		' Main.fResponse is this same form instance.
		MultiCharts_Init(Main.fResponse.tabResults)
		
		' Runs after charts and multichart pages exist, then navigation is set for the loaded
		' experiment.
		Experiment_LoadNormalOrBlank()
		
		'SetNavigation
		Experiment_Navigation(True, False)
		
		' Trace entry that marks the end of form loading.
		lbStringWriter.Current_ProcThreads_Write("Response Form Load End", lbStringWriter.swTraceType.Global)
	End Sub
	
	Public Sub Fill_Channels()
		Dim I As Integer
		Dim row As DataRow
		
		' With LastChannel = 7, this adds eight rows, numbered 0 to 7.
		For I = 0 To LastChannel
			row = dstExperiment.Tables(1).NewRow
			LC(I).Fill_DataRow(row)
			dstExperiment.Tables(1).Rows.Add(row)
		Next I
		' Mono's DataGrid takes a current row only once its window exists, and the Options tab may
		' not have been shown yet.
		Dim GridHandle As IntPtr = dgrChannels.Handle
		' Makes row 0 current and highlights it, so the grid opens with a channel already chosen
		' for editing.
		dgrChannels.CurrentRowIndex = 0
		dgrChannels.Select(dgrChannels.CurrentRowIndex)
		dgrChannels.Refresh()

	End Sub
	
	''' <summary>
	''' Rewrites the existing rows in place rather than adding new ones. Fill_Channels must have run
	''' first, or Rows(I) does not exist.
	''' </summary>
	Public Sub Refresh_Channels()
		Dim I As Integer
		
		For I = 0 To LastChannel
			' Each row is un-highlighted as it is rewritten, so only the current row is selected
			' again afterwards.
			LC(I).Fill_DataRow(dstExperiment.Tables(1).Rows(I))
			dgrChannels.UnSelect(I)
		Next I
		' The current row index stays the same, so the user's chosen channel remains selected
		' after the refresh.
		dgrChannels.Select(dgrChannels.CurrentRowIndex)
		dgrChannels.Refresh()
	End Sub
	
	Public Sub Fill_Steps()
		'*******************************
		'FillSteps - Display Experiment Steps in Form Response TableOfSteps
		'*******************************
		
		Dim I, LastIndex As Integer
		Dim row As DataRow

		' A missing array becomes LastIndex = -1, so the loop below does not run and no row is
		' selected.
		If ExpSteps Is Nothing Then
			LastIndex = -1
		Else
			LastIndex = ExpSteps.GetUpperBound(0)
		End If

		' Rows are only appended, never cleared. Tables(0) must be emptied before calling this, or
		' steps appear twice.
		' Under Mono the grid loses its rows and current cell when an empty table gets its first
		' row, so the rows are added while the grid is unbound.
		dgrSteps.DataSource = Nothing
		' With three steps, GetUpperBound gives 2, and rows 0, 1 and 2 are appended.
		For I = 0 To LastIndex
			row = dstExperiment.Tables(0).NewRow
			ExpSteps(I).Fill_DataRow(row)
			dstExperiment.Tables(0).Rows.Add(row)
		Next I
		' Binding the grid again only after every row is in place means the grid sees the full
		' table at once.
		dgrSteps.DataSource = tblSteps
		
		' Only a non-empty list gets row 0 as current and highlighted; an empty grid is left
		' without a selection.
		If LastIndex <> -1 Then
			dgrSteps.CurrentRowIndex = 0
			dgrSteps.Select(dgrSteps.CurrentRowIndex)
		End If
		
		
	End Sub
	
	''' <summary>
	''' Whenever the cursor moves to another cell, the whole current row is highlighted again, so a
	''' row stays selected while the user moves between cells.
	''' </summary>
	Private Sub dgrChannels_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrChannels.CurrentCellChanged
		'**************************************************
		'**  StepParameters.CurrentCellChanged           **
		'**  Allow cursor to be inside any cell          **
		'**************************************************
		
		With dgrChannels
			' CurrentRowIndex is -1 when the grid has no rows, and Select is skipped in that case.
			If .CurrentRowIndex >= 0 Then
				.Select(.CurrentRowIndex)
			End If
		End With
	End Sub
	
	''' <summary>
	''' Highlights the current row again after the mouse is released, so a click cannot leave the
	''' grid with no visible selection.
	''' </summary>
	Private Sub dgrChannels_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgrChannels.MouseUp
		'**************************************************
		'**  StepParameters.MouseUp                      **
		'**  Denyes de-selection of Current Row          **
		'**************************************************
		
		With dgrChannels
			If .CurrentRowIndex >= 0 Then
				.Select(.CurrentRowIndex)
			End If
		End With
	End Sub
	
	''' <summary>
	''' Opens the channel editor only when the last mouse-down landed on a cell or row header. A
	''' double-click on a header or empty space does nothing.
	''' </summary>
	Private Sub dgrChannels_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrChannels.DoubleClick
		If OptionsEditEnabled Then
			ChannelOptions_Edit()
		End If
	End Sub
	
	''' <summary>
	''' Hit-tests the click. A cell or row header moves the current cell to column 0 of that row and
	''' highlights it. OptionsEditEnabled records whether the click hit a row, and both the
	''' double-click handler and the context menu read it.
	''' </summary>
	Private Sub dgrChannels_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgrChannels.MouseDown
		Dim grid As DataGrid
		Dim hti As DataGrid.HitTestInfo
		
		grid = CType(sender, DataGrid)
		hti = grid.HitTest(e.X, e.Y)
		
		' Or evaluates both sides, which does no harm here because both are plain comparisons.
		If ((hti.Type = DataGrid.HitTestType.Cell) Or (hti.Type = DataGrid.HitTestType.RowHeader)) Then
			If dgrChannels.CurrentRowIndex <> hti.Row Then
				dgrChannels.UnSelect(dgrChannels.CurrentRowIndex)
				dgrChannels.CurrentCell = New DataGridCell(hti.Row, 0)
				dgrChannels.Select(hti.Row)
			End If
			' Also set when the clicked row was already current, so clicking again on the selected
			' row still allows editing.
			OptionsEditEnabled = True
		Else
			OptionsEditEnabled = False
		End If
		
	End Sub
	
	''' <summary>
	''' The context menu's edit entry is greyed out unless the right-click that opened it landed on
	''' a row.
	''' </summary>
	Private Sub cmnChannelOptions_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnChannelOptions.Popup
		mnuEditChannelOptions.Enabled = OptionsEditEnabled
	End Sub
	
	Private Sub mnuEditChannelOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditChannelOptions.Click
		ChannelOptions_Edit()
	End Sub
	
	''' <summary>
	''' Same row-highlighting rule as the channels grid, applied to the steps grid.
	''' </summary>
	Private Sub dgrSteps_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrSteps.CurrentCellChanged
		'**************************************************
		'**  StepParameters.CurrentCellChanged           **
		'**  Allow cursor to be inside any cell          **
		'**************************************************
		
		With dgrSteps
			If .CurrentRowIndex >= 0 Then
				.Select(.CurrentRowIndex)
			End If
		End With
	End Sub
	
	Private Sub dgrSteps_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgrSteps.MouseUp
		'**************************************************
		'**  StepParameters.MouseUp                      **
		'**  Denyes de-selection of Current Row          **
		'**************************************************
		
		With dgrSteps
			If .CurrentRowIndex >= 0 Then
				.Select(.CurrentRowIndex)
			End If
		End With
	End Sub
	
	''' <summary>
	''' Edits a step on double-click only when StepEditEnabled is set, that is, when the last
	''' mouse-down hit a cell or row header.
	''' </summary>
	Private Sub dgrSteps_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrSteps.DoubleClick
		If StepEditEnabled Then
			Edit_SelectedStep()
		End If
	End Sub
	
	''' <summary>
	''' Same hit-test and row-selection logic as dgrChannels_MouseDown. Here it sets
	''' StepEditEnabled, which controls double-click editing and three context-menu entries.
	''' </summary>
	Private Sub dgrSteps_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgrSteps.MouseDown
		Dim grid As DataGrid
		Dim hti As DataGrid.HitTestInfo
		
		grid = CType(sender, DataGrid)
		hti = grid.HitTest(e.X, e.Y)
		
		If ((hti.Type = DataGrid.HitTestType.Cell) Or (hti.Type = DataGrid.HitTestType.RowHeader)) Then
			If dgrSteps.CurrentRowIndex <> hti.Row Then
				dgrSteps.UnSelect(dgrSteps.CurrentRowIndex)
				dgrSteps.CurrentCell = New DataGridCell(hti.Row, 0)
				dgrSteps.Select(hti.Row)
			End If
			StepEditEnabled = True
		Else
			StepEditEnabled = False
		End If
		
	End Sub
	
	''' <summary>
	''' Edit, insert and delete need a clicked row, so they share the flag. New is not listed, so it
	''' stays available even without a row.
	''' </summary>
	Private Sub cmnStep_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnStep.Popup
		mnuStepEdit.Enabled = StepEditEnabled
		mnuStepInsert.Enabled = StepEditEnabled
		mnuStepDelete.Enabled = StepEditEnabled
	End Sub
	
	''' <summary>
	''' Each toolbar button is mapped by its Tag string to the same handler its menu item uses,
	''' passing Nothing for sender and arguments. A tag that matches no case does nothing.
	''' </summary>
	Private Sub tlbCommands_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbCommands.ButtonClick
		
		' Tag is an Object; with Option Strict Off, it is compared here as a string.
		Select Case e.Button.Tag
			Case "FileNewBlank"
				mnuFileNewBlank_Click(Nothing, Nothing)
			Case "FileNewOn"
				mnuFileNewOn_Click(Nothing, Nothing)
			Case "FileOpen"
				mnuFileOpen_Click(Nothing, Nothing)
			Case "FileSave"
				mnuFileSave_Click(Nothing, Nothing)
			Case "FileSaveAs"
				mnuFileSaveAs_Click(Nothing, Nothing)
			Case "ExpStart"
				mnuExpStart_Click(Nothing, Nothing)
			Case "ExpStop"
				mnuExpStop_Click(Nothing, Nothing)
			Case "ExpManualStep"
				mnuExpManualStep_Click(Nothing, Nothing)
			Case "ExpReset"
				mnuExpReset_Click(Nothing, Nothing)
			Case "StepEdit"
				mnuStepEdit_Click(Nothing, Nothing)
			Case "StepNew"
				mnuStepNew_Click(Nothing, Nothing)
			Case "StepInsert"
				mnuStepInsert_Click(Nothing, Nothing)
			Case "StepDelete"
				mnuStepDelete_Click(Nothing, Nothing)
			Case "Excel"
				Experiment_ToExcel()
		End Select

	End Sub
	
	''' <summary>
	''' Checks for unsaved changes before loading, so a refusal leaves the current experiment
	''' untouched.
	''' </summary>
	Private Sub mnuFileNewBlank_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewBlank.Click
		'************************************************************************
		'** Form Response Menu - New = Blank - load default HDC.
		'** Experiment file = "Blank_NNN.par", scenario file = "Blank_NNN.par".
		'************************************************************************
		If Not Is_Safe_To_OverWrite() Then
			Exit Sub
		End If
		
		Experiment_LoadNormalOrBlank()
	End Sub
	
	''' <summary>
	''' Asks for the file first and checks for unsaved changes second. Cancelling the file dialog
	''' therefore never triggers the unsaved-changes prompt.
	''' </summary>
	Private Sub mnuFileNewOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewOn.Click
		
		'************************************************************************
		'** Form Response Menu - New = On - load default HDC.
		'** Experiment file = Any, scenario file may be different.
		'************************************************************************
		
		'-ask the user to select NEW on FILE
		Dim fileName As String = Trim(Ask_ExperimentFile(True))
		' The name is trimmed before the test, so a blank or whitespace-only name also ends the
		' command.
		If fileName = "" Then
			Exit Sub
		End If
		
		If Not Is_Safe_To_OverWrite() Then
			Exit Sub
		End If
		
		Experiment_LoadScenarioOf(fileName, True)
	End Sub
	
	''' <summary>
	''' Same order as mnuFileNewOn_Click: pick a file, confirm discarding changes, then load it. The
	''' experiment is read from the file itself rather than only its scenario.
	''' </summary>
	Private Sub mnuFileOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click
		
		'************************************************************************
		'** Form Response Menu - New = No - load default HDC.
		'** Experiment file = Any, scenario file may be different.
		'************************************************************************
		
		'-ask the user to select OPEN experiment FILE
		Dim fileName As String = Trim(Ask_ExperimentFile(False))
		If fileName = "" Then
			Exit Sub
		End If
		
		If Not Is_Safe_To_OverWrite() Then
			Exit Sub
		End If
		
		' A False result just ends the handler; nothing else runs after a successful load either.
		If Not Experiment_FromFile(fileName) Then
			Exit Sub
		End If
		
		
	End Sub
	
	Private Sub mnuFileSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
		Experiment_Save()
	End Sub
	
	Private Sub mnuFileSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSaveAs.Click
		Experiment_SaveAs()
	End Sub
	
	Private Sub mnuFileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
		Main.fResponse.Close()
	End Sub
	
	''' <summary>
	''' Experiment_Start receives False here and True from the manual-step handler.
	''' </summary>
	Private Sub mnuExpStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpStart.Click
		Experiment_Start(False)
	End Sub
	
	Private Sub mnuExpStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpStop.Click
		Experiment_Stop()
	End Sub
	
	''' <summary>
	''' Refuses when the step table already holds MaxStep rows. The test uses equality, so the row
	''' count must never go above MaxStep. If the user confirms the new-step editor, one step runs
	''' via Experiment_Start(True).
	''' </summary>
	Private Sub mnuExpManualStep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpManualStep.Click
		'***********************************************************************
		'****  mnuExpManualStep_Click - Process Menu Manual = Manual Step.   ****
		'** User edits step parameteres, Experiment executes one step and PAUSE.*
		'** User allows performingnext steps with one step only (perform step) *
		'** or continuos execution. Such result may be obtained by this way *
		'** or by selecting menu Run = Start Experiment                      *
		'***********************************************************************
		
		If Main.fResponse.dstExperiment.Tables(0).Rows.Count = MaxStep Then
			MsgBox("It is not possible to add new Step." & vbCrLf & vbCrLf & "Maximum number of Steps is " & MaxStep & ".", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		
		' Experiment_Start runs only when Edit_NewStep returns True; a cancelled editor starts
		' nothing.
		If Edit_NewStep(True, True) Then
			Experiment_Start(True)
		End If
	End Sub
	
	''' <summary>
	''' A three-way prompt: Yes resets the whole experiment, No resets only the last executed step,
	''' and Cancel does nothing.
	''' </summary>
	Private Sub mnuExpReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpReset.Click
		
		Dim result As MsgBoxResult

		result = MsgBox("Do you want to Reset Status of current Experiment and every Step to NEW?" & vbCrLf & vbCrLf & _
		               "Reset will delete all current Experiment Results." & vbCrLf & vbCrLf & _
		               "Press YES to reset Experiment." & vbCrLf & _
		               "Press NO to reset only last executed step.", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel)
		
		' Cancel exits before the unsaved-changes check, so the user is not asked twice.
		If result = MsgBoxResult.Cancel Then
			Exit Sub
		End If
		
		If Not Is_Safe_To_OverWrite() Then
			Exit Sub
		End If
		
		' Any answer other than Yes that got this far is No, because Cancel has already left.
		If result = MsgBoxResult.Yes Then
			Experiment_Reset()
		Else
			Experiment_LastDoneReset()
		End If
	End Sub
	
	''' <summary>
	''' Handles both the main menu and the context menu. It switches to the first tab so the steps
	''' grid is visible before editing.
	''' </summary>
	Private Sub mnuStepEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStepEdit.Click, mnuMStepEdit.Click
		
		tabResponse.SelectedTab = tabResponse.TabPages(0)
		
		' CurrentRowIndex is -1 when no row is current, which leads to the "not selected" message.
		Dim selIndex As Integer = Main.fResponse.dgrSteps.CurrentRowIndex
		
		If selIndex >= 0 AndAlso ExpSteps IsNot Nothing Then
			Edit_SelectedStep()
		Else
			MsgBox("Step is not selected.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
		End If
	End Sub
	
	''' <summary>
	''' Appends a step after checking the MaxStep limit against the rows shown in the grid table.
	''' Unlike edit, insert and delete, no selected row is needed.
	''' </summary>
	Private Sub mnuStepNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStepNew.Click, mnuMStepNew.Click
		tabResponse.SelectedTab = tabResponse.TabPages(0)
		
		' The limit uses equality, so the table must never hold more than MaxStep rows.
		If Main.fResponse.dstExperiment.Tables(0).Rows.Count = MaxStep Then
			MsgBox("It is not possible to add new Step." & vbCrLf & vbCrLf & "Maximum number of Steps is " & MaxStep & ".", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		Call Edit_NewStep(True, False)
	End Sub
	
	''' <summary>
	''' Needs both free room under MaxStep and a selected row. It calls Edit_NewStep with False as
	''' the first argument, where mnuStepNew_Click passes True.
	''' </summary>
	Private Sub mnuStepInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStepInsert.Click, mnuMStepInsert.Click
		tabResponse.SelectedTab = tabResponse.TabPages(0)
		
		If Main.fResponse.dstExperiment.Tables(0).Rows.Count = MaxStep Then
			MsgBox("It is not possible to add new Step." & vbCrLf & vbCrLf & "Maximum number of Steps is " & MaxStep & ".", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		Dim selIndex As Integer = Main.fResponse.dgrSteps.CurrentRowIndex
		If selIndex >= 0 AndAlso ExpSteps IsNot Nothing Then
			Call Edit_NewStep(False, False)
		Else
			MsgBox("Step is not selected.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
		End If
	End Sub
	
	''' <summary>
	''' Asks for confirmation using the step's own StepNumber, then deletes the selected step.
	''' </summary>
	Private Sub mnuStepDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStepDelete.Click, mnuMStepDelete.Click
		tabResponse.SelectedTab = tabResponse.TabPages(0)
		
		Dim selIndex As Integer = Main.fResponse.dgrSteps.CurrentRowIndex
		If selIndex >= 0 AndAlso ExpSteps IsNot Nothing Then
			' Grid row selIndex is used directly as the ExpSteps index, which holds because
			' Fill_Steps adds rows in array order.
			If MsgBoxResult.Yes = MsgBox("Are you sure you want to delete Step number " & ExpSteps(selIndex).StepNumber & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) Then
				Delete_SelectedStep()
			End If
		Else
			MsgBox("Step is not selected.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
		End If
	End Sub
	
	''' <summary>
	''' An enabled Stop button is taken to mean an experiment is running. The handler tries to stop
	''' it and cancels the close if it keeps running. Next come the unsaved-changes check and a
	''' final confirmation. HDC_Save is called at the end.
	''' </summary>
	Private Sub frmResponse_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		
		If tbbExpStop.Enabled Then
			mnuExpStop_Click(Nothing, Nothing)
			' Checked again after the stop request: if Stop is still enabled, the run did not end
			' and the form stays open.
			If tbbExpStop.Enabled Then
				e.Cancel = True
				Exit Sub
			End If
		End If
		
		' Unsaved changes that the user did not let go keep the form open.
		If Not Is_Safe_To_OverWrite() Then e.Cancel = True : Exit Sub
		
		' Answering No sets e.Cancel, which keeps the form open.
		If MsgBoxResult.No = MsgBox("Do you really want to exit Response?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) Then
			e.Cancel = True
		End If
		
		'RESPONSE OBJECT CLOSING - Save parameters and Channel Calibration to HDC FILE
		'------------------------------------------------
		HDC_Save()
		'------------------------------------------------

	End Sub
	
	''' <summary>
	''' Any edit to the executor or comment text marks the experiment as changed, which later
	''' unsaved-changes checks act on.
	''' </summary>
	Private Sub Common_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExecutor.TextChanged, txtComment.TextChanged
		'************************************************************************
		'* Common_TextChanged -      Group of Text box's routin                 *
		'*                              on  user's changing of Text property    *
		'************************************************************************
		Experiment_SetChanged(True)
	End Sub
	
	''' <summary>
	''' Selects all the text when the box gets focus, so typing replaces the old value.
	''' </summary>
	Private Sub Common_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExecutor.GotFocus, txtComment.GotFocus
		Dim Box As TextBox
		
		'*************************************************
		'*  Common_GotFocus - Rutin for TextBoxes.       *
		'*  Select all text on GOT FOCUS event           *
		'*************************************************
		
		Box = CType(sender, TextBox)
		Box.SelectAll()
	End Sub
	
	''' <summary>
	''' Enter opens the editor for the current row of whichever grid belongs to the selected tab.
	''' The comment box is exempt so Enter can be typed into it.
	''' </summary>
	Private Sub frmResponse_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		'*************************************************************
		'* Form Response.KeyDown - process pressing of ENTER key.
		'* If user presses ENTER to any TextBox on the form,
		'* Text is saved. In case of ENTER pressed being in TEXT BOX,
		'* of being considered as pressing of Accept button.
		'*************************************************************
		
		
		If Not (e.KeyCode = System.Windows.Forms.Keys.Enter) Then Exit Sub
		
		' Leaves Enter to the comment box, where it is ordinary text input.
		If Me.ActiveControl Is txtComment Then Exit Sub

		' Tab pages are told apart by their Tag strings. A tab with any other tag just has the key
		' marked as handled.
		Select Case tabResponse.SelectedTab.Tag
		
			Case "Steps"
				dgrSteps.Focus()
				mnuStepEdit_Click(Nothing, Nothing)
				
			Case "Options"
				dgrChannels.Focus()
				mnuEditChannelOptions_Click(Nothing, Nothing)
				
		End Select
		
		' Marking the key as handled stops Enter from also reaching the default key handling.
		e.Handled = True
		
	End Sub

	''' <summary>
	''' Only toggles the check mark; other code reads the Checked state.
	''' </summary>
	Private Sub mnuFileDAQOffLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileDAQOffLine.Click
		mnuFileDAQOffLine.Checked = Not mnuFileDAQOffLine.Checked
	End Sub

	''' <summary>
	''' Keeps the comment box's right edge 5 pixels inside pnlCommon as the form resizes.
	''' </summary>
	Private Sub frmResponse_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		txtComment.Width = pnlCommon.Width - txtComment.Left - 5
	End Sub
	
	''' <summary>
	''' The button's Tag holds the chart index into ChartColor. Only the plot area is repainted, and
	''' only while charts are Active; otherwise the new colour just waits in ChartColor.
	''' </summary>
	Private Sub btnColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnColor3.Click, btnColor2.Click, btnColor1.Click, btnColor0.Click
		
		Dim btnN As Button = CType(sender, Button)
		
		dlgColor.Color = btnN.BackColor
		If dlgColor.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			btnN.BackColor = dlgColor.Color
			' The colour is stored even when charts are inactive, so the next paint uses it.
			ChartColor(btnN.Tag) = dlgColor.Color
			If Charts_State = stChart_States.Active Then
				Charts_PaintChart(btnN.Tag, True, False, False)
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Stores whether chart Tag draws dots. As with colour, only the plot area is repainted, and
	''' only while charts are Active.
	''' </summary>
	Private Sub chbDot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbDot3.Click, chbDot2.Click, chbDot1.Click, chbDot0.Click
		
		Dim chb As CheckBox = CType(sender, CheckBox)
		
		ChartDot(chb.Tag) = chb.Checked
		If Charts_State = stChart_States.Active Then
			Charts_PaintChart(chb.Tag, True, False, False)
		End If
		
	End Sub
	
	''' <summary>
	''' A new scale changes the axis labels, so both the plot and the Y grid are repainted; the X
	''' grid stays as it is.
	''' </summary>
	Private Sub cmbScale_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbScale3.SelectedIndexChanged, cmbScale2.SelectedIndexChanged, cmbScale1.SelectedIndexChanged, cmbScale0.SelectedIndexChanged
		
		Dim cmb As ComboBox = CType(sender, ComboBox)
		
		ChartScale(cmb.Tag) = cmb.SelectedItem
		If Charts_State = stChart_States.Active Then
			Charts_PaintChart(cmb.Tag, True, True, False)
		End If
		
	End Sub
	
	''' <summary>
	''' A new channel changes the data, so all three parts are repainted.
	''' </summary>
	Private Sub cmbChannel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbChannel3.SelectedIndexChanged, cmbChannel2.SelectedIndexChanged, cmbChannel1.SelectedIndexChanged, cmbChannel0.SelectedIndexChanged
		
		Dim cmb As ComboBox = CType(sender, ComboBox)
		ChartChannel(cmb.Tag) = cmb.SelectedIndex
		If Charts_State = stChart_States.Active Then
			' The scale is reset to the first entry for the new channel. If this changes the
			' index, cmbScale_SelectedIndexChanged runs and repaints too.
			cmbScale(cmb.Tag).SelectedIndex = 0
			Charts_PaintChart(cmb.Tag, True, True, True)
		End If
	End Sub
	
	''' <summary>
	''' Copies the chosen index to hsbReg, then shows that result. hsbReg_ValueChanged then finds
	''' the two already equal and returns, so the pair does not loop.
	''' </summary>
	Public Sub cmbReg_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReg.SelectedIndexChanged
		If Charts_State = stChart_States.Active Then
			If cmbReg.SelectedIndex <> hsbReg.Value Then
				hsbReg.Value = cmbReg.SelectedIndex
			End If
			SelectAndShow_cmbRegItem_IfActive(cmbReg.SelectedIndex)
		End If
	End Sub
	
	''' <summary>
	''' Called with an index that differs from the combo's current one, this only sets
	''' SelectedIndex. The resulting event calls back here with a matching index, and that call does
	''' the drawing. If charts are not Active, the event does nothing and the view is left as
	''' before.
	''' </summary>
	Public Sub SelectAndShow_cmbRegItem_IfActive(ByVal Index As Integer)
		'when user select Index from cmbReg by mouse then on_SelectedIndexChange is invoked
		'and do all what is needed
		If cmbReg.SelectedIndex <> Index Then
			' For example, with the combo on 2 and Index = 5: setting 5 raises the event, hsbReg
			' becomes 5, and this method runs again with 5.
			cmbReg.SelectedIndex = Index
			'on_SelectedIndexChange to Index invoked
			Exit Sub
		End If
		
		' Trace messages show the index counted from 1.
		lbStringWriter.LockedTrace(">>SelectAndShow_cmbRegItem_IfActive Index " & (Index + 1), lbStringWriter.swTraceType.ShowInLoop)
		
		' Combo items are Experiment_Result objects, so the chosen item is the result itself.
		Dim expRes As Experiment_Result = cmbReg.Items(Index)
		
		' The user data is refilled only when its point count differs from NextPoint; when they
		' match, the refill is skipped.
		If expRes.NextPoint <> expRes.UserDataPoints Then
			expRes.FillUserData()
		End If
		
		lblRegStartDate.Text = expRes.StartedDate
		' Groups the digits with commas, so 1234567 shows as "1,234,567 mks", and 0 still shows as
		' "0".
		lblRegStart_mks.Text = Format(expRes.StartedAt, "#,###,##0") & " mks"
		
		'REPAINT MULTYCHARTS
		Charts_PaintChartsOfType(Experiment_Result.Res_Type.ADC_Results, True, True, True)
		
		'Raise the Event to RenewSyncInRegChart
		Experiment_RaiseResultSelectedEvent(expRes, Experiment_Result.Res_Type.ADC_Results)
		
		lbStringWriter.LockedTrace("<<SelectAndShow_cmbRegItem_IfActive Index " & (Index + 1), lbStringWriter.swTraceType.ShowInLoop)
	End Sub
	
	''' <summary>
	''' Returns at once when the combo already holds this index, which ends the loop between cmbReg
	''' and hsbReg. Otherwise it moves the combo, and the combo handler does the work.
	''' </summary>
	Private Sub hsbReg_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hsbReg.ValueChanged
		If hsbReg.Value = cmbReg.SelectedIndex Then
			Exit Sub
		End If
		
		If Charts_State = stChart_States.Active Then
			cmbReg.SelectedIndex = hsbReg.Value
		End If
	End Sub
	
	''' <summary>
	''' Same combo-and-scroll-bar pairing as cmbReg, for the Sync results.
	''' </summary>
	Public Sub cmbSync_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSync.SelectedIndexChanged
		If Charts_State = stChart_States.Active Then
			If cmbSync.SelectedIndex <> hsbSync.Value Then
				hsbSync.Value = cmbSync.SelectedIndex
			End If
			SelectAndShow_cmbSyncItem_IfActive(cmbSync.SelectedIndex)
		End If
	End Sub
	
	''' <summary>
	''' Same two-pass pattern as SelectAndShow_cmbRegItem_IfActive, without the user-data refill.
	''' </summary>
	Public Sub SelectAndShow_cmbSyncItem_IfActive(ByVal Index As Integer)
		'when user select Index from cmbSync by mouse then cmbSync_SelectedIndexChange is invoked
		'and do all what is needed
		If cmbSync.SelectedIndex <> Index Then
			cmbSync.SelectedIndex = Index
			'cmbSync_SelectedIndexChange is invoked
			Exit Sub
		End If
		
		lbStringWriter.LockedTrace(">>SelectAndShow_cmbSyncItem_IfActive Index " & (Index + 1), lbStringWriter.swTraceType.ShowInLoop)
		
		' The label uses the same digit grouping as the Reg label.
		Dim expRes As Experiment_Result = cmbSync.Items(Index)
		lblSyncStartDate.Text = expRes.StartedDate
		lblSyncStart_mks.Text = Format(expRes.StartedAt, "#,###,##0") & " mks"
		
		'REPAINT MULTYCHARTS
		Charts_PaintChartsOfType(Experiment_Result.Res_Type.Sync_Results, True, True, True)
		
		'Raise the Event to RenewSyncInRegChart
		Experiment_RaiseResultSelectedEvent(expRes, Experiment_Result.Res_Type.Sync_Results)
		
		lbStringWriter.LockedTrace("<<SelectAndShow_cmbSyncItem_IfActive Index " & (Index + 1), lbStringWriter.swTraceType.ShowInLoop)
	End Sub
	
	''' <summary>
	''' Matches hsbReg_ValueChanged: returns when the combo already agrees, otherwise moves the
	''' combo while charts are Active.
	''' </summary>
	Private Sub hsbSync_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hsbSync.ValueChanged
		If hsbSync.Value = cmbSync.SelectedIndex Then
			Exit Sub
		End If
		
		If Charts_State = stChart_States.Active Then
			cmbSync.SelectedIndex = hsbSync.Value
		End If
	End Sub


	''' <summary>
	''' Each panel's Tag is its chart index. The three flags passed to Charts_PaintChart pick the
	''' plot area, the Y grid and the X grid, and this panel sets only the first.
	''' </summary>
	Private Sub pnlF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlF3.Paint, pnlF2.Paint, pnlF1.Paint, pnlF0.Paint

		Dim Pnl As Panel = CType(sender, Panel)

		Charts_PaintChart(Pnl.Tag, True, False, False)

	End Sub

	''' <summary>
	''' Y-grid panels repaint only the second part.
	''' </summary>
	Private Sub pnlGridY_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlGridY3.Paint, pnlGridY2.Paint, pnlGridY1.Paint, pnlGridY0.Paint

		Dim Pnl As Panel = CType(sender, Panel)

		Charts_PaintChart(Pnl.Tag, False, True, False)

	End Sub

	''' <summary>
	''' X-grid panels repaint only the third part.
	''' </summary>
	Private Sub pnlGridX_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlGridX3.Paint, pnlGridX2.Paint, pnlGridX1.Paint, pnlGridX0.Paint

		Dim Pnl As Panel = CType(sender, Panel)

		Charts_PaintChart(Pnl.Tag, False, False, True)

	End Sub
	
	''' <summary>
	''' Builds the caption from the experiment name, its status and its scenario. This runs only
	''' when the experiment name changes, so a change to status or scenario alone does not update
	''' the caption.
	''' </summary>
	Private Sub txtExperiment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExperiment.TextChanged
		
		' For example, experiment "Run1", status "NEW" and an empty scenario give the assembly
		' name followed by ": Run1 [NEW]"; a scenario adds " based on" and its name.
		Me.Text = Assembly_Name & ": " & txtExperiment.Text & " [" & txtStatus.Text & "]" & IIf(txtScenario.Text = "", "", " based on " & txtScenario.Text)
		
	End Sub
	
	''' <summary>
	''' Resize events can arrive before loading finishes. MeIsLoaded holds them back until the form
	''' is ready.
	''' </summary>
	Private Sub tbpCharts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpCharts.Resize
		
		If MeIsLoaded Then
			Charts_Resize()
		End If
		
	End Sub
	
	'-------------------------------
	Private Sub btnNewChartTabPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewChartTabPage.Click
		MultiChartPage_UserAdd(tabResults)
	End Sub
	
	Private Sub btnDeleteChartTabPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteChartTabPage.Click
		MultiChartPage_UserRemove(tabResults)
	End Sub
	
	Private Sub tbpResults_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbpResults.Resize
		If MeIsLoaded Then
			Charts_Resize()
		End If
	End Sub
	
	''' <summary>
	''' The multichart page menu is enabled only while the Results tab is showing.
	''' </summary>
	Private Sub tabResponse_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabResponse.SelectedIndexChanged
		If Not tabResponse.SelectedTab Is tbpResults Then
			mnuMCP.Enabled = False
		Else
			mnuMCP.Enabled = True
		End If
	End Sub
	
	Private Sub mnuMCPAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMCPAdd.Click
		MultiChartPage_UserAdd(tabResults)
	End Sub
	
	Private Sub mnuMCPRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMCPRemove.Click
		MultiChartPage_UserRemove(tabResults)
	End Sub
	
	Private Sub mnuMCPRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMCPRename.Click
		MultiChartPage_UserRename(tabResults)
	End Sub
	
	''' <summary>
	''' Adds a blank chart pane docked on the left of the selected multichart page. The page must
	''' carry MultiChartPage_Signature as its Tag and hold the MultiChart as control 0.
	''' </summary>
	Private Sub mnuMCPLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMCPLeft.Click
		Dim TabNxt As TabPage
		Dim CurMulti As MultiChart
		
		TabNxt = tabResults.SelectedTab
		
		If TabNxt Is Nothing Then
			Exit Sub
		End If
		
		' Tag is compared without strict typing, so a page with a missing or different Tag fails
		' here and gets the message.
		If Not TabNxt.Tag = MultiChartPage_Signature Then
			MsgBox("Current Page is Not a MultyChart Page.", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		' Checks the control's type before the unchecked assignment below, which would otherwise
		' fail on another control type.
		If Not TypeOf TabNxt.Controls(0) Is MultiChart Then
			MsgBox("Must not happen: 0 index Control of TabPage is not a MultiChart Object!", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		CurMulti = TabNxt.Controls(0)
		' Pane width is ExpRegPoints plus four 3D border widths. For example, 1000 points and a
		' border width of 2 give 1008. The height matches the MultiChart.
		CurMulti.AddBlankToTree(DockStyle.Left, New Size(ExpRegPoints + 4 * SystemInformation.Border3DSize.Width, CurMulti.Height), MultiChartViewMode.mcLCChart, True, "")
		
	End Sub
	
	''' <summary>
	''' Same checks and sizing as mnuMCPLeft_Click, but the new pane is docked on the right.
	''' </summary>
	Private Sub mnuMCPRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMCPRight.Click
		Dim TabNxt As TabPage
		Dim CurMulti As MultiChart
		
		TabNxt = tabResults.SelectedTab
		
		If TabNxt Is Nothing Then
			Exit Sub
		End If
		
		If Not TabNxt.Tag = MultiChartPage_Signature Then
			MsgBox("Current Page is Not a MultyChart Page.", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		If Not TypeOf TabNxt.Controls(0) Is MultiChart Then
			MsgBox("Must not happen: 0 index Control of TabPage is not a MultiChart Object!", MsgBoxStyle.Critical, Nothing)
			Exit Sub
		End If
		
		CurMulti = TabNxt.Controls(0)
		CurMulti.AddBlankToTree(DockStyle.Right, New Size(ExpRegPoints + 4 * SystemInformation.Border3DSize.Width, CurMulti.Height), MultiChartViewMode.mcLCChart, True, "")
		
	End Sub
	
	
End Class
