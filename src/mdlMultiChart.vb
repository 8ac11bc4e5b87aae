' Builds and manages the MultiChart pages of a TabControl: it creates the shared registration and
' synchronization tables and a default page layout, builds the shared context menus for view
' switching, splitting, removal and per-channel display, and saves and restores each page's chart
' tree. Every page made here is tagged with MultiChartPage_Signature so that loops over TabPages
' skip other pages, and such a page's Controls(0) is taken as its root MultiChart. The menus are
' shared by all charts: each Popup handler stores the MultiChart two parents above the control
' that opened the menu in mcContext, and the click handlers then act on that chart and call
' Experiment_SetChanged. Trees are written and read in the same pre-order, first child, then
' splitter, then second child, so a node's children sit at Controls(0) and Controls(2) with the
' splitter between them.
Imports System.ComponentModel
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Public Module mdlMultiChart
    ''' <summary>
    ''' mcEmpty is -1 so that the real modes number from 0. This lets a mode value serve directly as
    ''' an index into sMultiChartViewMode and into the first items of cmnMultiChart.
    ''' </summary>
    Public Enum MultiChartViewMode
        mcEmpty = -1
        mcLCChart
        mcLCDataGrid
        mcSyncChart
        mcSyncDataGrid
        mcStat
    End Enum
    Public Const MultiChartPage_Signature = "MultiChartPage"
    Public Const MultiChart_DefaultUserViewMode = mdlMultiChart.MultiChartViewMode.mcLCChart
    ''' <summary>
    ''' The order must match the enum: item i of cmnMultiChart is cast straight to a view mode, so
    ''' "Statistics" at index 4 becomes mcStat.
    ''' </summary>
    Public sMultiChartViewMode() As String = {"Registration Chart", "Registration Table", "Sinchronization Periods Chart", "Sinchronization Periods Table", "Statistics"}
    Public Sub MultiCharts_Init(ByVal tab As TabControl)
        Dim i As Integer

        ' Allocates one Point per registration point.
        ReDim pp(ExpRegPoints - 1)

        ' The view-mode items are added first so that their menu indices equal their enum values;
        ' the Popup and switch handlers both rely on this.
        For i = 0 To sMultiChartViewMode.GetUpperBound(0)
            cmnMultiChart.MenuItems.Add(sMultiChartViewMode(i), AddressOf mniMC_UserSwitchView_Click)
        Next i

        cmnMultiChart.MenuItems.AddRange(New MenuItem() {New MenuItem("-"), _
                                mniMC_SplitVertically, mniMC_SplitHorizontally, mniMC_Remove})

        ' Adds one blank item per channel at indices 0 to LastChannel in each per-channel menu.
        ' The text is filled in by MultiCharts_SetMenusText, which indexes these items and so can
        ' only run after they exist.
        For i = 0 To LastChannel
            cmnChannels.MenuItems.Add("", AddressOf mniMC_Channels_Click)
            cmnScales.MenuItems.Add("", AddressOf mniMC_Scales_Click)
            cmnShowDots.MenuItems.Add("", AddressOf mniMC_ShowDots_Click)
            cmnShowDots.MenuItems(i).RadioCheck = True

            MultiCharts_SetMenusText(i)
        Next i

        ' These bulk items come after a separator, so their indices are above LastChannel. The
        ' click handlers use that to tell them apart from the single-channel items.
        cmnChannels.MenuItems.AddRange(New MenuItem() {New MenuItem("-"), _
                   New MenuItem("Show All Channels", AddressOf mniMC_Channels_Click), _
                   New MenuItem("Hide All Channels", AddressOf mniMC_Channels_Click)})

        cmnScales.MenuItems.AddRange(New MenuItem() {New MenuItem("-"), _
                   New MenuItem("Show All Scales", AddressOf mniMC_Scales_Click), _
                   New MenuItem("Hide All Scales", AddressOf mniMC_Scales_Click)})

        cmnShowDots.MenuItems.AddRange(New MenuItem() {New MenuItem("-"), _
                   New MenuItem("Show All as Dots", AddressOf mniMC_ShowDots_Click), _
                   New MenuItem("Show All as Lines", AddressOf mniMC_ShowDots_Click)})

        ' Keeps the channel names in the menus current; an index of -1 refreshes every channel.
        AddHandler Channel_Changed, AddressOf MultiCharts_SetMenusText

        fResponse.TTip.SetToolTip(fResponse.btnNewChartTabPage, "Add New MultiChart Page")
        fResponse.TTip.SetToolTip(fResponse.btnDeleteChartTabPage, "Delete Current MultiChart Page")

        ' The tables are built before the layout, before any chart exists.
        MultiCharts_CreateTables()
        MultiCharts_CreateDefaultLayout(tab)
    End Sub
    Public Sub MultiCharts_CreateDefaultLayout(ByVal tab As TabControl)
        Dim mc As MultiChart, mcStat As MultiChart
        Dim mcLCT As MultiChart
        Dim mcSync As MultiChart, mcSyncT As MultiChart

        MultiChartPage_Add(tab, "MultiChart Page 1")
        tab.SelectedIndex = tab.TabPages.Count - 1

        ' Fixes the page size so that the fractions below come from a known base, not from the
        ' current window size.
        tab.TabPages(tab.TabCount - 1).ClientSize = New Size(1008, 582)

        mc = New MultiChart(tab.TabPages(tab.TabCount - 1), _
                MultiChart.MultiChartType.mcUser, DockStyle.Fill, _
                tab.TabPages(tab.TabCount - 1).Size, _
                MultiChartViewMode.mcLCChart, True, "")

        ' Only channels 0 to 3 start visible, and their scales are shown to match.
        mc.mcLCShowChannel(0) = True
        mc.mcLCShowChannel(1) = True
        mc.mcLCShowChannel(2) = True
        mc.mcLCShowChannel(3) = True
        mc.mcLCShowChannel.CopyTo(mc.mcLCShowScale, 0)

        ' The statistics pane takes a fifth of the width on the right, less 6 pixels. For example,
        ' a 1000-pixel-wide chart gives 200 - 6 = 194.
        mcStat = mc.AddBlankToTree(DockStyle.Right, New Size(mc.Width / 5 - 6, mc.Height), MultiChartViewMode.mcStat, True, "")
        mc.mcLCShowChannel.CopyTo(mcStat.mcLCShowChannel, 0)

        ' The registration table takes the bottom quarter. It gets the same channel set as the
        ' main chart; the two sync panes below do not.
        mcLCT = mc.AddBlankToTree(DockStyle.Bottom, New Size(mc.Width, mc.Height / 4), MultiChartViewMode.mcLCDataGrid, True, "")
        mc.mcLCShowChannel.CopyTo(mcLCT.mcLCShowChannel, 0)

        ' The sync table is split off to the right of the registration table at 7/15 of its width,
        ' and the sync chart sits under the statistics pane at 2/3 of its height.
        mcSyncT = mcLCT.AddBlankToTree(DockStyle.Right, New Size(mcLCT.Width * 7 / 15, mcLCT.Height), MultiChartViewMode.mcSyncDataGrid, True, "")

        mcSync = mcStat.AddBlankToTree(DockStyle.Bottom, New Size(mcStat.Width, mcStat.Height * 2 / 3), MultiChartViewMode.mcSyncChart, True, "")
    End Sub
    Public Sub MultiCharts_SendMessageToAll(ByVal tab As TabControl, ByVal mesNumber As Integer)
        Dim ThisTabPage As TabPage

        For Each ThisTabPage In tab.TabPages
            ' Only tagged pages are visited. Each one's Controls(0) is cast to MultiChart, so a
            ' tagged page without a root chart would fail here.
            If ThisTabPage.Tag = MultiChartPage_Signature Then
                CType(ThisTabPage.Controls(0), MultiChart).MessageToAll(mesNumber)
            End If
        Next ThisTabPage
    End Sub
    Public tblMemReg As New DataTable("Registration")
    Public tblMemSync As New DataTable("SyncPeriods")
    ''' <summary>
    ''' Builds the column sets and an empty row for each registration point. It must run once only,
    ''' because a second call adds columns whose names already exist, and DataColumnCollection
    ''' rejects that with an exception.
    ''' </summary>
    Public Sub MultiCharts_CreateTables()
        Dim k As Integer
        Dim dc As DataColumn

        With tblMemReg
            .Columns.Add(New DataColumn("Point"))
            ' One column per element of LC, named by its index as "0", "1" and so on, each
            ' defaulting to an empty string.
            For k = 0 To LC.GetUpperBound(0)
                dc = New DataColumn(CStr(k))
                dc.DefaultValue = ""
                .Columns.Add(dc)
            Next

            With tblMemSync
                .Columns.AddRange(New DataColumn() {New DataColumn("Time"), New DataColumn("StartShift"), New DataColumn("Period")})
            End With

            ' The inner With block has ended, so this sets the default of tblMemReg's "Point"
            ' column, not tblMemSync's.
            .Columns(0).DefaultValue = ""
        End With

        tblMemSync.Columns(0).DefaultValue = ""
        tblMemSync.Columns(1).DefaultValue = ""
        tblMemSync.Columns(2).DefaultValue = ""

        With tblMemReg
            ' Both tables get ExpRegPoints rows, so row k in each matches registration point k.
            For k = 0 To ExpRegPoints - 1
                tblMemReg.Rows.Add(tblMemReg.NewRow())
                tblMemSync.Rows.Add(tblMemSync.NewRow())
            Next k
            ' AcceptChanges marks the blank rows as Unchanged, so only later edits count as
            ' changes.
            tblMemReg.AcceptChanges()
            tblMemSync.AcceptChanges()
        End With
    End Sub
    Public Sub MultiCharts_SetMenusText(ByVal LCIndex As Integer)
        Dim i As Integer
        ' -1 means all channels and is handled by recursing once per index; any other value must
        ' be a valid index into LC and into the three menus.
        If LCIndex = -1 Then
            For i = 0 To LastChannel
                MultiCharts_SetMenusText(i)
            Next i
        Else
            cmnChannels.MenuItems(LCIndex).Text = "Show '" + LC(LCIndex).Data.Name + "' Channel"
            cmnScales.MenuItems(LCIndex).Text = "Show '" + LC(LCIndex).Data.Name + "' Scale"
            cmnShowDots.MenuItems(LCIndex).Text = "Show '" + LC(LCIndex).Data.Name + "' as Dots"
        End If
    End Sub
    Public Sub MultiChartPage_UserAdd(ByVal tab As TabControl)
        Dim NewTbp_Name As String
        Dim mc As MultiChart

        ' The default name uses the page count before the add. With two pages present it suggests
        ' "MultiChart Page 2".
        NewTbp_Name = Trim(InputBox("Enter New MultiChart Page Name:", Assembly_Name & " - New MultiChart Page Name Dialog", "MultiChart Page " & tab.TabCount))
        ' InputBox returns an empty string on Cancel, and Trim makes an all-blank name empty as
        ' well, so both leave the tabs unchanged.
        If NewTbp_Name = "" Then Exit Sub

        MultiChartPage_Add(tab, NewTbp_Name)

        tab.SelectedIndex = tab.TabCount - 1

        mc = New MultiChart(tab.SelectedTab, _
                                    MultiChart.MultiChartType.mcUser, DockStyle.Fill, _
                                    tab.TabPages(tab.TabCount - 1).Size, _
                                    MultiChartViewMode.mcLCChart, True, "")
        Experiment_SetChanged(True)
    End Sub
    Public Sub MultiChartPage_UserRemove(ByVal tab As TabControl)
        Dim tbp As TabPage

        If tab.TabCount = 0 Then
            MsgBox("Nothing to Delete.", MsgBoxStyle.Information)
            Exit Sub
        End If

        tbp = tab.SelectedTab
        ' Pages without the signature tag are left alone so that other tabs in the same control
        ' cannot be deleted here.
        If tbp.Tag <> MultiChartPage_Signature Then
            MsgBox("Current Page is not a MultiChart Page.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If MsgBox("Are you sure you want to Delete '" + tbp.Text + "' MultiChart Page?", _
                   MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            ' The chart tree is torn down before the page is removed and disposed.
            MultiChart_DestroyTree(tbp.Controls(0))
            tab.TabPages.Remove(tbp)
            tbp.Dispose()
            Experiment_SetChanged(True)
        End If
    End Sub
    Public Sub MultiChartPage_UserRename(ByVal tab As TabControl)
        Dim tbp As TabPage
        Dim NewTbp_Name As String

        If tab.TabCount = 0 Then
            MsgBox("Nothing to Rename.", MsgBoxStyle.Information)
            Exit Sub
        End If

        tbp = tab.SelectedTab
        If tbp.Tag <> MultiChartPage_Signature Then
            MsgBox("Current Page is not a MultiChart Page.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        NewTbp_Name = Trim(InputBox("Enter New Name for MultiChart Page '" + tbp.Text + "':", _
                                     Assembly_Name & " - MultiChart Page Rename Dialog", tbp.Text))
        ' An empty name or the same name changes nothing, so only a real rename marks the
        ' experiment as changed.
        If NewTbp_Name = "" OrElse tbp.Text = NewTbp_Name Then Exit Sub

        tbp.Text = NewTbp_Name
        Experiment_SetChanged(True)
    End Sub
    Public Sub MultiChartPage_Add(ByVal tab As TabControl, ByVal NewTbp_Name As String)
        Dim tbpNew As TabPage

        tbpNew = New TabPage(NewTbp_Name)
        ' This tag is what every other routine in the module checks before treating a page as a
        ' MultiChart page.
        tbpNew.Tag = MultiChartPage_Signature
        tab.TabPages.Add(tbpNew)
    End Sub

    Private WithEvents mniMC_SplitVertically As New MenuItem("Split this MultiChart &Vertically")
    Private WithEvents mniMC_SplitHorizontally As New MenuItem("Split this MultiChart &Horizontally")
    Private WithEvents mniMC_Remove As New MenuItem("&Remove this MultiChart")

    ''' <summary>
    ''' These menus are shared by all charts. Their Popup handlers decide which chart a click acts
    ''' on.
    ''' </summary>
    Public WithEvents cmnMultiChart As New ContextMenu
    Public WithEvents cmnChannels As New ContextMenu
    Public WithEvents cmnScales As New ContextMenu
    Public WithEvents cmnShowDots As New ContextMenu

    Private Sub cmnMultiChart_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnMultiChart.Popup
        Dim i As Integer
        mcContext = CType(sender, ContextMenu).SourceControl.Parent.Parent
        ' Remove is enabled only when the chart's owner is itself a MultiChart, so a chart that
        ' sits directly on a page cannot be removed from this menu.
        mniMC_Remove.Enabled = TypeOf mcContext.mcOwner Is MultiChart
        For i = 0 To sMultiChartViewMode.GetUpperBound(0)
            ' Checks the view-mode item whose index equals the chart's current mode. This works
            ' because those items come first in the menu.
            cmnMultiChart.MenuItems(i).Checked = (i = mcContext.mcViewMode)
        Next i
    End Sub
    Private Sub cmnChannels_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnChannels.Popup
        Dim i As Integer
        ' Each Popup must run before its click handlers, because they act only on mcContext.
        mcContext = sender.SourceControl.Parent.Parent
        For i = 0 To LastChannel
            cmnChannels.MenuItems(i).Checked = mcContext.mcLCShowChannel(i)
        Next i
    End Sub
    Private Sub cmnScales_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnScales.Popup
        Dim i As Integer
        mcContext = sender.SourceControl.Parent.Parent
        For i = 0 To LastChannel
            ' A hidden channel's scale item is disabled, so a scale can only be toggled while its
            ' channel is shown.
            cmnScales.MenuItems(i).Enabled = mcContext.mcLCShowChannel(i)
            cmnScales.MenuItems(i).Checked = mcContext.mcLCShowScale(i)
        Next i
    End Sub
    Private Sub cmnShowDots_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnShowDots.Popup
        Dim i As Integer
        mcContext = sender.SourceControl.Parent.Parent
        For i = 0 To LastChannel
            cmnShowDots.MenuItems(i).Enabled = mcContext.mcLCShowChannel(i)
            cmnShowDots.MenuItems(i).Checked = mcContext.mcLCShowAsDots(i)
        Next i
    End Sub
    Private Sub mniMC_UserSwitchView_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The clicked item's Index is used as the view mode itself. It is valid only for the first
        ' items, which were added in enum order.
        mcContext.ViewMode_Switch(CType(CType(sender, MenuItem).Index, mdlMultiChart.MultiChartViewMode), False)
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_SplitVertically_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniMC_SplitVertically.Click
        ' Both splits add a new blank registration chart; only the dock side differs.
        mcContext.AddBlankToTree(DockStyle.Right, New Size(mcContext.Width / 2, mcContext.Height / 2), MultiChartViewMode.mcLCChart, True, "")
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_SplitHorizontally_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniMC_SplitHorizontally.Click
        mcContext.AddBlankToTree(DockStyle.Bottom, New Size(mcContext.Width / 2, mcContext.Height / 2), MultiChartViewMode.mcLCChart, True, "")
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_Remove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mniMC_Remove.Click
        mcContext.RemoveFromTree()
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_Channels_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer, bVal As Boolean
        ' An index up to LastChannel means a single channel; above that it is one of the bulk
        ' items.
        i = CType(sender, MenuItem).Index
        If i <= LastChannel Then
            mcContext.mcLCShowChannel(i) = Not mcContext.mcLCShowChannel(i)
            ' Toggling a channel shows or hides its scale with it, and always turns its dots
            ' display back to lines.
            mcContext.mcLCShowScale(i) = mcContext.mcLCShowChannel(i)
            mcContext.mcLCShowAsDots(i) = False
        Else
            ' Index 11 takes the show-all branch, and any other bulk index hides every channel.
            ' Showing all leaves the scales as they were, while hiding all hides every scale too.
            bVal = (i = 11)
            For i = 0 To LastChannel
                mcContext.mcLCShowChannel(i) = bVal
                If bVal = False Then mcContext.mcLCShowScale(i) = False
            Next i
        End If
        ' The controls are rearranged because showing or hiding channels and scales changes the
        ' layout.
        mcContext.MultiChart_ControlsArrange(True)
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_Scales_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer, bVal As Boolean
        i = CType(sender, MenuItem).Index
        If i <= LastChannel Then
            mcContext.mcLCShowScale(i) = Not mcContext.mcLCShowScale(i)
        Else
            bVal = (i = 11)
            For i = 0 To LastChannel
                ' In bulk, a scale is shown only if its channel is visible.
                mcContext.mcLCShowScale(i) = bVal And mcContext.mcLCShowChannel(i)
            Next i
        End If
        mcContext.MultiChart_ControlsArrange(True)
        Experiment_SetChanged(True)
    End Sub
    Private Sub mniMC_ShowDots_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer, bVal As Boolean
        i = CType(sender, MenuItem).Index
        If i <= LastChannel Then
            mcContext.mcLCShowAsDots(i) = Not mcContext.mcLCShowAsDots(i)
        Else
            bVal = (i = 11)
            For i = 0 To LastChannel
                ' In bulk, only visible channels become dots; hidden ones are set to lines.
                mcContext.mcLCShowAsDots(i) = bVal And mcContext.mcLCShowChannel(i)
            Next i
        End If
        ' Dots versus lines changes only the drawing, so the chart area is repainted rather than
        ' rearranged.
        mcContext.mcFF.Invalidate()
        Experiment_SetChanged(True)
    End Sub

    ''' <summary>
    ''' Set by each Popup handler and read by every click handler.
    ''' </summary>
    Public mcContext As MultiChart
#Region "Info_"
    Private MeasurePanel As New Panel
    ''' <summary>
    ''' A hidden panel's Graphics lets text be measured without a visible control.
    ''' </summary>
    Private MeasureGrafics As Graphics = MeasurePanel.CreateGraphics()
    Public Function Info_MeasurePanelText(ByVal p As Object, ByVal t As String) As Size
        ' p is late-bound, so any object with a Font property can be passed.
        Return MeasureGrafics.MeasureString(t, p.Font).ToSize
    End Function
    Public pp() As Point
    Public Function Info_FFScaleYGridStep(ByVal p As Panel) As Integer
        ' The Y grid step is the height of one digit in the panel's font.
        Return Info_MeasurePanelText(p, "0").Height
    End Function
    Public Function Info_FFXPointCenter(ByVal FFWidth As Integer) As Integer
        ' Gives half the pixel width of one point, less one, using integer division. For example,
        ' 1000 pixels over 100 points gives 10 per point and (10 - 1) \ 2 = 4.
        Return ((FFWidth \ ExpRegPoints) - 1) \ 2
    End Function
    ''' <summary>
    ''' Ordered from densest to sparsest, so the first count that fits is the densest usable grid.
    ''' </summary>
    Public Info_XGridCounts() As Integer = {50, 40, 20, 10, 5, 4, 2}
    Public Function Info_NumberOfScaleXStepsToFit(ByVal WidthPoints As Integer, ByVal WidthDuration As Double, ByVal P As Panel) As Integer
        Dim i As Integer, XStep As Single, XGridCount As Integer, k As Integer
        For i = 0 To Info_XGridCounts.GetUpperBound(0)
            XGridCount = Info_XGridCounts(i)
            XStep = WidthPoints / XGridCount
            ' Checks every tick label, from last to first, against the step width plus 2 pixels of
            ' gap. The comparison treats XStep as pixels.
            For k = XGridCount - 1 To 0 Step -1
                ' The label shows the duration at the tick's rounded position. For example, with
                ' 500 points, 50 ticks and a step of 10, tick 3 reads 30/500 of WidthDuration.
                If XStep < (Info_MeasurePanelText(P, DoubleToFixLenString(WidthDuration * CInt(k * XStep) / WidthPoints)).Width + 2) Then
                    ' -2 marks a label that did not fit. If the loop ends normally, k ends at -1,
                    ' which is how the test below tells the two outcomes apart.
                    k = -2
                    Exit For
                End If
            Next k
            If k <> -2 Then Return XGridCount
        Next i
        ' If none of the counts fits, a single step spanning the whole width is returned.
        Return 1
    End Function
#End Region

    Public Sub MultiCharts_DestroyAllPages(ByVal tab As TabControl)
        Dim OldTbp As TabPage
        ' A copy of the pages: under Mono the collection itself shrinks as its pages are disposed.
        For Each OldTbp In New ArrayList(tab.TabPages)
            If OldTbp.Tag = MultiChartPage_Signature Then
                ' A page with no controls is disposed without any tree teardown.
                If OldTbp.Controls.Count <> 0 Then MultiChart_DestroyTree(OldTbp.Controls(0))
                OldTbp.Dispose()
            End If
        Next OldTbp
    End Sub
    Public Sub MultiChart_DestroyTree(ByVal mcRoot As MultiChart)
        ' Errors are skipped so that a failure in one branch does not stop the rest of the tree
        ' being destroyed.
        On Error Resume Next
        If mcRoot.mcType = MultiChart.MultiChartType.mcNode Then
            ' Both children, at Controls(2) and Controls(0), are destroyed before the node itself;
            ' index 1 holds the node's splitter.
            MultiChart_DestroyTree(mcRoot.Controls(2))
            MultiChart_DestroyTree(mcRoot.Controls(0))
        End If
        mcRoot.DestroySingle()
    End Sub
    Public Sub MultiCharts_ToFile(ByVal tab As TabControl)
        Dim i As Integer, j As Integer
        j = 0
        ' The pages are counted first because the header carries the count, and
        ' MultiCharts_FromFile uses it to know how many pages to read.
        For i = 0 To tab.TabPages.Count - 1
            If tab.TabPages(i).Tag = MultiChartPage_Signature Then j = j + 1
        Next i
        ' The labels and their order must match MultiCharts_FromFile exactly, since the reader
        ' consumes the same sequence.
        WRsys("MutliCharts Definition Section. MutliChart Pages:", j)
        WRsys("Response WindowState", fResponse.WindowState)
        WRsys("Response Width", fResponse.Width)
        WRsys("Response Height", fResponse.Height)
        For i = 0 To tab.TabPages.Count - 1
            If tab.TabPages(i).Tag = MultiChartPage_Signature Then
                MultiChartPage_ToFile(tab.TabPages(i))
            End If
        Next i
        WRsys("END of MutliCharts Definition Section", j)
    End Sub
    Public Sub MultiCharts_FromFile(ByVal tab As TabControl)
        Dim i As Integer, j As Integer
        RDsys("MutliCharts Definition Section. MutliChart Pages:", j)
        RDsys("Response WindowState", fResponse.WindowState)
        RDsys("Response Width", fResponse.Width)
        RDsys("Response Height", fResponse.Height)
        For i = 0 To j - 1
            MultiChartPage_FromFile(tab)
        Next i
        ' The end marker is read into j after the loop, so it no longer affects the page count.
        RDsys("END of MutliCharts Definition Section", j)
        ' With a single page that page is selected; otherwise the second page is.
        tab.SelectedIndex = IIf(tab.TabPages.Count = 1, 0, 1)
    End Sub
    Public Sub MultiChartPage_ToFile(ByVal tbp As TabPage)
        WRsys("MutliChart Page Definition Section", tbp.Text)
        MultiChart_TreeToFile(tbp.Controls(0))
        WRsys("END of MutliChart Page Definition Section", tbp.Text)
    End Sub
    Public Sub MultiChartPage_FromFile(ByVal tab As TabControl)
        Dim NewTbpName As String
        RDsys("MutliChart Page Definition Section", NewTbpName)
        MultiChartPage_Add(tab, NewTbpName)
        ' The tree is read into the page just added, which is the last one.
        MultiChart_TreeFromFile(tab.TabPages(tab.TabPages.Count - 1))
        RDsys("END of MutliChart Page Definition Section", NewTbpName)
    End Sub
    Public Sub MultiChart_TreeToFile(ByVal mcRoot As MultiChart)
        Dim i As Integer
        With mcRoot
            ' The first two fields are the markers that MultiChart_TreeFromFile checks with RD1,
            ' followed by type, name, dock and size in the order it reads them.
            WriteLine(1, "&&&", "MultiChart", .mcType, .mcName, .Dock, .Width, .Height)
            If .mcType = MultiChart.MultiChartType.mcUser Then
                WRArray("mcLCShowChannel", .mcLCShowChannel)
                WRArray("mcLCShowScale", .mcLCShowScale)
                WRArray("mcLCShowAsDots", .mcLCShowAsDots)
                If Not .mcLCDataGrid Is Nothing Then
                    ' If a grid is open, the stored column widths are first refreshed from it, so
                    ' any resizing by the user is saved. Otherwise the widths already held are
                    ' written unchanged.
                    For i = 0 To .mcLCTableColWidth.GetUpperBound(0)
                        .mcLCTableColWidth(i) = .mcLCDataGrid.TableStyles(0).GridColumnStyles(i).Width
                    Next i
                End If
                WRArray("mcLCTableColWidth", .mcLCTableColWidth)
                If Not .mcSyncDataGrid Is Nothing Then
                    For i = 0 To .mcSyncTableColWidth.GetUpperBound(0)
                        .mcSyncTableColWidth(i) = .mcSyncDataGrid.TableStyles(0).GridColumnStyles(i).Width
                    Next i
                End If
                WRArray("mcSyncTableColWidth", .mcSyncTableColWidth)
                ' The array mcLCUserLevelMax is stored under the label "mcLCUnitsPerVolt". The
                ' reader uses the same label, so the two must be changed together.
                WRArray("mcLCUnitsPerVolt", .mcLCUserLevelMax)
                WRArray("mcLCSignalPerPixel", .mcLCSignalPerPixel)
                ' These eleven values are read back one Input at a time in exactly this order.
                WriteLine(1, "&&&", .mcSyncShowScale, .mcSyncShowAsDots, .mcVFRegPresent, .mcVFRegX, .mcVFSyncPresent, .mcVFSyncX, .mcLCZeroPixelShift, .mcLCPixelsHeight, .mcSyncZeroPixelShift, .mcSyncPixelsHeight, .mcSyncSignalPerPixel)
                WRsys("mcViewMode", .mcViewMode)
            Else
                ' A node writes its first child, then its splitter, then its second child,
                ' matching the order MultiChart_TreeFromFile rebuilds them in.
                MultiChart_TreeToFile(mcRoot.Controls(0))
                WriteLine(1, "&&&", "Splitter", .mcSplitter.Dock, .mcSplitter.Width, .mcSplitter.Height)
                MultiChart_TreeToFile(mcRoot.Controls(2))
            End If
        End With
    End Sub
    Public Sub MultiChart_TreeFromFile(ByVal mcOwner As Control)
        RD1("&&&")
        RD1("MultiChart")
        Dim mc As MultiChart, mcNodeType As MultiChart.MultiChartType, mcNodeDockStyle As DockStyle, mcNodeName As String, mcSize As System.Drawing.Size, mcVM As MultiChartViewMode, Spl As Splitter
        Input(1, mcNodeType)
        Input(1, mcNodeName)
        Input(1, mcNodeDockStyle)
        Input(1, mcSize.Width)
        Input(1, mcSize.Height)
        ' The chart starts in mcEmpty mode. Its real view is applied only after all its settings
        ' have been read.
        mc = New MultiChart(mcOwner, mcNodeType, mcNodeDockStyle, mcSize, MultiChartViewMode.mcEmpty, False, mcNodeName)
        mcOwner.Controls.Add(mc)
        With mc
            If mcNodeType = MultiChart.MultiChartType.mcUser Then
                RDArray("mcLCShowChannel", .mcLCShowChannel)
                RDArray("mcLCShowScale", .mcLCShowScale)
                RDArray("mcLCShowAsDots", .mcLCShowAsDots)
                RDArray("mcLCTableColWidth", .mcLCTableColWidth)
                RDArray("mcSyncTableColWidth", .mcSyncTableColWidth)
                RDArray("mcLCUnitsPerVolt", .mcLCUserLevelMax)
                RDArray("mcLCSignalPerPixel", .mcLCSignalPerPixel)
                RD1("&&&")
                Input(1, .mcSyncShowScale)
                Input(1, .mcSyncShowAsDots)
                Input(1, .mcVFRegPresent)
                Input(1, .mcVFRegX)
                Input(1, .mcVFSyncPresent)
                Input(1, .mcVFSyncX)
                Input(1, .mcLCZeroPixelShift)
                Input(1, .mcLCPixelsHeight)
                Input(1, .mcSyncZeroPixelShift)
                Input(1, .mcSyncPixelsHeight)
                Input(1, .mcSyncSignalPerPixel)
                RDsys("mcViewMode", mcVM)
                ' The view is switched last, so the new view is built with the loaded channel,
                ' scale and column settings.
                .ViewMode_Switch(mcVM, False)
            Else
                ' The first child is read and added before the splitter, so the splitter lands at
                ' index 1 and the second child at index 2. MultiChart_DestroyTree and
                ' MultiChart_TreeToFile both rely on these indices.
                MultiChart_TreeFromFile(mc)
                mc.mcSplitter = New Splitter
                RD1("&&&")
                RD1("Splitter")
                Spl = mc.mcSplitter
                ' Input takes its argument ByRef, and VB writes the value back into the splitter
                ' property after the call.
                Input(1, Spl.Dock)
                Input(1, Spl.Width)
                Input(1, Spl.Height)
                mc.Controls.Add(mc.mcSplitter)
                MultiChart_TreeFromFile(mc)
            End If
        End With
    End Sub
End Module
