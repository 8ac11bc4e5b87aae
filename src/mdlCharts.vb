' Drives four charts on the fResponse form, each showing one channel of a registration (ADC)
' result or the sync periods of a sync result. Charts_Init binds the form's controls into
' index-aligned arrays, sets per-chart defaults and fills the combo lists, so it must run before
' any other routine here. Charts_Reset and Charts_LoadExperiment rebuild the result combos from
' the ExpSteps linked lists. Charts_PaintChart draws the body, Y grid and X grid into cached
' Graphics objects. Charts_ShowInLoop polls during a session, appending new results and moving the
' selection to the newest. While controls are changed in code, Charts_State is switched to Init
' and restored afterwards.
Option Explicit On 

Imports System.Windows.Forms.SystemInformation


Public Module mdlCharts
	''' <summary>
	''' Init is set during Charts_Init and while routines here change controls in code; Active is
	''' set at the end of Charts_Init and restored after each such change.
	''' </summary>
	Public Enum stChart_States
		Init
		Active
	End Enum

	Public Charts_State As stChart_States = stChart_States.Init
#Region "CHARTS ARRAYS AND CONSTANTS"
    ''' <summary>
    ''' Highest chart index, not a count: every per-chart array is ReDim'd to it, which gives four
    ''' charts, 0 to 3.
    ''' </summary>
    Public Const Max_Chart As Integer = 3
    ''' <summary>
    ''' Channels 0 to 9, 10 for sync periods and 11 for "Chart is Disabled".
    ''' </summary>
    Public Const LC_Max As Integer = 11
    ''' <summary>
    ''' Gap in pixels between charts and around the tab page edges; SP is the spacing inside a chart
    ''' and GridY_Width the width of the Y-axis panel and the scale combo.
    ''' </summary>
    Public Const Chart_Pad As Integer = 6
    Public Const SP As Integer = 4
    Public Const GridY_Width As Integer = 72

	Public Const GridX_Height As Integer = 26
	''' <summary>
	''' Upper bound for the zoom factors listed in each cmbScale.
	''' </summary>
	Public Const MaxChartScale As Integer = 200

    Public pnl() As Panel
    Public cmbChannel() As ComboBox
    Public pnlGridY() As Panel
    Public pnlGridX() As Panel
    Public pnlF() As Panel
    ''' <summary>
    ''' Graphics from CreateGraphics draw straight onto the panels; Charts_Resize disposes them and
    ''' creates new ones after panel sizes change.
    ''' </summary>
    Public pnlGridYGr() As Graphics
    Public pnlGridXGr() As Graphics
    Public pnlFGr() As Graphics
    Public cmbScale() As ComboBox
    Public lblChannel() As Label
    Public btnColor() As Button
    Public chbDot() As CheckBox
    Public lblAverage() As Label
	''' <summary>
	''' Per-chart channel index, numbered like cmbChannel items: 0-9 data channels, 10 sync periods,
	''' 11 disabled.
	''' </summary>
	Public ChartChannel() As Integer
	''' <summary>
	''' Per-chart zoom: the body's half height shows ChannelMaxValue / ChartScale units.
	''' </summary>
	Public ChartScale() As Double
	Public ChartDot() As Boolean
	Public ChartColor() As Color
	''' <summary>
	''' Magnitude drawn at the half height of the body when the zoom is 1; indices 0 to 10, so the
	''' disabled entry has none.
	''' </summary>
	Public ChannelMaxValue() As Double	' Channels value ranges
	''' <summary>
	''' Charts_AddResult increments these before use, so the first result added gets index 0;
	''' Charts_Reset sets them back to -1.
	''' </summary>
	Public MaxRegInd As Integer = -1                ' index of last registration result number
	Public MaxSyncInd As Integer = -1               ' index of last sync.period result number
#End Region

#Region "SETTINGS"
	''' <summary>
	''' Element i of every array is bound to the form control whose name ends in i, so all arrays
	''' stay index-aligned.
	''' </summary>
	Public Sub Charts_Init()
		Dim i As Integer

		Charts_State = stChart_States.Init

		ReDim pnl(Max_Chart)
		pnl(0) = fResponse.pnl0
		pnl(1) = fResponse.pnl1
		pnl(2) = fResponse.pnl2
		pnl(3) = fResponse.pnl3

		ReDim cmbChannel(Max_Chart)
		cmbChannel(0) = fResponse.cmbChannel0
		cmbChannel(1) = fResponse.cmbChannel1
		cmbChannel(2) = fResponse.cmbChannel2
		cmbChannel(3) = fResponse.cmbChannel3

		ReDim pnlGridY(Max_Chart)
		pnlGridY(0) = fResponse.pnlGridY0
		pnlGridY(1) = fResponse.pnlGridY1
		pnlGridY(2) = fResponse.pnlGridY2
		pnlGridY(3) = fResponse.pnlGridY3

		ReDim pnlGridX(Max_Chart)
		pnlGridX(0) = fResponse.pnlGridX0
		pnlGridX(1) = fResponse.pnlGridX1
		pnlGridX(2) = fResponse.pnlGridX2
		pnlGridX(3) = fResponse.pnlGridX3

		ReDim pnlF(Max_Chart)
		pnlF(0) = fResponse.pnlF0
		pnlF(1) = fResponse.pnlF1
		pnlF(2) = fResponse.pnlF2
		pnlF(3) = fResponse.pnlF3

		ReDim cmbScale(Max_Chart)
		cmbScale(0) = fResponse.cmbScale0
		cmbScale(1) = fResponse.cmbScale1
		cmbScale(2) = fResponse.cmbScale2
		cmbScale(3) = fResponse.cmbScale3

		ReDim lblChannel(Max_Chart)
		lblChannel(0) = fResponse.lblChannel0
		lblChannel(1) = fResponse.lblChannel1
		lblChannel(2) = fResponse.lblChannel2
		lblChannel(3) = fResponse.lblChannel3

		ReDim btnColor(Max_Chart)
		btnColor(0) = fResponse.btnColor0
		btnColor(1) = fResponse.btnColor1
		btnColor(2) = fResponse.btnColor2
		btnColor(3) = fResponse.btnColor3

		ReDim chbDot(Max_Chart)
		chbDot(0) = fResponse.chbDot0
		chbDot(1) = fResponse.chbDot1
		chbDot(2) = fResponse.chbDot2
		chbDot(3) = fResponse.chbDot3

		ReDim lblAverage(Max_Chart)
		lblAverage(0) = fResponse.lblAverage0
		lblAverage(1) = fResponse.lblAverage1
		lblAverage(2) = fResponse.lblAverage2
		lblAverage(3) = fResponse.lblAverage3

		ReDim pnlGridYGr(Max_Chart)
		pnlGridYGr(0) = fResponse.pnlGridY0.CreateGraphics
		pnlGridYGr(1) = fResponse.pnlGridY1.CreateGraphics
		pnlGridYGr(2) = fResponse.pnlGridY2.CreateGraphics
		pnlGridYGr(3) = fResponse.pnlGridY3.CreateGraphics

		ReDim pnlGridXGr(Max_Chart)
		pnlGridXGr(0) = fResponse.pnlGridX0.CreateGraphics
		pnlGridXGr(1) = fResponse.pnlGridX1.CreateGraphics
		pnlGridXGr(2) = fResponse.pnlGridX2.CreateGraphics
		pnlGridXGr(3) = fResponse.pnlGridX3.CreateGraphics

		ReDim pnlFGr(Max_Chart)
		pnlFGr(0) = fResponse.pnlF0.CreateGraphics
		pnlFGr(1) = fResponse.pnlF1.CreateGraphics
		pnlFGr(2) = fResponse.pnlF2.CreateGraphics
		pnlFGr(3) = fResponse.pnlF3.CreateGraphics

		ReDim ChartChannel(Max_Chart)
		ChartChannel(0) = 0
		ChartChannel(1) = 1
		ChartChannel(2) = 2
		ChartChannel(3) = 3

		ReDim ChartScale(Max_Chart)
		ChartScale(0) = 1
		ChartScale(1) = 1
		ChartScale(2) = 1
		ChartScale(3) = 1

		ReDim ChartDot(Max_Chart)
		ChartDot(0) = False
		ChartDot(1) = False
		ChartDot(2) = False
		ChartDot(3) = False

		ReDim ChartColor(Max_Chart)
		ChartColor(0) = Color.FromName("Green")
		ChartColor(1) = Color.FromName("Blue")
		ChartColor(2) = Color.FromName("Red")
		ChartColor(3) = Color.FromName("Brown")

		' All zero until Charts_SetAllChannelMaxValue fills them from the user levels and sync
		' periods.
		ReDim ChannelMaxValue(LC_Max - 1)
		' Sync. Periods MaxValue will change with time
		For i = 0 To LC_Max - 1
			ChannelMaxValue(i) = 0
		Next

		fResponse.hsbReg.Minimum = 0
		fResponse.hsbSync.Minimum = 0

		' Runs while Charts_State is still Init; Charts_ReInitChartChannelNames saves and restores
		' that state.
		For i = 0 To Max_Chart
			Charts_InitCmbScale(i)
			Charts_ReInitChartChannelNames(i)
		Next

		Charts_State = stChart_States.Active
	End Sub

	''' <summary>
	''' Fills the list with a geometric series: k = (sqrt(5) - 1) / 2, about 0.618, so each step is
	''' about 1.618 times the last. The entries are 1.0, 1.6, 2.6, 4.2, 6.9, 11.1, 17.9, 29.0, 47.0,
	''' 76.0, 123.0 and 199.0; the next step, about 322, exceeds MaxChartScale. The listed value is
	''' rounded to one decimal, but the unrounded stp feeds the next step.
	''' </summary>
	Public Sub Charts_InitCmbScale(ByVal CHInd As Integer)
		Dim k As Double
		Dim stp As Double

		k = (Math.Sqrt(5) - 1) / 2
		cmbScale(CHInd).Items.Clear()
		stp = 1
		Do While (stp <= MaxChartScale)
			cmbScale(CHInd).Items.Add(CDbl(Format(stp, "0.0")))
			stp = stp / k
		Loop
	End Sub
#End Region

#Region "RESET"
	''' <summary>
	''' Channels 0-9 get the larger absolute user level; for example, a minimum of -5 and a maximum
	''' of 3 give 5. With SetMaxPeriod, the sync entry starts at 10 and is raised to the longest
	''' period found in any sync result. Each sync result's MaxPeriod is stored along the way.
	''' </summary>
	Sub Charts_SetAllChannelMaxValue(ByVal SetMaxPeriod As Boolean)
		Dim i As Integer

		For i = 0 To LC_Max - 2
			ChannelMaxValue(i) = Math.Max(Math.Abs(LC(i).Data.UserLevelMin), Math.Abs(LC(i).Data.UserLevelMax))
		Next

		If SetMaxPeriod Then
			ChannelMaxValue(LC_Max - 1) = 10

            If ExpSteps IsNot Nothing Then
				Dim pRes As Experiment_Result
				Dim j As Integer
				Dim MaxTpt As Double


                ' Each step holds its results as a singly linked list, starting at pResFirst and
                ' followed through pNext.
                For i = 0 To ExpSteps.GetUpperBound(0)
                    pRes = ExpSteps(i).pResFirst
                    While pRes IsNot Nothing
                        If pRes.Type = Experiment_Result.Res_Type.Sync_Results Then

                            ' Because MaxTpt starts at 0, a result holding no positive period gets
                            ' MaxPeriod 0; only the first ExpRegPoints periods are scanned.
                            MaxTpt = 0
                            For j = 0 To ExpRegPoints - 1
                                If (MaxTpt < pRes.SyncPeriods(j)) Then
                                    MaxTpt = pRes.SyncPeriods(j)
                                End If
                            Next
                            pRes.MaxPeriod = MaxTpt
                            If (ChannelMaxValue(LC_Max - 1) < MaxTpt) Then
                                ChannelMaxValue(LC_Max - 1) = MaxTpt
                            End If
                        End If
                        pRes = pRes.pNext
                    End While
                Next
            End If
		End If
	End Sub

	Public Sub Charts_ReInitAllChartsChannelNames()
		Dim i As Integer

		For i = 0 To Max_Chart
			Charts_ReInitChartChannelNames(i)
		Next
	End Sub

	''' <summary>
	''' Rebuilds one chart's channel list from the LC names and units. The item order must match
	''' ChartChannel numbering: channels 0-9, then sync periods at 10, then "Chart is Disabled" at
	''' 11.
	''' </summary>
	Public Sub Charts_ReInitChartChannelNames(ByVal CHInd As Integer)
		Dim i As Integer
		Dim SavedState As stChart_States

		' The previous state is restored at the end even if it was already Init, so nested calls
		' keep the caller's state.
		SavedState = Charts_State
		If Charts_State = stChart_States.Active Then
			Charts_State = stChart_States.Init
		End If

		' Captured before Clear, which resets the selection; because the item count stays at 12,
		' the old index still points at the same entry.
		Dim sel As Integer = cmbChannel(CHInd).SelectedIndex
		cmbChannel(CHInd).Items.Clear()

		For i = 0 To LC_Max - 2
			cmbChannel(CHInd).Items.Add(LC(i).Name & ", " & LC(i).UserUnit)
		Next
		cmbChannel(CHInd).Items.Add("Synchronization Periods, ms")
		cmbChannel(CHInd).Items.Add("Chart is Disabled")

		If (sel <> -1) Then
			cmbChannel(CHInd).SelectedIndex = sel
		End If

		Charts_State = SavedState
	End Sub
#End Region

#Region "MANIPULATIONS"
	''' <summary>
	''' Lays out the four charts as a 2x2 grid: chart cc goes to row cc \ 2 and column cc Mod 2, so
	''' chart 3 sits at row 1, column 1. Each chart gets half the tab page after the borders and
	''' three pads are removed. Ends by recreating the cached Graphics objects for the resized
	''' panels.
	''' </summary>
	Public Sub Charts_Resize()
		Dim ChBodyHeight, ChBodyWidth As Integer
		Dim ChHeight, ChWidth As Integer
		Dim IX, IY As Integer
		Dim cc As Integer

		' chart size
		ChHeight = (fResponse.tbpCharts.Height - 2 * Border3DSize.Height - 3 * Chart_Pad) / 2
		ChWidth = (fResponse.tbpCharts.Width - 2 * Border3DSize.Width - 3 * Chart_Pad) / 2

		' chart body size
		ChBodyHeight = ChHeight - 2 * Border3DSize.Height
		ChBodyWidth = ChWidth - 2 * Border3DSize.Width

		cc = 0  ' chart count
		Do While (cc <= Max_Chart)
			IY = cc \ 2
			IX = cc Mod 2

			' chart.Left
			pnl(cc).Left = Chart_Pad + IX * (ChWidth + Chart_Pad)
			' chart.Top
			pnl(cc).Top = Chart_Pad + IY * (ChHeight + Chart_Pad)
			' chart.Height
			pnl(cc).Height = ChHeight
			' chart.Width
			pnl(cc).Width = ChWidth

			' cmbScale.Left
			cmbScale(cc).Left = SP
			' cmbScale.Top
			cmbScale(cc).Top = SP
			' cmbScale.Width
			cmbScale(cc).Width = GridY_Width

			' lblChannel.Left
			lblChannel(cc).Left = GridY_Width + SP
			' lblChannel.Top
			lblChannel(cc).Top = cmbScale(cc).Top + (cmbScale(cc).Height - lblChannel(cc).Height) \ 2

			' btnColor.Left
			btnColor(cc).Left = ChBodyWidth - SP - btnColor(0).Width
			' btnColor.Top
			btnColor(cc).Top = SP

			' chbDot.Left
			chbDot(cc).Left = btnColor(cc).Left - chbDot(cc).Width - SP
			' chbDot.Top
			chbDot(cc).Top = SP

			' cmbChannel.Left
			cmbChannel(cc).Left = 76 + lblChannel(0).Width
			' cmbChannel.Top
			cmbChannel(cc).Top = SP
			' cmbChannel.Width
			cmbChannel(cc).Width = chbDot(cc).Left - cmbChannel(cc).Left - SP

			' pnlGridY.Left
			pnlGridY(cc).Left = cmbScale(cc).Left
			' pnlGridY.Top
			pnlGridY(cc).Top = SP + cmbScale(cc).Height + SP
			' pnlGridY.Width
			pnlGridY(cc).Width = GridY_Width
			' pnlGridY.Height
			pnlGridY(cc).Height = ChBodyHeight - pnlGridY(cc).Top - GridX_Height - SP

			' pnlF.Left
			pnlF(cc).Left = pnlGridY(cc).Left + GridY_Width
			' pnlF.Top
			pnlF(cc).Top = pnlGridY(cc).Top
			' pnlF.Height
			pnlF(cc).Height = (pnlGridY(cc).Height \ 2) * 2 + 1
			pnlGridY(cc).Height = pnlF(cc).Height

			' pnlF.Width is a multiple of ExpRegPoints
			' will make pnlF.Width equal to grid point
			' counters that is important when we have to see all the
			' results on the chart body
			pnlF(cc).Width = (ChBodyWidth - pnlF(cc).Left - SP) \ ExpRegPoints * ExpRegPoints
			' if pnlF.Width < ExpRegPoints then pnlF.Width = ExpRegPoints
			If pnlF(cc).Width < ExpRegPoints Then pnlF(cc).Width = ExpRegPoints
			pnlF(cc).Width = pnlF(cc).Width + 2 * Border3DSize.Width

			' pnlGridX.Left
			pnlGridX(cc).Left = pnlF(cc).Left
			' pnlGridX.Top
			pnlGridX(cc).Top = pnlF(cc).Top + pnlF(cc).Height
			' pnlGridX.Width
			pnlGridX(cc).Width = pnlF(cc).Width
			' pnlGridX.Height
			pnlGridX(cc).Height = GridX_Height

			' lblAverage.Left
			lblAverage(cc).Left = pnlGridY(cc).Left
			' lblAverage.Top
			lblAverage(cc).Top = pnlGridX(cc).Top
			' lblAverage.Width
			lblAverage(cc).Width = pnlGridY(cc).Width
			' lblAverage.Height
			lblAverage(cc).Height = pnlGridX(cc).Height

			cc = cc + 1
		Loop
		' hsb.Width
		fResponse.hsbReg.Width = fResponse.btnNewChartTabPage.Left - fResponse.hsbReg.Left - SP - 2 * Border3DSize.Width
		fResponse.hsbSync.Width = fResponse.hsbReg.Width

		' The Graphics objects are taken again after the panels are resized; the old ones are
		' released first.
		For cc = 0 To Max_Chart
			pnlGridYGr(cc).Dispose() : pnlGridXGr(cc).Dispose() : pnlFGr(cc).Dispose()
		Next
		ReDim pnlGridYGr(Max_Chart)
		pnlGridYGr(0) = fResponse.pnlGridY0.CreateGraphics
		pnlGridYGr(1) = fResponse.pnlGridY1.CreateGraphics
		pnlGridYGr(2) = fResponse.pnlGridY2.CreateGraphics
		pnlGridYGr(3) = fResponse.pnlGridY3.CreateGraphics

		ReDim pnlGridXGr(Max_Chart)
		pnlGridXGr(0) = fResponse.pnlGridX0.CreateGraphics
		pnlGridXGr(1) = fResponse.pnlGridX1.CreateGraphics
		pnlGridXGr(2) = fResponse.pnlGridX2.CreateGraphics
		pnlGridXGr(3) = fResponse.pnlGridX3.CreateGraphics

		ReDim pnlFGr(Max_Chart)
		pnlFGr(0) = fResponse.pnlF0.CreateGraphics
		pnlFGr(1) = fResponse.pnlF1.CreateGraphics
		pnlFGr(2) = fResponse.pnlF2.CreateGraphics
		pnlFGr(3) = fResponse.pnlF3.CreateGraphics
	End Sub

	''' <summary>
	''' Empties both result combos and reports a cleared selection for each result type. Resets the
	''' labels, the scrollbars and the last-index counters, then restores the chart controls from
	''' the stored settings. Maxima are recomputed before the charts are painted, so the scaling
	''' uses the current user levels.
	''' </summary>
	Public Sub Charts_Reset()
		Dim SavedState As stChart_States

		SavedState = Charts_State
		If Charts_State = stChart_States.Active Then
			Charts_State = stChart_States.Init
		End If

		fResponse.cmbReg.Items.Clear()
		fResponse.cmbReg.Enabled = False
		Experiment_RaiseResultSelectedEvent(Nothing, Experiment_Result.Res_Type.ADC_Results)

		fResponse.cmbSync.Items.Clear()
		fResponse.cmbSync.Enabled = False
		Experiment_RaiseResultSelectedEvent(Nothing, Experiment_Result.Res_Type.Sync_Results)

		fResponse.lblRegStartDate.Text = "No Registrations"
		fResponse.lblRegStart_mks.Text = ""

		fResponse.lblSyncStartDate.Text = "No Sync.Periods"
		fResponse.lblSyncStart_mks.Text = ""

		fResponse.hsbReg.Enabled = False
		fResponse.hsbReg.Value = 0

		fResponse.hsbSync.Enabled = False
		fResponse.hsbSync.Value = 0

		MaxRegInd = -1
		MaxSyncInd = -1

		Charts_LoadControlsValue()
		Charts_SetAllChannelMaxValue(True)
		Charts_ReInitAllChartsChannelNames()

		Charts_PaintAllCharts(True, True, True)

		Charts_State = SavedState
	End Sub

	''' <summary>
	''' Appends a result to the registration combo if its type is ADC_Results, otherwise to the sync
	''' combo. A StepNum of 0 leaves the result's existing StepNumber unchanged.
	''' </summary>
	Public Sub Charts_AddResult(ByVal pRes As Experiment_Result, ByVal StepNum As Integer)
		Dim SavedState As stChart_States

		SavedState = Charts_State
		If Charts_State = stChart_States.Active Then
			Charts_State = stChart_States.Init
		End If

		If StepNum <> 0 Then pRes.StepNumber = StepNum

		If pRes.Type = Experiment_Result.Res_Type.ADC_Results Then
			MaxRegInd = MaxRegInd + 1

			fResponse.cmbReg.Items.Add(pRes)
			fResponse.cmbReg.Enabled = True
			' A WinForms scrollbar can only reach Maximum - LargeChange + 1, so this makes the
			' last reachable Value equal MaxRegInd; for example, index 4 with LargeChange 10 gives
			' Maximum 13 and a top Value of 4.
			fResponse.hsbReg.Maximum = MaxRegInd + fResponse.hsbReg.LargeChange - 1
			fResponse.hsbReg.Enabled = True

			' Focus is moved to the combo and back only when the scrollbar already has it.
			If fResponse.ActiveControl Is fResponse.hsbReg Then
				fResponse.cmbReg.Focus()
				fResponse.hsbReg.Focus()
			End If
		Else
			MaxSyncInd = MaxSyncInd + 1

			fResponse.cmbSync.Items.Add(pRes)
			fResponse.cmbSync.Enabled = True
			fResponse.hsbSync.Maximum = MaxSyncInd + fResponse.hsbSync.LargeChange - 1
			fResponse.hsbSync.Enabled = True

			If fResponse.ActiveControl Is fResponse.hsbSync Then
				fResponse.cmbSync.Focus()
				fResponse.hsbSync.Focus()
			End If
		End If

		Charts_State = SavedState
	End Sub

	''' <summary>
	''' Adds every result of every step in step order, tagging each with its step's StepNumber, then
	''' selects the first item of each non-empty combo.
	''' </summary>
	Public Sub Charts_LoadExperiment()
		Charts_Reset()
        If ExpSteps IsNot Nothing Then
			Dim i As Integer
			Dim pRes As Experiment_Result

            For i = 0 To ExpSteps.GetUpperBound(0)
                pRes = ExpSteps(i).pResFirst
                While pRes IsNot Nothing
                    Charts_AddResult(pRes, ExpSteps(i).Data.StepNumber)
                    pRes = pRes.pNext
                End While
			Next

            If fResponse.cmbReg.Items.Count <> 0 Then fResponse.cmbReg.SelectedIndex = 0
            If fResponse.cmbSync.Items.Count <> 0 Then fResponse.cmbSync.SelectedIndex = 0
        End If
	End Sub

	''' <summary>
	''' Pushes the stored per-chart settings into the controls while Charts_State is Init; it reads
	''' from the arrays and does not change them.
	''' </summary>
	Public Sub Charts_LoadControlsValue()
		Dim SavedState As stChart_States
		Dim CI As Integer

		SavedState = Charts_State
		If Charts_State = stChart_States.Active Then
			Charts_State = stChart_States.Init
		End If

		For CI = 0 To Max_Chart
			cmbChannel(CI).SelectedIndex = ChartChannel(CI)
			' Matches by Double value against the combo items; a scale that is not listed, such as
			' 1.5, leaves SelectedIndex at -1, and the first entry (1.0) is chosen instead.
			cmbScale(CI).SelectedItem = ChartScale(CI)
			If cmbScale(CI).SelectedIndex = -1 Then cmbScale(CI).SelectedIndex = 0
			chbDot(CI).Checked = ChartDot(CI)
			btnColor(CI).BackColor = ChartColor(CI)
		Next

		Charts_State = SavedState
	End Sub

    Public Sub Charts_PaintAllCharts(ByVal PBody As Boolean, ByVal PGridY As Boolean, ByVal PGridX As Boolean)
        Dim CI As Integer

        For CI = 0 To Max_Chart
            Charts_PaintChart(CI, PBody, PGridY, PGridX)
        Next
    End Sub

    ''' <summary>
    ''' Only invalidates, queueing a repaint, unlike Charts_PaintChart, which draws at once. ADC
    ''' results match charts on channels 0-9 and sync results match channel 10; disabled charts (11)
    ''' match neither.
    ''' </summary>
    Public Sub Charts_PaintChartsOfType(ByVal rType As Experiment_Result.Res_Type, ByVal PBody As Boolean, ByVal PGridY As Boolean, ByVal PGridX As Boolean)
        Dim CI As Integer

        For CI = 0 To Max_Chart
            If (ChartChannel(CI) < LC_Max - 1 AndAlso rType = Experiment_Result.Res_Type.ADC_Results) OrElse (ChartChannel(CI) = LC_Max - 1 AndAlso rType = Experiment_Result.Res_Type.Sync_Results) Then
                If PBody Then pnlF(CI).Invalidate()
                If PGridY Then pnlGridY(CI).Invalidate()
                If PGridX Then pnlGridX(CI).Invalidate()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the requested parts of one chart into the cached Graphics objects. The result shown
    ''' comes from cmbSync when the chart shows sync periods, otherwise from cmbReg.
    ''' </summary>
    Public Sub Charts_PaintChart(ByVal ChInd As Integer, ByVal PBody As Boolean, ByVal PGridY As Boolean, ByVal PGridX As Boolean)
        lbStringWriter.LockedTrace(">> Charts_PaintChart", lbStringWriter.swTraceType.Graphics)
        Dim i As Integer
        Dim chi As Integer = ChartChannel(ChInd)
        Dim BorderHeight As Integer = Border3DSize.Height
        Dim BorderWidth As Integer = Border3DSize.Width

        ' if last channel (sync.periodes) then pRes = Result on sync.period
        ' else pRes = Result on registration
        Dim pRes As Experiment_Result = CType(IIf(chi = LC_Max - 1, fResponse.cmbSync.SelectedItem, fResponse.cmbReg.SelectedItem), Experiment_Result)
        Dim pnlFHeight As Integer
        Dim k As Integer
        Dim xt As Double
        Dim pnl As Panel
        Dim cpt As Graphics
        Dim y As Double
        Dim pnlGridYHeight As Integer
        Dim y0 As Integer
        Dim penb As Pen
        Dim yR As Integer
        Dim p() As Point
        Dim MaxTpt As Integer
        Dim SizeToFontHeight As Double
        Dim yNH As Double
        Dim pnl2 As Panel
        Dim cpt2 As Graphics
        Dim xStep As Object
        Dim XPTpp As Double
        Dim XPointCount As Integer

        If PBody Then
            ' Draw Chart Body
            pnl = pnlF(ChInd)
            ' Zero-line row: the middle of the inner height, which Charts_Resize makes odd.
            pnlFHeight = (pnl.Height - 2 * BorderHeight) \ 2 + 1
            cpt = pnlFGr(ChInd)
            cpt.Clear(Color.White)
            ' Draw Middle Line
            cpt.DrawLine(Pens.Black, 0, pnlFHeight, pnl.Width - 2 * BorderWidth - 1, pnlFHeight)

            ' Channel 11 (disabled) and a missing result leave only the cleared body and the
            ' middle line.
            If (pRes Is Nothing Or chi > LC_Max - 1) Then
                lblAverage(ChInd).Text = ""
            Else
                ' Pixels per point; the Integer assignment rounds, so a width of 1004 with 100
                ' points gives 10.
                k = pnl.Width / ExpRegPoints    ' k - DotPerTpt ratio

                ' Pixels per unit. For example, a half height of 100 px, a maximum of 5 and a zoom
                ' of 2 show +/-2.5 units at 40 px per unit, so a value of 1.25 is drawn 50 px
                ' above the middle line.
                yNH = (pnl.Height \ 2 - BorderHeight) / (ChannelMaxValue(chi) / ChartScale(ChInd))
                ' Dot mode draws a 2-pixel horizontal dash per point; line mode joins all points
                ' with one DrawLines call.
                If ChartDot(ChInd) Then
                    penb = New Pen(ChartColor(ChInd), 1)
                    If (pRes.Type = Experiment_Result.Res_Type.Sync_Results) Then
                        For i = 0 To ExpRegPoints - 1
                            ' The value is subtracted because screen Y grows downward, so positive
                            ' values are drawn above the middle line.
                            y0 = pnlFHeight - CInt(pRes.SyncPeriods(i) * yNH)
                            cpt.DrawLine(penb, i * k, y0, i * k + 1, y0)
                        Next
                    Else
                        For i = 0 To ExpRegPoints - 1
                            yR = pnlFHeight - CInt(pRes.UserData(chi, i) * yNH)
                            cpt.DrawLine(penb, i * k, yR, i * k + 1, yR)
                        Next
                    End If
                    penb.Dispose()
                Else
                    ReDim p(ExpRegPoints - 1)
                    If (pRes.Type = Experiment_Result.Res_Type.Sync_Results) Then
                        For i = 0 To ExpRegPoints - 1
                            p(i).X = i * k
                            p(i).Y = pnlFHeight - CInt(pRes.SyncPeriods(i) * yNH)
                        Next
                    Else
                        For i = 0 To ExpRegPoints - 1
                            p(i).X = i * k
                            p(i).Y = pnlFHeight - CInt(pRes.UserData(chi, i) * yNH)
                        Next
                    End If
                    penb = New Pen(ChartColor(ChInd), 1)
                    cpt.DrawLines(penb, p)
                    penb.Dispose()
                End If
                'Show
                If ChartChannel(ChInd) = LC_Max - 1 Then
                    lblAverage(ChInd).Text = ""
                Else
                    lblAverage(ChInd).Text = DoubleToFixLenString(pRes.Frequency(ChartChannel(ChInd))) & " Hz"
                End If

            End If
        End If

        If PGridY Then
            ' Draw pnlGridY
            pnl = pnlGridY(ChInd)
            cpt = pnlGridYGr(ChInd)
            cpt.Clear(pnl.BackColor)

            ' chi < LC_Max admits channels 0-10, so a disabled chart only gets a cleared Y panel.
            If (Not pRes Is Nothing And chi < LC_Max) Then
                ' The Y panel has the same odd height as the body, so this middle row lines up
                ' with the body's zero line.
                pnlGridYHeight = pnl.Height \ 2 + 1
                SizeToFontHeight = pnl.Font.Height
                ' Labels are placed one font height apart, so SizeToFontHeight becomes units per
                ' label step; a 13 px font at 40 px per unit gives 0.325 units per step.
                y = (pnlF(ChInd).Height \ 2 - BorderHeight) _
                    / (ChannelMaxValue(chi) / ChartScale(ChInd))
                SizeToFontHeight = SizeToFontHeight / y
                ' Try to paint only central and/or hole quantity of hairlines
                MaxTpt = pnl.Height \ pnl.Font.Height
                If MaxTpt Mod 2 <> 1 Then MaxTpt = MaxTpt - 1

                Charts_DrawYHairline(pnl, cpt, pnlGridYHeight, 0, pnl.Font.Height, 0)
                For i = 1 To MaxTpt \ 2
                    Charts_DrawYHairline(pnl, cpt, pnlGridYHeight, i, pnl.Font.Height, i * SizeToFontHeight)
                    Charts_DrawYHairline(pnl, cpt, pnlGridYHeight, -i, pnl.Font.Height, -i * SizeToFontHeight)
                Next

            End If

        End If

        If PGridX Then
            ' Draw pnlGridX
            pnl2 = pnlGridX(ChInd)
            cpt2 = pnlGridXGr(ChInd)
            cpt2.Clear(pnl2.BackColor)

            If (Not pRes Is Nothing And chi < LC_Max) Then

                ' Ticks are a tenth of the inner width apart, but never closer than 28 px. For
                ' example, an inner width of 1000 with Duration 0.5 gives 100 px steps, 2000 px
                ' per unit and labels 0, 0.05, 0.1 and so on.
                xStep = (pnl2.Width - 2 * BorderWidth) / 10
                If xStep < 28 Then
                    xStep = 28
                End If
                XPTpp = (pnl2.Width - 2 * BorderWidth) / pRes.Duration
                XPointCount = pnl2.Width \ xStep
                ' (xta - xtb)*xtp + xtb=Xpt --> xta=xPoint/xtp+xtb=xSec
                xt = xStep / XPTpp  ' xt - SecStep

                For i = 0 To XPointCount - 1
                    ' Charts_DrawXHairline takes XStep as an Integer, so a fractional step is
                    ' rounded there, while xt keeps the exact value for the labels.
                    Charts_DrawXHairline(pnl2, cpt2, i, xStep, i * xt)
                Next
            End If
        End If
        lbStringWriter.LockedTrace("<< Charts_PaintChart", lbStringWriter.swTraceType.Graphics)
    End Sub

    ''' <summary>
    ''' Draws a 6-pixel tick at the right edge. The label is right-aligned in a band one YStep tall
    ''' centred on the tick, and a positive Yn moves upward from ZeroPixel. Alignment is set on the
    ''' shared drawFormat at every call.
    ''' </summary>
    Public Sub Charts_DrawYHairline(ByVal P As Panel, ByVal Gr As Graphics, ByVal ZeroPixel As Integer, ByVal Yn As Integer, ByVal YStep As Integer, ByVal YValue As Double)
        Dim y As Integer = ZeroPixel - Yn * YStep   ' Current Grid Y position
        ' line
        Gr.DrawLine(Pens.Black, P.Width - 7, y, P.Width - 1, y)
        ' bar format
        Dim rct As New RectangleF(0, CSng(y - YStep \ 2), CSng(P.Width - 7), CSng(YStep))
        drawFormat.Alignment = StringAlignment.Far
        ' bar
        Gr.DrawString(DoubleToFixLenString(YValue), P.Font, drawBrush, rct, drawFormat)
    End Sub

    ''' <summary>
    ''' The tick hangs 6 px down from the top edge, and the label starts at the tick's x just below
    ''' it; x is offset by the border width so tick 0 meets the body's left edge.
    ''' </summary>
    Public Sub Charts_DrawXHairline(ByVal P As Panel, ByVal Gr As Graphics, ByVal Xn As Integer, ByVal XStep As Integer, ByVal XValue As Double)
        Dim x As Integer = Xn * XStep + Border3DSize.Width
        ' line
        Gr.DrawLine(Pens.Black, x, 0, x, 6)
        ' bar
        Gr.DrawString(DoubleToFixLenString(XValue), P.Font, drawBrush, x, 6)
    End Sub

    ''' <summary>
    ''' About four significant digits; the FixStr index is the number of decimals.
    ''' </summary>
    Private Const FixDigits As Integer = 4
    Private FixStr() As String = New String() {"0", "0.0", "0.00", "0.000", "0.0000", _
                                                    "0.00000", "0.000000", "0.0000000"}
	''' <summary>
	''' Order is floor(log10 |d|). For 10 &lt;= |d| &lt; 10000, integers are returned as is,
	''' otherwise FixDigits - Order - 1 decimals, so 123.456 becomes "123.5". For 0.01 &lt;= |d|
	''' &lt; 10, non-integers get 3 decimals: 0.01234 gives "0.012" and 5.5 gives "5.500". Anything
	''' else uses the form "0.00E0", so 12345 gives "1.23E4" and 0.0005 gives "5.00E-4".
	''' </summary>
	Public Function DoubleToFixLenString(ByVal d As Double) As String
		Dim Order As Object

		If d = 0 Then
			Return "0"
		End If

		Order = Int(Math.Log10(Math.Abs(d)))

		If (1 <= Order And Order < FixDigits) Then
			If (d = Int(d)) Then
				Return CStr(Int(d))
			Else
				Return Format(d, FixStr(FixDigits - Order - 1))
			End If
        ElseIf (-FixDigits + 1 < Order And Order < 1) Then
            If (d = Int(d)) Then
                Return CStr(Int(d))
            Else
                Return Format(d, FixStr(FixDigits - 1))
            End If
        Else
            Return Format(d, "0.00E0")
        End If
    End Function
#End Region

#Region "TASKS"
	''' <summary>
	''' Shared by every label drawn in this module; only the Y labels use drawFormat.
	''' </summary>
	Private drawBrush As SolidBrush = New SolidBrush(Color.Black)
	Private drawFormat As StringFormat = New StringFormat()

    ''' <summary>
    ''' The last step status forwarded through ChangeStatus in Charts_ShowInLoop, and the ExpSteps
    ''' index of that step.
    ''' </summary>
    Public LastStatusValue As stStepStatus
    Public LastStatusStepInd As Integer

    ''' <summary>
    ''' Runs a DoEvents loop for the whole session. Each pass pumps messages, appends results not
    ''' yet listed, follows the newest result when the user is viewing it and forwards step status
    ''' changes. Afterwards it fills incomplete user data and selects the last items.
    ''' </summary>
    Public Sub Charts_ShowInLoop()
        Dim lastRegPointShown As Integer
        Dim lastSyncPShown As Integer
        Dim HasNewRegResults As Boolean = False
        Dim HasNewSyncPResults As Boolean = False
        Dim pRes As Experiment_Result
        Dim NeedHasNewRResContinuation As Boolean
        Dim NeedHasNewSpResContinuation As Boolean
        Dim SearchIndexFrom As Integer
        Dim RC As System.Windows.Forms.ComboBox.ObjectCollection
        Dim finish As Boolean = False

        lbStringWriter.LockedTrace("Charts_ShowInLoop(): ENTERED", lbStringWriter.swTraceType.ShowInLoop)

        Do
            System.Windows.Forms.Application.DoEvents()
            lbStringWriter.LockedTrace("Charts_ShowInLoop(): after DoEvents at Loop Start", lbStringWriter.swTraceType.ShowInLoop)

            ' finish is set before scanning, so one more full pass still collects results produced
            ' before the session ended.
            If Not (SessionIsActive) Then finish = True

            'REGISTRATIONS
            RC = fResponse.cmbReg.Items
            HasNewRegResults = False
            ' The display follows new data only when the newest or second-newest item is selected;
            ' an empty combo also counts, since -1 = Count - 1.
            NeedHasNewRResContinuation = fResponse.cmbReg.SelectedIndex = RC.Count - 1 Or _
                                            fResponse.cmbReg.SelectedIndex = RC.Count - 2
            ' Resumes after the last listed result; StepNumber - 1 serves as the ExpSteps index.
            ' If that result has no successor, pRes is Nothing and the search moves on to the
            ' later steps.
            If RC.Count <> 0 Then
                pRes = CType(RC(RC.Count - 1), Experiment_Result)
                SearchIndexFrom = pRes.StepNumber - 1

                pRes = pRes.pNext
                If Not pRes Is Nothing Then
                    SearchIndexFrom = pRes.StepNumber - 1
                End If
            Else
                pRes = ExpSteps(0).pResFirst
                SearchIndexFrom = 0
            End If

            ' Finishes the current step's list, then walks each later step's list through the last
            ' step; this pass takes only ADC results, and the sync pass below repeats the walk for
            ' sync results.
            Do
                While Not (pRes Is Nothing)
                    If pRes.Type = Experiment_Result.Res_Type.ADC_Results Then
                        Charts_AddResult(pRes, 0)
                        HasNewRegResults = True
                        lbStringWriter.LockedTrace("Charts_ShowInLoop(): Charts_AddResult(pRes, 0)", lbStringWriter.swTraceType.ShowInLoop)
                    End If

                    pRes = pRes.pNext
                End While
                ' The exit test comes after a list is scanned, so the last step's list is scanned
                ' too.
                If SearchIndexFrom = ExpSteps.GetUpperBound(0) Then Exit Do
                SearchIndexFrom = SearchIndexFrom + 1
                pRes = ExpSteps(SearchIndexFrom).pResFirst
            Loop
            lbStringWriter.LockedTrace("Charts_ShowInLoop(): after Registrations", lbStringWriter.swTraceType.ShowInLoop)

            If NeedHasNewRResContinuation And RC.Count <> 0 Then
                pRes = CType(RC(RC.Count - 1), Experiment_Result)

                ' With new results, the newest is shown if it is complete (NextPoint =
                ' ExpRegPoints) or is the only one; otherwise the previous, complete one is shown.
                ' With no new results, the newest is shown again when its NextPoint has moved,
                ' unless full-registration mode is checked and it is still incomplete.
                If HasNewRegResults AndAlso (pRes.NextPoint = ExpRegPoints Or RC.Count = 1) Then
                    lastRegPointShown = pRes.NextPoint
                    fResponse.SelectAndShow_cmbRegItem_IfActive(RC.Count - 1)
                ElseIf (HasNewRegResults) Then
                    lastRegPointShown = 0
                    fResponse.SelectAndShow_cmbRegItem_IfActive(RC.Count - 2)
                ElseIf Not (lastRegPointShown = pRes.NextPoint) And (Not (fResponse.mnuMCPFullReg.Checked) _
                            Or pRes.NextPoint = ExpRegPoints) Then
                    lastRegPointShown = pRes.NextPoint
                    fResponse.SelectAndShow_cmbRegItem_IfActive(RC.Count - 1)
                End If
            End If

            ' Raised on every pass while following, whether or not new results arrived.
            If NeedHasNewRResContinuation Then
                FrequencyDetector.RaiseEvent_FrequencyChanged()
            End If

            'SYNCPERIODS
            RC = fResponse.cmbSync.Items
            HasNewSyncPResults = False
            NeedHasNewSpResContinuation = fResponse.cmbSync.SelectedIndex = RC.Count - 1 Or _
                                            fResponse.cmbSync.SelectedIndex = RC.Count - 2
            If RC.Count <> 0 Then
                pRes = CType(RC(RC.Count - 1), Experiment_Result)
                SearchIndexFrom = pRes.StepNumber - 1

                pRes = pRes.pNext
                If Not pRes Is Nothing Then
                    SearchIndexFrom = pRes.StepNumber - 1
                End If
            Else
                pRes = ExpSteps(0).pResFirst
                SearchIndexFrom = 0
            End If

            Do
                While Not (pRes Is Nothing)
                    If pRes.Type = Experiment_Result.Res_Type.Sync_Results Then
                        Charts_AddResult(pRes, 0)
                        HasNewSyncPResults = True
                        lbStringWriter.LockedTrace("Charts_ShowInLoop(): Charts_AddResult(pRes, 0)", lbStringWriter.swTraceType.ShowInLoop)
                    End If

                    pRes = pRes.pNext
                End While
                If SearchIndexFrom = ExpSteps.GetUpperBound(0) Then Exit Do
                SearchIndexFrom = SearchIndexFrom + 1
                pRes = ExpSteps(SearchIndexFrom).pResFirst
            Loop
            lbStringWriter.LockedTrace("Charts_ShowInLoop(): after SyncPeriods", lbStringWriter.swTraceType.ShowInLoop)

            'NEED FOR New RESULT SHOW CHANGE
            If NeedHasNewSpResContinuation And RC.Count <> 0 Then
                pRes = CType(RC(RC.Count - 1), Experiment_Result)

                ' Same choice as for registrations, using the sync combo and mnuMCPFullSync.
                If HasNewSyncPResults AndAlso (pRes.NextPoint = ExpRegPoints Or RC.Count = 1) Then
                    lastSyncPShown = pRes.NextPoint
                    fResponse.SelectAndShow_cmbSyncItem_IfActive(RC.Count - 1)
                ElseIf (HasNewSyncPResults) Then
                    lastSyncPShown = 0
                    fResponse.SelectAndShow_cmbSyncItem_IfActive(RC.Count - 2)
                ElseIf Not (lastSyncPShown = pRes.NextPoint) And (Not (fResponse.mnuMCPFullSync.Checked) _
                            Or pRes.NextPoint = ExpRegPoints) Then
                    lastSyncPShown = pRes.NextPoint
                    fResponse.SelectAndShow_cmbSyncItem_IfActive(RC.Count - 1)
                End If
            End If


            ' Forwards each change of the current step's status. StepDone on a step other than the
            ' last moves on to the next step with StepReady expected, so one pass can walk through
            ' several finished steps.
            While (LastStatusValue <> ExpSteps(LastStatusStepInd).Data.StepStatus)
                LastStatusValue = ExpSteps(LastStatusStepInd).Data.StepStatus
                ExpSteps(LastStatusStepInd).ChangeStatus(LastStatusValue)
                If LastStatusValue = stStepStatus.StepDone And _
                    LastStatusStepInd <> ExpSteps.GetUpperBound(0) Then
                    LastStatusStepInd = LastStatusStepInd + 1
                    LastStatusValue = stStepStatus.StepReady
                End If
            End While

        Loop Until finish

        ' Refresh makes the wait cursor show before the user data is filled.
        fResponse.Cursor = System.Windows.Forms.Cursors.WaitCursor
        fResponse.Refresh()
        RC = fResponse.cmbReg.Items

        ' Fills the user data of every registration result whose NextPoint differs from
        ' UserDataPoints.
        For Each pRes In RC
            If pRes.NextPoint <> pRes.UserDataPoints Then
                pRes.FillUserData()
            End If
        Next

        If fResponse.cmbReg.Items.Count <> 0 Then fResponse.cmbReg.SelectedIndex = fResponse.cmbReg.Items.Count - 1
        If fResponse.cmbSync.Items.Count <> 0 Then fResponse.cmbSync.SelectedIndex = fResponse.cmbSync.Items.Count - 1
        fResponse.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
#End Region

End Module
