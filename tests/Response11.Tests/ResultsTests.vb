Imports System.IO

''' <summary>
''' Checks the results tab: MultiChart page layouts survive a save and reopen, Charts_ShowInLoop
''' shows registrations in the right order, the grids' tables fill with formatted values, the view
''' finder maps mouse positions to points, and the chart scale lists hold the expected values.
''' Describe, Layout and UserCharts walk a page's chart tree recursively. A node's two halves are
''' taken from Controls(0) and Controls(2), and every other MultiChart counts as a leaf. Most tests
''' start from FileTests.Fill_Experiment and run their steps on the program's thread.
''' </summary>
<Collection("Program")>
Public Class ResultsTests

    ''' <summary>
    ''' A page's chart tree: a node as (first|splitter dock|second), a user chart as its view.
    ''' </summary>
    Private Shared Function Describe(ByVal mc As MultiChart) As String
        If mc.mcType = MultiChart.MultiChartType.mcNode Then
            ' A node prints as (first|dock|second), e.g. "(mcLCDataGrid|Bottom|mcSyncChart)".
            Return "(" & Describe(CType(mc.Controls(0), MultiChart)) & "|" & mc.mcSplitter.Dock.ToString & "|" & Describe(CType(mc.Controls(2), MultiChart)) & ")"
        End If
        ' IIf returns Object, hence the ToString. A named leaf prints as "mcStat 'stats'" and an
        ' unnamed one as its view mode alone.
        Return mc.mcViewMode.ToString & IIf(mc.mcName = "", "", " '" & mc.mcName & "'").ToString
    End Function

    Private Shared Function Layout() As String
        Dim pages As New List(Of String)
        For Each p As TabPage In fResponse.tabResults.TabPages
            ' Tag is Object, so it is matched both by reference and by string value. Only
            ' MultiChart pages are listed, one line each, joined with vbLf.
            If p.Tag Is MultiChartPage_Signature OrElse CStr(p.Tag) = MultiChartPage_Signature Then pages.Add(p.Text & ": " & Describe(CType(p.Controls(0), MultiChart)))
        Next
        Return String.Join(vbLf, pages)
    End Function

    Private Shared Function UserCharts(ByVal mc As MultiChart) As List(Of MultiChart)
        Dim list As New List(Of MultiChart)
        If mc.mcType = MultiChart.MultiChartType.mcNode Then
            ' Leaves come first-half before second-half, so charts(0) is the top-left chart and
            ' the order matches Describe's.
            list.AddRange(UserCharts(CType(mc.Controls(0), MultiChart)))
            list.AddRange(UserCharts(CType(mc.Controls(2), MultiChart)))
        Else
            list.Add(mc)
        End If
        Return list
    End Function

    ''' <summary>
    ''' The charts of the first MultiChart page, shown, with FileTests' experiment loaded.
    ''' </summary>
    Private Shared Function FilledExperimentsCharts() As List(Of MultiChart)
        FileTests.Fill_Experiment()
        fResponse.tabResponse.SelectedTab = fResponse.tbpResults
        ' Takes the first tab whose Tag is the MultiChart page signature.
        Dim page As TabPage = fResponse.tabResults.TabPages.Cast(Of TabPage).First(Function(p) CStr(p.Tag) = MultiChartPage_Signature)
        fResponse.tabResults.SelectedTab = page
        Return UserCharts(CType(page.Controls(0), MultiChart))
    End Function

    Private Shared Function NameDialog(ByVal name As String) As Action(Of Form)
        ' Types the name into the dialog's text box and presses OK. It serves both the add and the
        ' rename dialogs.
        Return Fill(Of Form)(Sub(f) Find(Of TextBox)(f).Text = name, "OK")
    End Function

    <Fact>
    Public Sub MultiChartPage_LayoutIsSavedAndOpenedAgain()
        Dim f As String = Path.Combine(Path.GetTempPath(), "response-layout.csv")
        Dim before As String = Nothing
        Ui.Run(Sub()
                   Experiments.Blank()
                   fResponse.tabResponse.SelectedTab = fResponse.tbpResults
               End Sub)
        Ui.ClearDialogs()
        ' The handlers are used in order: the first answers the add dialog, the second answers the
        ' rename dialog.
        Ui.Expect(NameDialog("Trial"), NameDialog("Four views"))
        Ui.Run(Sub()
                   fResponse.mnuMCPAdd.PerformClick()
                   fResponse.mnuMCPRename.PerformClick()
                   ' After this the page is a node with two leaves docked Right. Each leaf is then
                   ' split once, giving four.
                   fResponse.mnuMCPRight.PerformClick()
                   Dim page As TabPage = fResponse.tabResults.SelectedTab
                   Dim charts As List(Of MultiChart) = UserCharts(CType(page.Controls(0), MultiChart))
                   mcContext = charts(0)
                   cmnMultiChart.MenuItems(7).PerformClick()      ' split horizontally
                   mcContext = charts(1)
                   cmnMultiChart.MenuItems(6).PerformClick()      ' split vertically
                   charts = UserCharts(CType(page.Controls(0), MultiChart))
                   Assert.Equal(4, charts.Count)
                   Dim views() As MultiChartViewMode = {MultiChartViewMode.mcLCDataGrid, MultiChartViewMode.mcSyncChart,
                                                        MultiChartViewMode.mcSyncDataGrid, MultiChartViewMode.mcStat}
                   For i As Integer = 0 To 3
                       mcContext = charts(i)
                       ' The context menu's items are indexed by the view mode's value, so the
                       ' enum value picks the menu item for that view.
                       cmnMultiChart.MenuItems(views(i)).PerformClick()
                   Next
                   charts(3).mcName = "stats"
                   before = Layout()
                   Assert.True(Experiment_ToFile(f))
                   Experiments.Blank()
                   Assert.True(Experiment_FromFile(f))
                   ' The layout text after reopening must match exactly, including the split
                   ' docks, the views and the chart name.
                   Assert.Equal(before, Layout())
               End Sub)
        Assert.Contains("Four views: ((mcLCDataGrid|Bottom|mcSyncChart)|Right|(mcSyncDataGrid|Right|mcStat 'stats'))", before)
        ' Confirms the delete question that mnuMCPRemove asks.
        Ui.Expect(Click("Yes"))
        Ui.Run(Sub()
                   fResponse.tabResults.SelectedTab = fResponse.tabResults.TabPages.Cast(Of TabPage).First(Function(p) p.Text = "Four views")
                   fResponse.mnuMCPRemove.PerformClick()
                   Assert.DoesNotContain("Four views", Layout())
               End Sub)
        Assert.Equal(New String() {Assembly_Name & " - New MultiChart Page Name Dialog", Assembly_Name & " - MultiChart Page Rename Dialog",
                                   "Are you sure you want to Delete 'Four views' MultiChart Page?"}, Ui.Dialogs.ToArray)
    End Sub

    <Fact>
    Public Sub ShowInLoop_ShowsTheLastCompleteRegistrationWhileTheNewestFills()
        Dim shown As New List(Of Experiment_Result)
        Dim record As Result_SelectedEventHandler = Sub(r, t)
                                                        If t = Experiment_Result.Res_Type.ADC_Results AndAlso r IsNot Nothing Then shown.Add(r)
                                                    End Sub
        Ui.Run(Sub()
                   FileTests.Fill_Experiment()
                   Dim complete As Experiment_Result = ExpSteps(0).pResFirst
                   ' A second registration, started at 90000, with only its first half filled
                   ' (NextPoint = ExpRegPoints \ 2). It follows the complete one in step 0.
                   Dim filling As New Experiment_Result(Experiment_Result.Res_Type.ADC_Results, ExpRegPoints, 10, 90000, Now, ExpSteps(0))
                   filling.NextPoint = ExpRegPoints \ 2
                   Charts_Reset()
                   SessionIsActive = False
                   LastStatusStepInd = 0
                   ' With the session marked inactive and the status already recorded for step 0,
                   ' Charts_ShowInLoop returns instead of waiting for a run. That lets the test
                   ' call it on this thread.
                   LastStatusValue = ExpSteps(0).Data.StepStatus
                   AddHandler Result_Selected, record
                   Try
                       Charts_ShowInLoop()
                   Finally
                       RemoveHandler Result_Selected, record
                   End Try
                   ' The complete registration is shown first, even though a newer one exists,
                   ' because the newer one is still filling.
                   Assert.Same(complete, shown(0))
                   ' Once the run is over the newest is completed and shown.
                   Assert.Same(filling, shown.Last)
                   ' Completing the newest registration converts only the points that were filled,
                   ' half of ExpRegPoints.
                   Assert.Equal(ExpRegPoints \ 2, filling.UserDataPoints)
                   Assert.Equal(1, fResponse.cmbReg.SelectedIndex)
                   ' StartedAt 90000 is shown with a thousands separator and the "mks" unit.
                   Assert.Equal("90,000 mks", fResponse.lblRegStart_mks.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub SelectedResults_FillTheRegistrationAndSyncTables()
        Ui.Run(Sub()
                   Dim charts As List(Of MultiChart) = FilledExperimentsCharts()
                   ' One chart shows the registration grid and the other the sync grid, so both
                   ' tables get filled.
                   charts(0).ViewMode_Switch(MultiChartViewMode.mcLCDataGrid, False)
                   charts(1).ViewMode_Switch(MultiChartViewMode.mcSyncDataGrid, False)
                   ' As after a file is opened: the first registration and sync result are selected.
                   Charts_LoadExperiment()
               End Sub)
        ' The grids fill their tables when they paint.
        Threading.Thread.Sleep(500)
        Ui.Run(Sub()
                   Dim reg As Experiment_Result = ExpSteps(0).pResFirst
                   Dim row As DataRow = tblMemReg.Rows(7)
                   ' Point 7 of a 20-long registration split into ExpRegPoints points is shown at
                   ' 7*20/ExpRegPoints ms.
                   Assert.Equal(DoubleToFixLenString(7 * 20 / ExpRegPoints) & " ms", row("Point"))
                   Assert.Equal(DoubleToFixLenString(reg.UserData(0, 7)) & " V", row("0"))
                   ' Column "1" is LC(1), which Fill_Experiment gave the unit N.
                   Assert.Equal(DoubleToFixLenString(reg.UserData(1, 7)) & " N", row("1"))
                   row = tblMemSync.Rows(1)
                   ' The second sync result, shift 7250, is shown as "7,250 mks" with its 4.75
                   ' period in ms.
                   Assert.Equal("7,250 mks", row("StartShift"))
                   Assert.Equal(DoubleToFixLenString(4.75) & " ms", row("Period"))
                   ' The table has more rows than sync results, and the extra rows show an empty
                   ' Period.
                   Assert.Equal("", tblMemSync.Rows(2)("Period"))
                   ' Makes channel 1 current, so the edit below changes the unit of column "1".
                   fResponse.dgrChannels.CurrentRowIndex = 1
               End Sub)
        ' A new unit of a channel on screen is written into every row of the table.
        Ui.Expect(Fill(Of frmLogicalChannel)(Sub(f) f.txtUserUnit.Text = "kN", "OK"))
        Ui.Run(Sub() fResponse.mnuEditChannelOptions.PerformClick())
        ' The new unit shows up in the row's text without the registration being selected again.
        Ui.Run(Sub() Assert.Equal(DoubleToFixLenString(ExpSteps(0).pResFirst.UserData(1, 7)) & " kN", tblMemReg.Rows(7)("1")))
    End Sub

    <Fact>
    Public Sub ViewFinder_ClickAndDragPickThePointUnderTheCursor()
        Ui.Run(Sub()
                   Dim mc As MultiChart = FilledExperimentsCharts()(0)
                   mc.ViewMode_Switch(MultiChartViewMode.mcLCChart, False)
                   Charts_LoadExperiment()
                   ' Pixels per point along the chart's x axis. The range check keeps the
                   ' positions below inside the chart.
                   Dim w As Integer = mc.Info_FFXPixelWidth
                   Assert.InRange(w, 2, 100)
                   ' The last pixel of point 5, pressed, then point 7's dragged over.
                   Ui.LeftMouse(mc.mcFF, "OnMouseDown", 1, 6 * w - 1)
                   Assert.Equal(5, mc.mcVFRegX)
                   Ui.LeftMouse(mc.mcFF, "OnMouseMove", 0, 8 * w - 1)
                   Assert.Equal(7, mc.mcVFRegX)
               End Sub)
    End Sub

    <Fact>
    Public Sub ChartScales_GrowByTheGoldenRatio()
        Ui.Run(Sub()
                   ' Entry k is the golden ratio to the power k, rounded: 1.618^4 ≈ 6.854 gives
                   ' 6.9, and 1.618^11 ≈ 199.005 gives 199.
                   Dim expected() As Double = {1, 1.6, 2.6, 4.2, 6.9, 11.1, 17.9, 29, 47, 76, 123, 199}
                   ' Every chart's scale combo, from 0 to Max_Chart, must hold the same list.
                   For ci As Integer = 0 To Max_Chart
                       Assert.Equal(expected, cmbScale(ci).Items.Cast(Of Double).ToArray)
                   Next
               End Sub)
    End Sub

End Class
