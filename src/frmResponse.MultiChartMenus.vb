' Menu handlers for the results form. The top and bottom items add a blank chart pane to the
' MultiChart on the selected tab, but only after checking that the tab's Tag matches the
' multichart signature and that its first control is a MultiChart. Edits to the executor or
' comment text mark the experiment as changed, and the two remaining items just toggle their check
' marks.
Option Strict Off
Option Explicit On

Partial Public Class frmResponse
	Inherits System.Windows.Forms.Form
	
	
	
	
	
#Region "MultiChart Menus"
	
	Private Sub mnuMCPTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMCPTop.Click
		Dim PageX As TabPage = tabResults.SelectedTab
		If Not PageX Is Nothing Then
			If PageX.Tag <> MultiChartPage_Signature Then
				MsgBox("Current Page is Not a MultyChart Page.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            ElseIf Not TypeOf PageX.Controls.Item(0) Is MultiChart Then
                MsgBox("Must not happen: 0 index Control of TabPage is not a MultiChart Object!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            Else
                ' With Option Strict Off, this assignment narrows the Control to MultiChart
                ' without an explicit cast.
                Dim MCX As MultiChart = PageX.Controls.Item(0)
                ' The new pane is a third of the current height, so a 600-pixel-tall chart gets a
                ' 200-pixel pane docked at the top.
                MCX.AddBlankToTree(DockStyle.Top, New Size(MCX.Width, MCX.Height / 3), MultiChartViewMode.mcLCChart, True, "") '!!! WARNING!!! 3 parts
            End If
		End If
	End Sub
	
	Private Sub mnuMCPBottom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMCPBottom.Click
		Dim PageX As TabPage = tabResults.SelectedTab
		If Not PageX Is Nothing Then
			If PageX.Tag <> MultiChartPage_Signature Then
				MsgBox("Current Page is Not a MultyChart Page.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            ElseIf Not TypeOf PageX.Controls.Item(0) Is MultiChart Then
                MsgBox("Must not happen: 0 index Control of TabPage is not a MultiChart Object!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            Else
                Dim MCX As MultiChart = PageX.Controls.Item(0)
                ' Same sizing as the top handler, but the pane is docked at the bottom.
                MCX.AddBlankToTree(DockStyle.Bottom, New Size(MCX.Width, MCX.Height / 3), MultiChartViewMode.mcLCChart, True, "") '!!! WARNIG!!! 3 parts 
            End If
		End If
	End Sub
	
#End Region 'MultiChart Menus
	
	Private Sub txtExecutor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' Any text change flags the experiment as modified.
		Experiment_SetChanged(True)
	End Sub
	
	Private Sub txtComment_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Experiment_SetChanged(True)
	End Sub
	
	Private Sub mnuMCPFullReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMCPFullReg.Click
		' Flipping the check mark is this handler's entire action.
		mnuMCPFullReg.Checked = Not mnuMCPFullReg.Checked
	End Sub


	
	
    Private Sub mnuMCPFullSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMCPFullSync.Click
		mnuMCPFullSync.Checked = Not mnuMCPFullSync.Checked
	End Sub
End Class
