Imports System.IO

<Collection("Program")>
Public Class ResultsTests

    ''' <summary>
    ''' A page's chart tree: a node as (first|splitter dock|second), a user chart as its view.
    ''' </summary>
    Private Shared Function Describe(ByVal mc As MultiChart) As String
        If mc.mcType = MultiChart.MultiChartType.mcNode Then
            Return "(" & Describe(CType(mc.Controls(0), MultiChart)) & "|" & mc.mcSplitter.Dock.ToString & "|" & Describe(CType(mc.Controls(2), MultiChart)) & ")"
        End If
        Return mc.mcViewMode.ToString & IIf(mc.mcName = "", "", " '" & mc.mcName & "'").ToString
    End Function

    Private Shared Function Layout() As String
        Dim pages As New List(Of String)
        For Each p As TabPage In fResponse.tabResults.TabPages
            If p.Tag Is MultiChartPage_Signature OrElse CStr(p.Tag) = MultiChartPage_Signature Then pages.Add(p.Text & ": " & Describe(CType(p.Controls(0), MultiChart)))
        Next
        Return String.Join(vbLf, pages)
    End Function

    Private Shared Function UserCharts(ByVal mc As MultiChart) As List(Of MultiChart)
        Dim list As New List(Of MultiChart)
        If mc.mcType = MultiChart.MultiChartType.mcNode Then
            list.AddRange(UserCharts(CType(mc.Controls(0), MultiChart)))
            list.AddRange(UserCharts(CType(mc.Controls(2), MultiChart)))
        Else
            list.Add(mc)
        End If
        Return list
    End Function

    Private Shared Function NameDialog(ByVal name As String) As Action(Of Form)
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
        Ui.Expect(NameDialog("Trial"), NameDialog("Four views"))
        Ui.Run(Sub()
                   fResponse.mnuMCPAdd.PerformClick()
                   fResponse.mnuMCPRename.PerformClick()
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
                       cmnMultiChart.MenuItems(views(i)).PerformClick()
                   Next
                   charts(3).mcName = "stats"
                   before = Layout()
                   Assert.True(Experiment_ToFile(f))
                   Experiments.Blank()
                   Assert.True(Experiment_FromFile(f))
                   Assert.Equal(before, Layout())
               End Sub)
        Assert.Contains("Four views: ((mcLCDataGrid|Bottom|mcSyncChart)|Right|(mcSyncDataGrid|Right|mcStat 'stats'))", before)
        Ui.Expect(Click("Yes"))
        Ui.Run(Sub()
                   fResponse.tabResults.SelectedTab = fResponse.tabResults.TabPages.Cast(Of TabPage).First(Function(p) p.Text = "Four views")
                   fResponse.mnuMCPRemove.PerformClick()
                   Assert.DoesNotContain("Four views", Layout())
               End Sub)
        Assert.Equal(New String() {Assembly_Name & " - New MultiChart Page Name Dialog", Assembly_Name & " - MultiChart Page Rename Dialog",
                                   "Are you sure you want to Delete 'Four views' MultiChart Page?"}, Ui.Dialogs.ToArray)
    End Sub

End Class
