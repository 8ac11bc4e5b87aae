''' <summary>
''' Builds a tree of chart panels. Node instances hold two child charts and a splitter, while user
''' instances show registration or sync-period results as curves, tables or frequency text.
''' AddBlankToTree splits a chart into a node with a new sibling, RemoveFromTree folds the node
''' back, and MessageToAll walks the tree to reach every user chart. Each user chart subscribes to
''' shared channel, result, frequency and ViewFinder_Action events. ViewMode_Switch creates and lays
''' out the controls for a view, and the paint handlers draw from scale fields that
''' MultiChart_AcceptLCData and MultiChart_ControlsArrange keep in step with the pixel height of
''' mcFF. Tables are filled lazily into shared DataTables, with shared fields recording how far each
''' table was filled.
''' </summary>
Public Class MultiChart
    Inherits Panel

#Region "------- Supporting Constants, Events & Declarations -------"
    ''' <summary>
    ''' mcNode instances only hold two child charts and a splitter and get no UI; mcUser instances
    ''' build the bar, views and event subscriptions in the constructor.
    ''' </summary>
    Public Enum MultiChartType
        mcNode
        mcUser
    End Enum
    ''' <summary>
    ''' vfNewPoint moves the position without changing visibility, vfAllSet moves it and makes it
    ''' visible, and vfAllRemove hides it outside grid views (see ViewFinder_Action_Handler).
    ''' </summary>
    Public Enum VF_Action
        vfNewPoint
        vfAllSet
        vfAllRemove
    End Enum
    ''' <summary>
    ''' Selects which position a ViewFinder_Action message changes: mcVFRegX for registration views
    ''' or mcVFSyncX for sync-period views.
    ''' </summary>
    Public Enum VF_Type
        vfRegistration
        vfSyncPeriods
    End Enum
    ''' <summary>
    ''' The message numbers MessageToAll handles.
    ''' </summary>
    Public Enum WMessages
        chReset = 0
        chSaveScales = 1
    End Enum
    Public Enum MultiChartFrequencySource
        mcNone      ' Don't show frequency info for Stat chart
        mcResults   ' Data from given result (Load, ppSelected)
        mcDetectors ' Data from Frequency Detectors
    End Enum

    ''' <summary>
    ''' Sample text measured to size each Y scale panel, so the widest number label fits.
    ''' </summary>
    Public Const Info_NumberMaxMask As String = "-0,00E-0"
    ''' <summary>
    ''' Appended to cell text and column headers so values do not touch the right grid line.
    ''' </summary>
    Public Const GridCellRightBlanks As String = " "
    ''' <summary>
    ''' Shared, so one RaiseEvent reaches every subscribed user chart; each chart clamps the X and
    ''' updates its own view in ViewFinder_Action_Handler.
    ''' </summary>
    Public Shared Event ViewFinder_Action(ByVal Action As VF_Action, ByVal NewX As Integer, ByVal vfType As VF_Type)
    ''' <summary>
    ''' LastpReg and LastpRegNextPoint record which result was last written to the shared
    ''' registration table and how many rows it filled; MultiChart_FillRegistrationTable uses them
    ''' to write only new rows, and setting LastpReg to Nothing forces a refill from row 0.
    ''' </summary>
    Private Shared LastpReg As Experiment_Result = Nothing
    ''' <summary>
    ''' Same fill record as LastpReg, for the sync-period table and MultiChart_FillSyncPeriodsTable.
    ''' </summary>
    Private Shared LastpSync As Experiment_Result = Nothing
    Private Shared LastpRegNextPoint As Integer = 0
    Private Shared LastpSyncNextPoint As Integer = 0
    ''' <summary>
    ''' Shared drawing objects reused by every paint handler. Their Color, DashStyle or Alignment is
    ''' changed before use, so each handler must set the properties it relies on instead of assuming
    ''' a previous value.
    ''' </summary>
    Private Shared sBrushBlack As New SolidBrush(Color.Black)
    Private Shared sBrushAnyColor As New SolidBrush(Color.Black)
    Private Shared sFormat As New StringFormat
    Private Shared dPenBlack As New Pen(Color.Black)
    Private Shared dPenDarkGray As New Pen(Color.DarkGray)
    Private Shared dPenLightGray As New Pen(Color.LightGray)
    Private Shared dPenAnyColor As New Pen(Color.Black, 1.0)
#End Region
#Region "------- Main Public Declarations -------"
    ''' <summary>
    ''' The parent in the tree; AddBlankToTree and RemoveFromTree reassign it when this chart moves
    ''' into or out of a node.
    ''' </summary>
    Public mcOwner As Control
    Dim pnlBar As Panel
    ''' <summary>
    ''' Set only on node instances (by AddBlankToTree); because the field is WithEvents, assigning
    ''' it wires mcSplitter_SplitterMoving for that node.
    ''' </summary>
    Public WithEvents mcSplitter As Splitter
    Private WithEvents btnM As Button
    Private WithEvents btnC As Button
    Private WithEvents btnS As Button
    Private WithEvents btnD As Button
    Private WithEvents mcText As TextBox
    ''' <summary>
    ''' Chart-view panels: mcFF holds the curves, mcGridX the time ticks below it, mcGridY the grid
    ''' lines left of it, and mcSyncScaleY the value labels for the sync chart. They are created on
    ''' demand by ViewMode_ControlsCreateIfNotPresent, so they stay Nothing until a chart view is
    ''' first shown.
    ''' </summary>
    Public WithEvents mcSyncScaleY As PanelDblBuf
    Public WithEvents mcGridX As PanelDblBuf
    Public WithEvents mcGridY As PanelDblBuf
    Public WithEvents mcFF As PanelDblBuf
    ''' <summary>
    ''' Created on first switch to the matching grid view and bound to a shared DataTable by
    ''' ViewMode_PrepareDataGrid.
    ''' </summary>
    Public WithEvents mcLCDataGrid As DataGrid
    Public WithEvents mcSyncDataGrid As DataGrid
    Public mcName As String = ""
    Public mcType As MultiChartType
    ''' <summary>
    ''' mcEmpty until ViewMode_Switch runs; nearly every handler branches on this value.
    ''' </summary>
    Public mcViewMode As MultiChartViewMode = MultiChartViewMode.mcEmpty
    ' Logical Channel Data
    Public mcLCShowChannel(LastChannel) As Boolean
    ''' <summary>
    ''' Per-channel scale visibility; MultiChart_ControlsArrange places a scale panel only where
    ''' this is True.
    ''' </summary>
    Public mcLCShowScale(LastChannel) As Boolean
    Public mcLCShowAsDots(LastChannel) As Boolean         ' True - show data as dots, False - show data as curve
    ''' <summary>
    ''' Index 0 is the time column and index i+1 the column of channel i, matching the grid column
    ''' order built in ViewMode_PrepareDataGrid.
    ''' </summary>
    Public mcLCTableColWidth(10) As Integer     ' Width of data column in the table
    ''' <summary>
    ''' Whether the registration position marker is shown in this chart; mcVFRegX is the point
    ''' index, clamped to 0..ExpRegPoints-1 by ViewFinder_Action_Handler.
    ''' </summary>
    Public mcVFRegPresent As Boolean = False
    Public mcVFRegX As Integer
    ''' <summary>
    ''' Cached copy of each channel's UserLevelMax. MultiChart_AcceptLCData recomputes
    ''' mcLCSignalPerPixel only when the cache differs, so writing 0 here forces a rescale on the
    ''' next accept.
    ''' </summary>
    Public mcLCUserLevelMax(LastChannel) As Double        ' Vertical scale settings
    ''' <summary>
    ''' Pixels by which the zero line is moved up from the vertical centre of mcFF; the zero row is
    ''' mcLCPixelsHeight \ 2 - mcLCZeroPixelShift.
    ''' </summary>
    Public mcLCZeroPixelShift As Double = 0
    ''' <summary>
    ''' Client height of mcFF that the current scale factors were computed for;
    ''' MultiChart_ControlsArrange rescales against it and then updates it.
    ''' </summary>
    Public mcLCPixelsHeight As Integer = 201
    ''' <summary>
    ''' Signal units per pixel for each channel; a value v is drawn v / mcLCSignalPerPixel pixels
    ''' above the zero row.
    ''' </summary>
    Public mcLCSignalPerPixel(LastChannel) As Double
    Public mcLCColor(LastChannel) As Color
    Public mcLCUserUnit(LastChannel) As String            ' For every channel
    Public mcLCScaleXUnit As String = "ms"         ' the only scale_unit for all channels
    ''' <summary>
    ''' One scale panel per channel, all sharing the mouse and paint handlers added in
    ''' ViewMode_ControlsCreateIfNotPresent.
    ''' </summary>
    Public mcLCScaleY(LastChannel) As PanelDblBuf
    ' Sync Periods Data
    Public mcSyncShowScale As Boolean = True
    Public mcSyncShowAsDots As Boolean = False
    ''' <summary>
    ''' Widths of the time, start-shift and period columns, measured from sample text in
    ''' MultiChart_UserInterfaceCreate.
    ''' </summary>
    Public mcSyncTableColWidth(2) As Integer    ' Width of first and last column in the table
    Public mcVFSyncPresent As Boolean = False
    Public mcVFSyncX As Integer = 0
    Public mcSyncZeroPixelShift As Double = -192    ' Draw sign period info below the given pixel
    ''' <summary>
    ''' With 385 pixels and a shift of -192 the zero row is 192 + 192 = 384, the bottom row, so
    ''' periods are drawn upwards from the bottom edge.
    ''' </summary>
    Public mcSyncPixelsHeight As Integer = 385
    Public mcSyncSignalPerPixel As Double = 1.06100795755968  ' Milliseconds per 1 pixel
    Public mcSyncColor As Color = Color.Black
    Public mcSyncUserUnit As String = "ms"         ' Shown in the table and on scale
    Public mcSyncScaleXUnit As String = "" ' "Since last Reg. Start" column uses ms, but mcSyncScaleMicroseconds for Y axes
    ' Current data, shown at the moment
    Public mcpReg As Experiment_Result = Nothing    ' last selected result in cmbReg
    Public mcpSync As Experiment_Result = Nothing   ' last selected result in cmbSync
    ''' <summary>
    ''' mcResults is set only when mcpReg is not Nothing (see MultiChart_ResultSelected_Handler), so
    ''' the stat paint can read mcpReg.Frequency in that case.
    ''' </summary>
    Private mcFrequencySource As MultiChartFrequencySource = MultiChartFrequencySource.mcNone
    ''' <summary>
    ''' Drag state: the panel that received the mouse-down and the last cursor position, used by the
    ''' MouseMove handlers to compute deltas; Nothing means no drag is in progress.
    ''' </summary>
    Private mcMouse_LastX As Integer
    Private mcMouse_LastY As Integer
    Private mcMouse_Sender As PanelDblBuf = Nothing
#End Region

#Region "------- Constructor/Destructor -------"
    ''' <summary>
    ''' Adds the chart to its owner first, then, for user charts only, builds the bar before
    ''' switching views, because ViewMode_Switch uses pnlBar, mcText and the buttons. Node charts
    ''' get no UI and no event subscriptions.
    ''' </summary>
    Public Sub New( _
        ByVal NewOwner As Control, _
        ByVal NewType As MultiChartType, _
        ByVal NewDock As DockStyle, _
        ByVal NewSize As Size, _
        ByVal NewViewMode As MultiChartViewMode, _
        ByVal ForceChannelsAutoOn As Boolean, _
        Optional ByVal NewName As String = "")

        mcOwner = NewOwner
        mcType = NewType
        Me.Size = NewSize
        Me.Dock = NewDock
        mcName = NewName
        mcOwner.Controls.Add(Me)
        ' WinForms docks controls from the highest child index down, so a Fill control must sit at
        ' index 0 to take only the space left by the other docked controls.
        If (Me.Dock = DockStyle.Fill) Then mcOwner.Controls.SetChildIndex(Me, 0)

        If (mcType = MultiChartType.mcUser) Then
            ' Double buffering with all painting in WM_PAINT avoids flicker when the stat view
            ' redraws its text.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
            UpdateStyles()
            MultiChart_UserInterfaceCreate()
            If (NewViewMode <> MultiChartViewMode.mcEmpty) Then ViewMode_Switch(NewViewMode, ForceChannelsAutoOn)
            ' These shared and global events hold a delegate to this instance, which is why
            ' DestroySingle removes each of them before disposal.
            AddHandler Channel_Changed, AddressOf MultiChart_LCDataChanged_Handler
            AddHandler Result_Selected, AddressOf MultiChart_ResultSelected_Handler
            AddHandler FrequencyDetector.FrequencyChanged, AddressOf MultiCharts_FrequencyChanged_Handler
            AddHandler ViewFinder_Action, AddressOf ViewFinder_Action_Handler
        End If
    End Sub
    ''' <summary>
    ''' Replaces this chart in its owner by a new node that keeps this chart (docked Fill), a
    ''' splitter and a new user chart, and returns that new chart. The node takes over this chart's
    ''' dock and size, and the new chart and the splitter both use NewDock.
    ''' </summary>
    Public Function AddBlankToTree( _
        ByVal NewDock As DockStyle, _
        ByVal NewSize As Size, _
        ByVal NewViewMode As MultiChartViewMode, _
        ByVal ForceChannelsAutoOn As Boolean, _
        Optional ByVal NewName As String = "") As MultiChart
        Dim NewControl As MultiChart
        ' Since all highest LevelS have NewDock=DockStyle.Fill, NewDock value relates to this.Dock, NOT to NewControl.Dock
        mcOwner.Controls.Remove(Me)
        ' The node is built with this chart's current Dock and Size so it occupies exactly the
        ' place this chart had.
        NewControl = New MultiChart(mcOwner, MultiChartType.mcNode, Me.Dock, Me.Size, MultiChartViewMode.mcEmpty, False)
        Me.Dock = DockStyle.Fill
        Me.Size = NewSize
        mcOwner = NewControl
        ' Child order in the node becomes 0 = this chart, 1 = splitter, 2 = the new chart (added
        ' by its constructor); MessageToAll and mcSplitter_SplitterMoving rely on indices 0 and 2.
        NewControl.Controls.Add(Me)
        NewControl.mcSplitter = New Splitter
        NewControl.mcSplitter.Dock = NewDock
        NewControl.Controls.Add(NewControl.mcSplitter)
        Return New MultiChart(NewControl, MultiChartType.mcUser, NewDock, NewSize, NewViewMode, ForceChannelsAutoOn, NewName)
    End Function
    ''' <summary>
    ''' Only a user chart inside a node can be removed: its sibling chart takes the node's place,
    ''' dock and size in the node's owner, then the splitter, the node and this chart are disposed.
    ''' </summary>
    Public Sub RemoveFromTree()
        ' Removes this control from Tree and disposes it completely
        Dim NewControl As Control
        If (Me.mcType = MultiChartType.mcUser AndAlso TypeOf Me.mcOwner Is MultiChart) Then
            mcOwner.Controls.Remove(Me)
            With (CType(mcOwner, MultiChart))
                ' No more splitters, just copy what was left to the Node's owner
                For Each NewControl In .Controls
                    If TypeOf NewControl Is MultiChart Then Exit For
                Next
                CType(NewControl, MultiChart).mcOwner = .mcOwner
                NewControl.Dock = .Dock
                NewControl.Size = .Size
                .mcOwner.Controls.Remove(CType(mcOwner, MultiChart))
                .mcOwner.Controls.Add(NewControl)
                ' Same index-0 rule for a Fill control as in the constructor, so the sibling takes
                ' the remaining space.
                If (NewControl.Dock = DockStyle.Fill) Then .mcOwner.Controls.SetChildIndex(NewControl, 0)
                CType(mcOwner, MultiChart).mcSplitter.Dispose()
                CType(mcOwner, MultiChart).Dispose()
                DestroySingle()
            End With
        Else
            MsgBox("Must not happen: Multichart.RemoveFromTree called for Node or Root Element", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
        End If
    End Sub
    ''' <summary>
    ''' Node charts have no subscriptions, so only user charts unsubscribe before Dispose.
    ''' </summary>
    Public Sub DestroySingle()
        ' Deletes all event handlers and disposes this object
        If mcType = MultiChartType.mcUser Then

            RemoveHandler Channel_Changed, AddressOf MultiChart_LCDataChanged_Handler
            RemoveHandler Result_Selected, AddressOf MultiChart_ResultSelected_Handler
            RemoveHandler FrequencyDetector.FrequencyChanged, AddressOf MultiCharts_FrequencyChanged_Handler
            RemoveHandler ViewFinder_Action, AddressOf ViewFinder_Action_Handler
            ' Scale panels exist only after the LC chart view was shown once; index 0 being set
            ' means the whole array was created together.
            If (Not Me.mcLCScaleY(0) Is Nothing) Then
                For ch As Integer = 0 To Me.mcLCScaleY.GetUpperBound(0)
                    ' The LC scales were wired to mcSyncScaleY_Paint when created, so the same
                    ' method is removed here.
                    RemoveHandler mcLCScaleY(ch).Paint, AddressOf mcSyncScaleY_Paint
                    RemoveHandler mcLCScaleY(ch).MouseDown, AddressOf mcGridY_MouseDown
                    RemoveHandler mcLCScaleY(ch).MouseMove, AddressOf mcGridY_MouseMove
                    RemoveHandler mcLCScaleY(ch).MouseUp, AddressOf mcGridY_MouseUp
                Next
            End If
            If (Not Me.mcSyncScaleY Is Nothing) Then
                RemoveHandler mcSyncScaleY.MouseDown, AddressOf mcGridY_MouseDown
                RemoveHandler mcSyncScaleY.MouseMove, AddressOf mcGridY_MouseMove
                RemoveHandler mcSyncScaleY.MouseUp, AddressOf mcGridY_MouseUp
            End If
        End If
        Me.Dispose()
    End Sub

#End Region
#Region "------- 'Multy-Cast' methods -------"
    ''' <summary>
    ''' Recursive broadcast: a node forwards to its children at indices 0 and 2 (index 1 is the
    ''' splitter), and a user chart applies the message itself.
    ''' </summary>
    Public Sub MessageToAll(ByVal mesNumber As Integer)
        If (Me.mcType = MultiChartType.mcNode) Then
            CType(Me.Controls(0), MultiChart).MessageToAll(mesNumber)
            CType(Me.Controls(2), MultiChart).MessageToAll(mesNumber)
        Else  ' process message
            Select Case mesNumber
                Case WMessages.chReset  ' restore Y0 to half of the screen
                    If (Me.mcViewMode = MultiChartViewMode.mcLCChart) Then
                        mcLCZeroPixelShift = 0
                    ElseIf Me.mcViewMode = MultiChartViewMode.mcSyncChart Then
                        ' Puts the zero row at the bottom: with height 385, -(385 \ 2) = -192
                        ' gives zero row 192 + 192 = 384.
                        mcSyncZeroPixelShift = -(Me.mcSyncPixelsHeight \ 2)
                    End If
                Case WMessages.chSaveScales  ' shows this chart "back in bounds"
                    ' Clearing the cache makes the next MultiChart_AcceptLCData rescale every
                    ' channel whose UserLevelMax is non-zero; nothing is repainted here.
                    For i As Integer = 0 To mcLCUserLevelMax.GetUpperBound(0)
                        mcLCUserLevelMax(i) = 0
                    Next
                Case Else
            End Select
        End If
    End Sub
#End Region
#Region "------- Main Event Handlers --------"

    ''' <summary>
    ''' Builds the top bar. The buttons are docked Left and laid out from the last added control, so
    ''' they appear as M, C, S, D from the left with the name box filling the rest.
    ''' </summary>
    Private Sub MultiChart_UserInterfaceCreate()
        Me.BorderStyle = BorderStyle.Fixed3D
        ' create Bar
        pnlBar = New Panel
        pnlBar.Height = 20
        pnlBar.Dock = DockStyle.Top
        btnM = MultiChart_GetCustomizedButton("M")
        btnC = MultiChart_GetCustomizedButton("C")
        btnS = MultiChart_GetCustomizedButton("S")
        btnD = MultiChart_GetCustomizedButton("D")
        mcText = New TextBox
        If (mcName <> "") Then mcText.Text = mcName ' otherwise OnTextChanged event sets mcName=""
        mcText.TextAlign = HorizontalAlignment.Left
        mcText.MaxLength = 100
        mcText.Height = btnM.Height
        mcText.BorderStyle = BorderStyle.Fixed3D
        mcText.Dock = DockStyle.Fill
        mcText.ContextMenu = mdlMultiChart.cmnMultiChart
        pnlBar.Controls.AddRange(New Control() {mcText, btnD, btnS, btnC, btnM})
        pnlBar.Controls(0).TabIndex = 9
        pnlBar.Controls(1).TabIndex = 8
        pnlBar.Controls(2).TabIndex = 7
        pnlBar.Controls(3).TabIndex = 6
        Me.Controls.Add(pnlBar)
        ' calculate mcLCTableColWidth()
        mcLCTableColWidth(0) = mdlMultiChart.Info_MeasurePanelText(pnlBar, "-0,00E-000" & mcLCScaleXUnit).Width
        ' calculate mcSyncTableColWidth()
        mcSyncTableColWidth(0) = mdlMultiChart.Info_MeasurePanelText(pnlBar, "22/22/2992   22:22:22  AM").Width
        mcSyncTableColWidth(1) = mdlMultiChart.Info_MeasurePanelText(pnlBar, "000000000 000 00000mks").Width
        mcSyncTableColWidth(2) = mdlMultiChart.Info_MeasurePanelText(pnlBar, "-0,00E-000" & mcSyncUserUnit).Width
    End Sub
    ''' <summary>
    ''' Shared factory for the small bar buttons; text sits at the bottom left of a 20 by 18 button.
    ''' </summary>
    Private Shared Function MultiChart_GetCustomizedButton(ByVal btnText As String) As Button
        Dim btn As New Button
        btn.Text = btnText
        btn.Size = New Size(20, 18)
        btn.Dock = DockStyle.Left
        btn.TextAlign = ContentAlignment.BottomLeft
        Return btn
    End Function
    ''' <summary>
    ''' Detector updates switch a stat view to detector frequencies and repaint it; other views
    ''' ignore them.
    ''' </summary>
    Private Sub MultiCharts_FrequencyChanged_Handler()
        If mcViewMode = MultiChartViewMode.mcStat Then
            mcFrequencySource = MultiChartFrequencySource.mcDetectors
            LockedTrace("MultiCharts_FrequencyChanged_Handler(): in mcStat", swTraceType.ShowInLoop)
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' LCIndex -1 means every channel (see MultiChart_AcceptLCData); the layout is refreshed
    ''' because visibility or scale may have changed.
    ''' </summary>
    Private Sub MultiChart_LCDataChanged_Handler(ByVal LCIndex As Integer)
        MultiChart_AcceptLCData(LCIndex)
        MultiChart_ControlsArrange(True)
    End Sub

    ''' <summary>
    ''' Copies a channel's scale, colour and unit into this chart. The scale is recomputed only when
    ''' the cached UserLevelMax differs, and it is chosen so the level fits the pixels available on
    ''' the relevant side of the zero row, rounded down to whole grid steps.
    ''' </summary>
    Private Sub MultiChart_AcceptLCData(ByVal LCIndex As Integer)
        If LCIndex = -1 Then
            ' Recursion with a real index handles each channel in turn.
            For ch As Integer = 0 To LastChannel
                MultiChart_AcceptLCData(ch)
            Next
        Else
            ' Accept data for LCIndex
            Dim NewZeroScale As Integer
            Dim NewLevelAbsPerPixel As Double
            Dim NewLevelAbsFromTop As Double
            Dim NewLevelAbsFromBottom As Double
            Dim objViewSize As Size
            If mcLCUserLevelMax(LCIndex) <> Main.LC(LCIndex).Data.UserLevelMax Then
                ' Grid step in pixels; the available height is rounded down to a multiple of it so
                ' the labelled grid lines land on round values.
                NewZeroScale = mdlMultiChart.Info_FFScaleYGridStep(pnlBar)
                If mcLCZeroPixelShift = 0 Then
                    ' Centred zero: the larger of |max| and |min| fits in half the height. Example
                    ' with height 201 and step 20: 201 \ 2 = 100, rounded to 100 pixels; max 5,
                    ' min -3 gives 5 / 100 = 0.05 per pixel.
                    NewLevelAbsPerPixel = Math.Max(Math.Abs(Main.LC(LCIndex).Data.UserLevelMax), Math.Abs(Main.LC(LCIndex).Data.UserLevelMin))
                    mcLCSignalPerPixel(LCIndex) = NewLevelAbsPerPixel / (((mcLCPixelsHeight \ 2) \ NewZeroScale) * NewZeroScale)
                Else
                    ' Otherwise round to the possible pixel (parts of pixel are not allowed)
                    If mcLCZeroPixelShift < 0 Then
                        ' A negative shift moves the zero row down, leaving more room above, so
                        ' the maximum (or the minimum when the maximum is 0) is fitted above it.
                        ' Example: height 201, shift -100, step 20 gives 200 pixels; max 10 gives
                        ' 0.05 per pixel.
                        NewLevelAbsFromTop = Math.Abs(IIf(Main.LC(LCIndex).Data.UserLevelMax <> 0, Main.LC(LCIndex).Data.UserLevelMax, Main.LC(LCIndex).Data.UserLevelMin))
                        mcLCSignalPerPixel(LCIndex) = NewLevelAbsFromTop / (((mcLCPixelsHeight \ 2 - mcLCZeroPixelShift) \ NewZeroScale) * NewZeroScale)
                    Else
                        ' A positive shift moves the zero row up, so the minimum (or the maximum
                        ' when the minimum is 0) is fitted into the larger space below it, 100 +
                        ' shift pixels rounded to the step.
                        NewLevelAbsFromBottom = Math.Abs(IIf(Main.LC(LCIndex).Data.UserLevelMin <> 0, Main.LC(LCIndex).Data.UserLevelMin, Main.LC(LCIndex).Data.UserLevelMax))
                        mcLCSignalPerPixel(LCIndex) = NewLevelAbsFromBottom / (((mcLCPixelsHeight \ 2 + mcLCZeroPixelShift) \ NewZeroScale) * NewZeroScale)
                    End If
                End If
                ' The cache is updated only after the scale is computed, so the same level does
                ' not trigger a rescale again.
                mcLCUserLevelMax(LCIndex) = Main.LC(LCIndex).Data.UserLevelMax
            End If
            mcLCColor(LCIndex) = Main.LC(LCIndex).Data.ChartColor
            Select Case mcViewMode
                Case MultiChartViewMode.mcLCDataGrid
                    objViewSize = mdlMultiChart.Info_MeasurePanelText(mcLCDataGrid, "-0,00E-000" & Main.LC(LCIndex).UserUnit)
                    ' calculate column width
                    Dim ColumnWidth As Integer = objViewSize.Width
                    ' A non-zero grid width means the column is shown and may have been resized by
                    ' the user, so that width is kept as the remembered width.
                    If mcLCDataGrid.TableStyles(0).GridColumnStyles(LCIndex + 1).Width <> 0 Then
                        mcLCTableColWidth(LCIndex + 1) = mcLCDataGrid.TableStyles(0).GridColumnStyles(LCIndex + 1).Width
                    End If
                    ' The remembered width only grows: it is widened when the new unit text does
                    ' not fit, and the grid column is changed only if the channel is shown.
                    If mcLCTableColWidth(LCIndex + 1) < ColumnWidth Then
                        mcLCTableColWidth(LCIndex + 1) = ColumnWidth
                        If mcLCShowChannel(LCIndex) Then mcLCDataGrid.TableStyles(0).GridColumnStyles(LCIndex + 1).Width = ColumnWidth
                    End If
                    ' Cells carry the unit as text, so a unit change with a result on screen needs
                    ' a full refill; clearing LastpReg makes the fill start from the first row.
                    If mcLCUserUnit(LCIndex) <> Main.LC(LCIndex).Data.UserUnit AndAlso Not Me.mcpReg Is Nothing Then
                        mcLCUserUnit(LCIndex) = Main.LC(LCIndex).Data.UserUnit
                        LastpReg = Nothing
                        MultiChart_FillRegistrationTable(Me)
                    End If
            End Select
            ' Records the unit in every view, so a later grid switch compares against the current
            ' unit.
            mcLCUserUnit(LCIndex) = Main.LC(LCIndex).Data.UserUnit
        End If
    End Sub
    ''' <summary>
    ''' Stores the selected result only in views of the matching result type and repaints what shows
    ''' it; charts in other views keep their previous mcpReg or mcpSync.
    ''' </summary>
    Private Sub MultiChart_ResultSelected_Handler(ByVal pResult As Experiment_Result, ByVal rType As Experiment_Result.Res_Type)
        If rType = Experiment_Result.Res_Type.ADC_Results Then
            Select Case mcViewMode
                Case MultiChartViewMode.mcLCChart
                    Me.mcpReg = pResult
                    Me.mcFF.Invalidate()
                    Me.mcGridX.Invalidate()
                Case MultiChartViewMode.mcLCDataGrid
                    Me.mcpReg = pResult
                    Me.mcLCDataGrid.Invalidate()
                Case MultiChartViewMode.mcStat
                    Me.mcpReg = pResult
                    ' The stat view takes frequencies from the result when one is selected and
                    ' shows none otherwise.
                    Me.mcFrequencySource = IIf(mcpReg Is Nothing, MultiChartFrequencySource.mcNone, MultiChartFrequencySource.mcResults)
                    Me.Invalidate()
            End Select
        ElseIf rType = Experiment_Result.Res_Type.Sync_Results Then
            Select Case mcViewMode
                Case MultiChartViewMode.mcSyncChart
                    Me.mcpSync = pResult
                    Me.mcFF.Invalidate()
                    Me.mcGridX.Invalidate()
                Case MultiChartViewMode.mcSyncDataGrid
                    Me.mcpSync = pResult
                    Me.mcSyncDataGrid.Invalidate()
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Hides the controls of the old view, creates and arranges those of the new one, refreshes
    ''' channel data and loads the result currently selected in fResponse. On the first call
    ''' mcViewMode is mcEmpty, which no Case in ViewMode_ControlsSetVisible matches, so nothing is
    ''' hidden.
    ''' </summary>
    Public Sub ViewMode_Switch(ByVal NewView As MultiChartViewMode, ByVal ForceChannelsAutoOn As Boolean)
        ' By design this handler may process ONLY non-RT views
        ViewMode_ControlsSetVisible(mcViewMode, False)
        mcViewMode = NewView
        ' mcViewMode must be set before this call, because ViewMode_PrepareDataGrid picks its
        ' table and columns from it.
        ViewMode_ControlsCreateIfNotPresent(mcViewMode)
        ' Select mcLCShowChannel, mcSyncShowScale
        If ForceChannelsAutoOn Then mcSyncShowScale = True
        For ch As Integer = 0 To LastChannel
            ' With ForceChannelsAutoOn, a channel is switched on when its name differs from the
            ' default name for its type and number; no channel is switched off here.
            If ForceChannelsAutoOn AndAlso Main.LC(ch).Name <> mdlLogicalChannel.Default_LCName_v11(Main.LC(ch).Data.Type, Main.LC(ch).Data.Number) Then mcLCShowChannel(ch) = True
        Next
        ' Set LagicalChannel Scales and Colors
        MultiChart_AcceptLCData(-1) ' -1 = "All"
        MultiChart_ControlsArrange(False)
        If Me.mcName = "" Then
            mcText.Text = mdlMultiChart.sMultiChartViewMode(Me.mcViewMode)
            ' Setting mcText.Text raises TextChanged, which copies the text into mcName; resetting
            ' it keeps the chart unnamed so the next view switch relabels it again.
            Me.mcName = ""
        End If
        ViewMode_ControlsSetVisible(mcViewMode, True)
        ' Dot and scale buttons apply only to chart views; the channel button applies to the views
        ' that show per-channel data.
        btnD.Visible = mcViewMode = MultiChartViewMode.mcLCChart Or mcViewMode = MultiChartViewMode.mcSyncChart
        btnS.Visible = mcViewMode = MultiChartViewMode.mcLCChart Or mcViewMode = MultiChartViewMode.mcSyncChart
        btnC.Visible = mcViewMode = MultiChartViewMode.mcLCChart Or mcViewMode = MultiChartViewMode.mcLCDataGrid Or mcViewMode = MultiChartViewMode.mcStat
        If mcViewMode = MultiChartViewMode.mcLCChart Or mcViewMode = MultiChartViewMode.mcLCDataGrid Or mcViewMode = MultiChartViewMode.mcStat Then
            ' Pulls the current selection through the same handler used for Result_Selected, so
            ' the new view shows data without waiting for a new selection.
            MultiChart_ResultSelected_Handler(CType(fResponse.cmbReg.SelectedItem, Experiment_Result), Experiment_Result.Res_Type.ADC_Results)
        ElseIf mcViewMode = MultiChartViewMode.mcSyncChart Or mcViewMode = MultiChartViewMode.mcSyncDataGrid Then
            MultiChart_ResultSelected_Handler(CType(fResponse.cmbSync.SelectedItem, Experiment_Result), Experiment_Result.Res_Type.Sync_Results)
        End If
        If mcViewMode = MultiChartViewMode.mcLCDataGrid Then
            ' In a grid view the position is marked present; setting CurrentCell can raise when
            ' the grid has fewer rows than the position, and the error is ignored so the switch
            ' still completes.
            Me.mcVFRegPresent = True
            On Error Resume Next
            Me.mcLCDataGrid.CurrentCell = New DataGridCell(mcVFRegX, 0)
            On Error GoTo 0
        ElseIf mcViewMode = MultiChartViewMode.mcSyncDataGrid Then
            Me.mcVFSyncPresent = True
            On Error Resume Next
            Me.mcSyncDataGrid.CurrentCell = New DataGridCell(mcVFSyncX, 0)
            On Error GoTo 0
        End If
    End Sub
    ''' <summary>
    ''' Creates, once, the controls a view needs and leaves existing ones untouched. The two chart
    ''' views share mcFF, mcGridX and mcGridY, which are created when either view's scales are
    ''' missing.
    ''' </summary>
    Public Sub ViewMode_ControlsCreateIfNotPresent(ByVal ViewMode As MultiChartViewMode)
        ' Forces All (as needed) controls to be created
        Dim ch As Integer
        Select Case ViewMode
            Case MultiChartViewMode.mcLCChart, MultiChartViewMode.mcSyncChart ' DO NOT MOVE any control creation code
                ' Creation of mcLCScaleY, mcSyncScaleY
                If (Me.mcLCScaleY(0) Is Nothing OrElse Me.mcSyncScaleY Is Nothing) Then
                    If Me.mcFF Is Nothing Then
                        Me.mcFF = New PanelDblBuf
                        Me.Controls.Add(Me.mcFF)
                        Me.mcFF.BorderStyle = BorderStyle.Fixed3D
                        Me.mcFF.BackColor = Color.White
                        Me.mcFF.ClientSize = New Size(201, 10)
                    End If
                    If Me.mcGridX Is Nothing Then
                        Me.mcGridX = New PanelDblBuf
                        Me.Controls.Add(Me.mcGridX)
                        Me.mcGridX.BorderStyle = BorderStyle.None
                        ' The tick strip is one and a half text lines high: ticks take the top
                        ' third and labels start a quarter down.
                        Me.mcGridX.Height = mdlMultiChart.Info_MeasurePanelText(Me.mcFF, "0").Height * 3 \ 2
                    End If
                    If Me.mcGridY Is Nothing Then
                        Me.mcGridY = New PanelDblBuf
                        Me.Controls.Add(Me.mcGridY)
                        Me.mcGridY.BorderStyle = BorderStyle.None
                        Me.mcGridY.Width = 10
                    End If
                End If
                If ViewMode = MultiChartViewMode.mcLCChart Then
                    If Me.mcLCScaleY(0) Is Nothing Then
                        ' All channel scales are created together, so testing index 0 is enough on
                        ' later calls.
                        For ch = 0 To Me.mcLCScaleY.GetUpperBound(0)
                            Me.mcLCScaleY(ch) = New PanelDblBuf
                            Me.mcLCScaleY(ch).BorderStyle = BorderStyle.None
                            Me.Controls.Add(Me.mcLCScaleY(ch))
                            ' Width fits the widest label text from Info_NumberMaxMask in the
                            ' panel's font.
                            Me.mcLCScaleY(ch).Width = mdlMultiChart.Info_MeasurePanelText(Me.mcLCScaleY(ch), MultiChart.Info_NumberMaxMask).Width
                            AddHandler Me.mcLCScaleY(ch).Paint, AddressOf mcSyncScaleY_Paint
                            AddHandler Me.mcLCScaleY(ch).MouseDown, AddressOf mcGridY_MouseDown
                            AddHandler Me.mcLCScaleY(ch).MouseMove, AddressOf mcGridY_MouseMove
                            AddHandler Me.mcLCScaleY(ch).MouseUp, AddressOf mcGridY_MouseUp
                        Next
                    End If
                ElseIf Me.mcSyncScaleY Is Nothing Then
                    Me.mcSyncScaleY = New PanelDblBuf
                    Me.Controls.Add(Me.mcSyncScaleY)
                    Me.mcSyncScaleY.BorderStyle = BorderStyle.None
                    Me.mcSyncScaleY.Width = mdlMultiChart.Info_MeasurePanelText(Me.mcSyncScaleY, MultiChart.Info_NumberMaxMask).Width
                    AddHandler Me.mcSyncScaleY.MouseDown, AddressOf mcGridY_MouseDown
                    AddHandler Me.mcSyncScaleY.MouseMove, AddressOf mcGridY_MouseMove
                    AddHandler Me.mcSyncScaleY.MouseUp, AddressOf mcGridY_MouseUp
                End If

            Case MultiChartViewMode.mcLCDataGrid
                If Me.mcLCDataGrid Is Nothing Then   ' Data grid for mcLCDataGrid
                    Me.mcLCDataGrid = ViewMode_PrepareDataGrid(Me)
                    Me.Controls.Add(Me.mcLCDataGrid)
                    ' Index 0 makes the grid the Fill control docked last, so it takes the space
                    ' below pnlBar.
                    Me.Controls.SetChildIndex(Me.mcLCDataGrid, 0)
                End If

            Case MultiChartViewMode.mcSyncDataGrid
                If Me.mcSyncDataGrid Is Nothing Then ' Data grid for mcSyncDataGrid
                    Me.mcSyncDataGrid = ViewMode_PrepareDataGrid(Me)
                    Me.Controls.Add(Me.mcSyncDataGrid)
                    Me.Controls.SetChildIndex(Me.mcSyncDataGrid, 0)
                End If

            Case MultiChartViewMode.mcStat ' Nothing to be created

        End Select
    End Sub
    ''' <summary>
    ''' Lays out the controls of the current view and, for chart views, rescales so the same value
    ''' range stays visible after the mcFF height changes. Scales go left to right, then mcGridY if
    ''' any scale is visible, then mcFF sized to a whole number of pixels per point, with mcGridX
    ''' underneath.
    ''' </summary>
    Public Sub MultiChart_ControlsArrange(ByVal ForceRefreshAll As Boolean)
        Dim ch As Integer
        Dim FFHeight_From_mcGridY As Object
        Dim NewYGridPixelStep As Integer
        Dim ParametersChangedCoeffIn_mcFF As Double
        Dim ParametersChangedCoeffout_mcFF As Double
        Select Case Me.mcViewMode
            Case MultiChartViewMode.mcLCChart, MultiChartViewMode.mcSyncChart
                Dim NewLeft As Integer = 0  ' at the Top
                Dim NewTop As Integer = pnlBar.Height + 2
                ' round Heights to nearest (multiple of 2)*NewYGridPixelStep
                Dim NewWidth As Integer
                Dim ScalesHeightDelta As Integer
                ' Height left for mcFF: client height minus the bar, a 2 pixel gap at top and
                ' bottom, and the tick strip.
                FFHeight_From_mcGridY = Me.ClientSize.Height - 2 - NewTop - Me.mcGridX.Height
                NewYGridPixelStep = mdlMultiChart.Info_FFScaleYGridStep(Me.mcFF)
                ScalesHeightDelta = Me.mcFF.Height - Me.mcFF.ClientSize.Height
                ' Keeps at least three grid steps of drawing area, so a very small chart still has
                ' a zero line and lines above and below.
                If FFHeight_From_mcGridY - ScalesHeightDelta < 3 * NewYGridPixelStep Then FFHeight_From_mcGridY = ScalesHeightDelta + 3 * NewYGridPixelStep + 1
                ' An odd height gives a single middle row for the zero line; for example 258
                ' becomes 257.
                If FFHeight_From_mcGridY Mod 2 = 0 Then FFHeight_From_mcGridY -= 1 ' must be odd -> has "Zero pixel"
                ' Set a) scales and grids location, b) scales Height, as required
                If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
                    For ch = 0 To Me.mcLCScaleY.GetUpperBound(0)
                        Me.mcLCScaleY(ch).Visible = mcLCShowScale(ch)
                        If mcLCShowScale(ch) Then
                            ' Scales start half a border lower than mcFF so their rows line up
                            ' with mcFF's client rows, not its outer edge.
                            Me.mcLCScaleY(ch).Location = New Point(NewLeft, NewTop + (ScalesHeightDelta \ 2)) ' However, contrary to "ClientSize of FF: at the Bottom" we will top shift all scales (if non-1 scales exist)
                            NewLeft += Me.mcLCScaleY(ch).Width
                            ' LC scales extend down over the tick strip so the unit label drawn at
                            ' the bottom has room.
                            Me.mcLCScaleY(ch).Height = FFHeight_From_mcGridY + Me.mcGridX.Height - (ScalesHeightDelta \ 2)
                        End If
                    Next
                Else
                    Me.mcSyncScaleY.Visible = mcSyncShowScale
                    If mcSyncShowScale Then   ' Let Delta (so and Height) = ScalesHeightDelta when visible 
                        Me.mcSyncScaleY.Location = New Point(NewLeft, NewTop + (ScalesHeightDelta \ 2))
                        NewLeft += Me.mcSyncScaleY.Width
                        Me.mcSyncScaleY.Height = FFHeight_From_mcGridY + Me.mcGridX.Height - ScalesHeightDelta
                    End If
                End If
                If NewLeft <> 0 Then
                    Me.mcGridY.Visible = True
                    Me.mcGridY.Location = New Point(NewLeft, NewTop + (ScalesHeightDelta \ 2))
                    NewLeft += Me.mcGridY.Width
                    Me.mcGridY.Height = FFHeight_From_mcGridY - ScalesHeightDelta
                Else
                    Me.mcGridY.Visible = False
                End If
                '--- end all right- and left- borders and stuff
                Me.mcFF.Location = New Point(NewLeft, NewTop)
                ' mcFF client width is made a multiple of ExpRegPoints so every point gets the
                ' same pixel width. Example: client width 700, scales 100, border 4 and
                ' ExpRegPoints 256 give 596 \ 256 = 2, so a client width of 512.
                NewWidth = (Me.ClientSize.Width - NewLeft - (Me.mcFF.Width - Me.mcFF.ClientSize.Width)) \ Main.ExpRegPoints
                ' Keeps at least one pixel per point even when the chart is narrower than
                ' ExpRegPoints.
                If NewWidth < 1 Then NewWidth = 1
                Me.mcFF.Size = New Size(NewWidth * Main.ExpRegPoints + (Me.mcFF.Width - Me.mcFF.ClientSize.Width), FFHeight_From_mcGridY)
                ' The tick strip starts half a border to the right so its ticks line up with
                ' mcFF's client area.
                Me.mcGridX.Location = New Point(NewLeft + ((Me.mcFF.Width - Me.mcFF.ClientSize.Width) / 2), NewTop + FFHeight_From_mcGridY)
                Me.mcGridX.Width = Me.mcFF.Width - ((Me.mcFF.Width - Me.mcFF.ClientSize.Width) / 2)
                ' Timing is not very important here, just make sure someone resets this variable on an update of a proper value
                If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
                    ' Ratio of new to old half height. Example: old height 201 and new 301 give
                    ' 150 / 100 = 1.5, so a shift of -100 becomes -150 and 0.05 per pixel becomes
                    ' 0.0333, showing the same value range. The height is stored last because the
                    ' ratio needs the old value; a second call with the same size gives a ratio of
                    ' 1.
                    ParametersChangedCoeffIn_mcFF = (Me.mcFF.ClientSize.Height \ 2) / (mcLCPixelsHeight \ 2)  ' New/Old Pixels Height
                    Me.mcLCZeroPixelShift *= ParametersChangedCoeffIn_mcFF              ' mcLCZeroPixelShift depends on scales
                    For ch = 0 To Me.mcLCSignalPerPixel.GetUpperBound(0)
                        Me.mcLCSignalPerPixel(ch) /= ParametersChangedCoeffIn_mcFF      ' amplitude is reversely proportional to Pixel Height
                    Next
                    Me.mcLCPixelsHeight = Me.mcFF.ClientSize.Height    ' update total number of horizontal pixels last
                End If  ' mcViewMode = mcLCChart
                If Me.mcViewMode = MultiChartViewMode.mcSyncChart Then
                    ' Same rescaling for the sync chart, with its own shift, factor and height.
                    ParametersChangedCoeffout_mcFF = (Me.mcFF.ClientSize.Height \ 2) / (mcSyncPixelsHeight \ 2)
                    Me.mcSyncZeroPixelShift *= ParametersChangedCoeffout_mcFF
                    Me.mcSyncSignalPerPixel /= ParametersChangedCoeffout_mcFF
                    Me.mcSyncPixelsHeight = Me.mcFF.ClientSize.Height
                End If ' mcViewMode = mcSyncChart
            Case MultiChartViewMode.mcLCDataGrid
                For ch = 0 To mcLCShowChannel.GetUpperBound(0)
                    ' Widths the user set on shown columns are remembered first, so hiding a
                    ' column (width 0) and showing it again restores the user's width.
                    If mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).Width <> 0 Then
                        mcLCTableColWidth(ch + 1) = mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).Width
                    End If
                    ' Columns are hidden by width 0 rather than removed, so column indices keep
                    ' matching channel indices.
                    If mcLCShowChannel(ch) Then
                        mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).Width = mcLCTableColWidth(ch + 1)
                        mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).HeaderText = Main.LC(ch).Name & GridCellRightBlanks
                    Else
                        mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).Width = 0
                        mcLCDataGrid.TableStyles(0).GridColumnStyles(ch + 1).HeaderText = GridCellRightBlanks
                    End If
                Next
                ' Reapplies the row of the position after relayout; an out-of-range row is ignored
                ' as in ViewMode_Switch.
                If mcVFRegPresent Then
                    On Error Resume Next
                    mcLCDataGrid.CurrentCell = New DataGridCell(mcVFRegX, 0)
                    On Error GoTo 0
                End If
            Case MultiChartViewMode.mcSyncDataGrid
                If mcVFSyncPresent Then
                    On Error Resume Next
                    mcSyncDataGrid.CurrentCell = New DataGridCell(mcVFSyncX, 0)
                    On Error GoTo 0
                End If
            Case MultiChartViewMode.mcStat
        End Select

        If ForceRefreshAll Then Me.Invalidate(True)
    End Sub
    ''' <summary>
    ''' Shows or hides the controls of one view; scales and mcGridY follow their own visibility
    ''' flags when shown. For the stat view the whole chart is repainted when hidden, since its text
    ''' is drawn on the chart itself.
    ''' </summary>
    Public Sub ViewMode_ControlsSetVisible(ByVal ViewMode As MultiChartViewMode, ByVal bVisible As Boolean)
        Dim ch As Integer
        Select Case ViewMode
            Case MultiChartViewMode.mcLCChart, MultiChartViewMode.mcSyncChart ' Change called for mcViewMode, while VF and SyncDataGrid can be exteral to this chart or grid
                Dim listVisible As Boolean = False
                ' List of objects Size - in order to find out total visible FF width
                If ViewMode = MultiChartViewMode.mcLCChart Then
                    For ch = 0 To Me.mcLCScaleY.GetUpperBound(0)
                        Me.mcLCScaleY(ch).Visible = IIf(bVisible, mcLCShowScale(ch), False)
                        ' mcGridY is shown only when at least one scale is visible, matching the
                        ' layout in MultiChart_ControlsArrange.
                        listVisible = listVisible Or mcLCShowScale(ch)
                    Next
                Else
                    Me.mcSyncScaleY.Visible = IIf(bVisible, mcSyncShowScale, False)
                    listVisible = mcSyncShowScale
                End If
                Me.mcFF.Visible = bVisible
                Me.mcGridX.Visible = bVisible
                Me.mcGridY.Visible = IIf(bVisible, listVisible, False)
            Case MultiChartViewMode.mcLCDataGrid
                Me.mcLCDataGrid.Visible = bVisible
            Case MultiChartViewMode.mcSyncDataGrid
                Me.mcSyncDataGrid.Visible = bVisible
            Case MultiChartViewMode.mcStat  ' Case When VF is active
                If Not bVisible Then Me.Invalidate()
        End Select
    End Sub
    ''' <summary>
    ''' Builds a read-only grid bound to the shared registration or sync table, chosen by
    ''' mc.mcViewMode, with one right-aligned text column per table column, and resets the matching
    ''' fill record so the first fill writes from row 0. The mapping names must match the table and
    ''' column names of those DataTables, or the grid shows no columns.
    ''' </summary>
    Private Shared Function ViewMode_PrepareDataGrid(ByVal mc As MultiChart) As DataGrid
        Dim dg As New DataGrid
        Dim GridColumn As DataGridTextBoxColumn
        Dim i As Integer
        Dim tblTmpMem As DataTable = IIf(mc.mcViewMode = MultiChartViewMode.mcLCDataGrid, tblMemReg, tblMemSync)
        dg.Dock = DockStyle.Fill
        dg.CaptionVisible = False
        dg.RowHeadersVisible = False
        dg.ReadOnly = True
        dg.AllowNavigation = False
        dg.AllowDrop = False
        ' The main table style
        Dim GridTableStyle1 As New DataGridTableStyle
        GridTableStyle1.AllowSorting = False
        GridTableStyle1.ReadOnly = True
        GridTableStyle1.RowHeadersVisible = False
        GridTableStyle1.PreferredColumnWidth = 100
        If mc.mcViewMode = MultiChartViewMode.mcLCDataGrid Then
            GridTableStyle1.MappingName = "Registration"   ' must be the same as tblMem.TableName
            ' Columns run from 0 to the upper bound of Main.LC plus one: column 0 is Point and
            ' column i maps to table column "i-1", so widths are read from mcLCTableColWidth by
            ' the same i.
            For i = 0 To Main.LC.GetUpperBound(0) + 1
                GridColumn = New DataGridTextBoxColumn
                GridColumn.Alignment = HorizontalAlignment.Right
                GridColumn.Width = mc.mcLCTableColWidth(i)
                If i = 0 Then
                    GridColumn.MappingName = "Point"
                    GridColumn.HeaderText = "Point"
                Else                                        ' = i + LagicalChannel - 1, because i=0 is "Point" column
                    GridColumn.MappingName = CStr(i - 1) ' MapNames1 are "0", "1", ... "9" - the same as tblMem.colName s
                End If
                GridTableStyle1.GridColumnStyles.Add(GridColumn)
            Next
            ' LastpReg and LastpRegNextPoint are Shared, so this reset applies to the single
            ' tblMemReg table that every registration grid binds to.
            LastpReg = Nothing   ' Forces FillRegistrationTable() to refill a table from beginning in mcLCDataGrid_Paint()
            LastpRegNextPoint = 0
        ElseIf mc.mcViewMode = MultiChartViewMode.mcSyncDataGrid Then
            GridTableStyle1.MappingName = "SyncPeriods"   ' must be the same as tblMem.TableName
            For i = 0 To 2
                GridColumn = New DataGridTextBoxColumn
                GridColumn.Alignment = HorizontalAlignment.Right
                Select Case i
                    Case 0
                        GridColumn.MappingName = "Time"   ' must be the same as tblMem.colNames
                        GridColumn.HeaderText = "Sync Time"
                    Case 1
                        GridColumn.MappingName = "StartShift"   ' must be the same as tblMem.colNames
                        GridColumn.HeaderText = "Since last Start"
                    Case 2
                        GridColumn.MappingName = "Period"   ' must be the same as tblMem.colNames
                        GridColumn.HeaderText = "Period"
                End Select
                GridColumn.Width = mc.mcSyncTableColWidth(i)
                GridTableStyle1.GridColumnStyles.Add(GridColumn)
            Next
            LastpSync = Nothing   ' Forces FillSyncPeriodsTable() to refill a table from beginning in mcSyncDataGrid_Paint()
            LastpSyncNextPoint = 0
        End If
        dg.TableStyles.Add(GridTableStyle1)
        dg.DataSource = tblTmpMem
        Return dg
    End Function
    ''' <summary>
    ''' Returns a sorting-free, read-only table style without row headers and with 60 pixel
    ''' preferred columns.
    ''' </summary>
    Private Shared Function ViewMode_GetCustomizedDataGridTableStyle() As DataGridTableStyle
        Dim gt As New DataGridTableStyle
        gt.AllowSorting = False
        gt.PreferredColumnWidth = 60
        gt.ReadOnly = True
        gt.RowHeadersVisible = False
        Return gt
    End Function
#End Region
#Region "------- Mouse Related Functions -------"
    ''' <summary>
    ''' Menus open just below the clicked button, at its left edge.
    ''' </summary>
    Private Shared Sub btnM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnM.Click
        cmnMultiChart.Show(CType(sender, Control), New Point(0, (CType(sender, Control).Height)))
    End Sub
    Private Shared Sub btnC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnC.Click
        cmnChannels.Show(CType(sender, Control), New Point(0, (CType(sender, Control).Height)))
    End Sub
    ''' <summary>
    ''' In the sync chart there is one scale, so S toggles it directly; in other views a menu offers
    ''' per-channel choices.
    ''' </summary>
    Private Sub btnS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnS.Click
        If mcViewMode = MultiChartViewMode.mcSyncChart Then
            ' change option visibility mark
            Me.mcSyncShowScale = Not Me.mcSyncShowScale
            Me.MultiChart_ControlsArrange(True)
            ' Set "document-was-changed" mark
            Experiment_SetChanged(True)
        Else
            cmnScales.Show(CType(sender, Control), New Point(0, (CType(sender, Control).Height)))
        End If
    End Sub
    ''' <summary>
    ''' In the sync chart D toggles dot drawing directly; other views choose per channel through a
    ''' menu.
    ''' </summary>
    Private Sub btnD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnD.Click
        If mcViewMode = MultiChartViewMode.mcSyncChart Then
            ' change option visibility mark
            Me.mcSyncShowAsDots = Not Me.mcSyncShowAsDots
            Me.mcFF.Invalidate()
            ' Set "document-was-changed" mark
            Experiment_SetChanged(True)
        Else
            cmnShowDots.Show(CType(sender, Control), New Point(0, (CType(sender, Control).Height)))
        End If
    End Sub
    ''' <summary>
    ''' Every resize relays out the view and rescales it to the new mcFF height.
    ''' </summary>
    Private Sub MultiChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        MultiChart_ControlsArrange(True)
    End Sub
    Private Shared Sub mcText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcText.GotFocus
        Dim tb As TextBox = CType(sender, TextBox)
        ' Places the caret at the start with nothing selected when the box is entered.
        tb.SelectionStart = 0
        tb.SelectionLength = 0
    End Sub
    Private Sub mcText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mcText.TextChanged
        ' Trimmed so surrounding spaces do not count as a name; an empty result leaves the chart
        ' unnamed, and ViewMode_Switch then labels it with the view name.
        mcName = mcText.Text.Trim
        ' Set "document-was-changed" mark
        Experiment_SetChanged(True)
    End Sub
    ''' <summary>
    ''' Applies a broadcast position change to this chart: unselects the old grid row, clamps the
    ''' new index into 0..ExpRegPoints-1, updates presence by action, then repaints mcFF or moves
    ''' the grid's current row. Example: with ExpRegPoints 256, NewX 300 becomes 255 and -4 becomes
    ''' 0.
    ''' </summary>
    Public Sub ViewFinder_Action_Handler(ByVal Action As VF_Action, ByVal NewX As Integer, ByVal ActionType As VF_Type)
        ' Processes messages for ALL MultiCharts existing at this time
        '   by setting necessary mcVF... variables
        Dim NewDataGV As DataGridCell
        ' Under Mono a grid has no rows until it is bound on a shown page, so UnSelect may fail
        ' there, as CurrentCell may below; the grid then shows the position when it is painted.
        On Error Resume Next
        If ActionType = VF_Type.vfRegistration Then
            ' unselect rows
            If (mcVFRegPresent And mcVFRegX >= 0 And mcViewMode = MultiChartViewMode.mcLCDataGrid) Then mcLCDataGrid.UnSelect(mcVFRegX)
            If Action = VF_Action.vfAllRemove Then
                ' Grid views keep their own marker visible on vfAllRemove; other views hide it.
                If mcViewMode <> MultiChartViewMode.mcLCDataGrid Then mcVFRegPresent = False
            Else
                If NewX < 0 Then
                    mcVFRegX = 0
                ElseIf NewX >= Main.ExpRegPoints Then
                    mcVFRegX = Main.ExpRegPoints - 1
                Else
                    mcVFRegX = NewX
                End If
                ' vfNewPoint only moves the index and leaves presence as it was, so charts that
                ' hide the marker stay hidden.
                If Action = VF_Action.vfAllSet Then mcVFRegPresent = True
            End If
            If mcViewMode = MultiChartViewMode.mcLCChart Then
                Me.mcFF.Invalidate()
            ElseIf Me.mcViewMode = MultiChartViewMode.mcLCDataGrid AndAlso mcVFRegPresent Then
                On Error Resume Next
                NewDataGV = New DataGridCell(mcVFRegX, 0)
                Me.mcLCDataGrid.CurrentCell = NewDataGV
                On Error GoTo 0
            End If
        Else    ' VF_Type.vfSyncPeriods
            ' unselect rows
            If (mcVFSyncPresent And mcVFSyncX >= 0 And mcViewMode = MultiChartViewMode.mcSyncDataGrid) Then mcSyncDataGrid.UnSelect(mcVFSyncX)
            If Action = VF_Action.vfAllRemove Then
                If mcViewMode <> MultiChartViewMode.mcSyncDataGrid Then mcVFSyncPresent = False
            Else
                If NewX < 0 Then
                    mcVFSyncX = 0
                ElseIf NewX >= Main.ExpRegPoints Then
                    mcVFSyncX = Main.ExpRegPoints - 1
                Else
                    mcVFSyncX = NewX
                End If
                If Action = VF_Action.vfAllSet Then mcVFSyncPresent = True
            End If
            If Me.mcViewMode = MultiChartViewMode.mcSyncChart Then
                Me.mcFF.Invalidate()
            ElseIf Me.mcViewMode = MultiChartViewMode.mcSyncDataGrid AndAlso mcVFSyncPresent Then
                On Error Resume Next
                NewDataGV = New DataGridCell(mcVFSyncX, 0)
                Me.mcSyncDataGrid.CurrentCell = NewDataGV
                On Error GoTo 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Left click marks this chart's marker present and broadcasts the point under the cursor. A
    ''' right single click hides the marker only here through a direct call, while a right double
    ''' click broadcasts removal to all charts. The sender is remembered so a following left drag
    ''' keeps moving the position.
    ''' </summary>
    Private Sub mcFF_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcFF.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            If (mcViewMode = MultiChartViewMode.mcLCChart) Then
                Me.mcVFRegPresent = True
            Else
                Me.mcVFSyncPresent = True
            End If

            ' Point index = pixel \ point width, the point drawn under the cursor. Example: width 3,
            ' x 9 to 11 give 3. A single click moves the VF and a double click shows it in every view.
            RaiseEvent ViewFinder_Action(IIf(e.Clicks = 1, VF_Action.vfNewPoint, VF_Action.vfAllSet), e.X \ Info_FFXPixelWidth, IIf(mcViewMode = MultiChartViewMode.mcLCChart, VF_Type.vfRegistration, VF_Type.vfSyncPeriods))

        ElseIf (e.Button = Windows.Forms.MouseButtons.Right) Then

            If (e.Clicks = 1) Then
                ViewFinder_Action_Handler(VF_Action.vfAllRemove, 0, IIf(mcViewMode = MultiChartViewMode.mcLCChart, VF_Type.vfRegistration, VF_Type.vfSyncPeriods))
            Else
                RaiseEvent ViewFinder_Action(VF_Action.vfAllRemove, 0, IIf(mcViewMode = MultiChartViewMode.mcLCChart, VF_Type.vfRegistration, VF_Type.vfSyncPeriods))
            End If
        End If
        Me.mcMouse_Sender = sender
    End Sub
    Private Sub mcFF_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcFF.MouseMove
        ' A move arriving from another panel than the one pressed ends the drag, so moves without
        ' a matching mouse-down do nothing.
        If sender Is Me.mcMouse_Sender Then 'working with Scale
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Left drag broadcasts every new point, so all charts follow the cursor.
                RaiseEvent ViewFinder_Action(VF_Action.vfNewPoint, e.X \ Info_FFXPixelWidth, IIf(mcViewMode = MultiChartViewMode.mcLCChart, VF_Type.vfRegistration, VF_Type.vfSyncPeriods))
            End If
        Else    ' Mouse was moved to the next sender's control's region ; Mouse Events are suppressed
            Me.mcMouse_Sender = Nothing
        End If
    End Sub
    Private Sub mcFF_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcFF.MouseUp
        Me.mcMouse_Sender = Nothing
    End Sub
    ''' <summary>
    ''' Serves mcGridY, mcSyncScaleY and each LC scale. A single click starts a drag; double clicks
    ''' reset scales: on the sync chart any double click fits the largest period, and on the LC
    ''' chart a left double click refits levels while a right double click cycles the zero row.
    ''' </summary>
    Private Sub mcGridY_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles mcGridY.MouseDown, mcSyncScaleY.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Left And e.Clicks = 1) Or (e.Button = Windows.Forms.MouseButtons.Right And e.Clicks = 1) Then
            Me.mcMouse_Sender = CType(sender, PanelDblBuf)
            Me.mcMouse_LastX = e.X
            Me.mcMouse_LastY = e.Y
        ElseIf e.Clicks = 2 And Me.mcViewMode = MultiChartViewMode.mcSyncChart Then
            ' Sets scale of mcSyncScaleY or ALL LCScales to MaxPeriod value of the current mcpReg
            Dim objScaleMaxValue As Double  ' Given in "mcSyncScaleMicroseconds" units
            Dim NewZeroScale As Integer
            ' Moves zero to the bottom row, as chReset does for the sync chart.
            mcSyncZeroPixelShift = -(mcSyncPixelsHeight \ 2)
            objScaleMaxValue = 400
            NewZeroScale = mdlMultiChart.Info_FFScaleYGridStep(pnlBar)
            If Not mcpSync Is Nothing AndAlso mcpSync.MaxPeriod <> 0 Then objScaleMaxValue = mcpSync.MaxPeriod
            ' Fits the period into every pixel above zero, rounded to grid steps. Example: height
            ' 385 gives 192 + 192 = 384 pixels, with step 20 that is 380, and MaxPeriod 760 gives
            ' 2 per pixel. Without a result or with MaxPeriod 0 the fit uses 400.
            mcSyncSignalPerPixel = objScaleMaxValue / (((mcSyncPixelsHeight \ 2 - mcSyncZeroPixelShift) \ NewZeroScale) * NewZeroScale)
            Me.mcSyncScaleY.Invalidate()
            Me.mcGridY.Invalidate()
            Me.mcFF.Invalidate()
        ElseIf e.Button = Windows.Forms.MouseButtons.Left And e.Clicks = 2 Then
            If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
                ' mcGridY stands for all channels; a scale panel stands for its own channel, found
                ' by its position in mcLCScaleY.
                If sender Is Me.mcGridY Then   ' Apply to ALL scales ; Reset to fit All
                    For ch As Integer = 0 To Me.mcLCUserLevelMax.GetUpperBound(0)
                        ' Clearing the cache makes MultiChart_AcceptLCData recompute this
                        ' channel's scale from its current level limits.
                        mcLCUserLevelMax(ch) = 0
                        MultiChart_AcceptLCData(ch)
                        If mcLCShowScale(ch) Then Me.mcLCScaleY(ch).Invalidate()
                    Next
                Else    ' Apply to ONE specific scale
                    Dim ch As Integer = Array.IndexOf(Me.mcLCScaleY, sender) ' should be always >= 0
                    mcLCUserLevelMax(ch) = 0
                    MultiChart_AcceptLCData(ch)
                    Me.mcLCScaleY(ch).Invalidate()
                End If
                Me.mcFF.Invalidate()
            End If ' mcViewMode=mcLCChart
        ElseIf e.Button = Windows.Forms.MouseButtons.Right And e.Clicks = 2 Then
            If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
                ' Cycles the zero row centre, bottom, top. With height 201: shift 0 gives row 100,
                ' shift -100 gives row 200, shift 100 gives row 0.
                If mcLCZeroPixelShift = 0 Then
                    mcLCZeroPixelShift = -(mcLCPixelsHeight \ 2)
                ElseIf mcLCZeroPixelShift = -(mcLCPixelsHeight \ 2) Then
                    mcLCZeroPixelShift = (mcLCPixelsHeight \ 2)
                Else
                    mcLCZeroPixelShift = 0
                End If
                Me.Invalidate(True)
            End If
        Else
            Me.mcMouse_Sender = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Left drag stretches the scale so the value first grabbed stays under the cursor; right drag
    ''' moves the zero row with the cursor. Only panels that received the mouse-down react, through
    ''' mcMouse_Sender.
    ''' </summary>
    Private Sub mcGridY_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcGridY.MouseMove
        Dim ch As Integer
        If sender Is Me.mcMouse_Sender Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' On the zero row every level is 0, so no scale factor can be derived there.
                If e.Y = Me.Info_FFZeroPixel Then Exit Sub
                If Me.mcViewMode = MultiChartViewMode.mcSyncChart Then
                    MultiChart_UpdateSignalPerPixel(mcSyncSignalPerPixel, mcMouse_LastY, e.Y)
                    Me.mcSyncScaleY.Invalidate()    ' update all scales
                ElseIf sender Is Me.mcGridY Then
                    ' Dragging mcGridY scales every channel by the same ratio, keeping their
                    ' relation.
                    For ch = 0 To Me.mcLCScaleY.GetUpperBound(0)
                        MultiChart_UpdateSignalPerPixel(mcLCSignalPerPixel(ch), mcMouse_LastY, e.Y)
                        Me.mcLCScaleY(ch).Invalidate()  ' update all scales
                    Next
                Else
                    ch = Array.IndexOf(Me.mcLCScaleY, sender)
                    MultiChart_UpdateSignalPerPixel(mcLCSignalPerPixel(ch), mcMouse_LastY, e.Y)
                    Me.mcLCScaleY(ch).Invalidate()  ' update one current scale
                End If
                Me.mcFF.Invalidate()
                mcMouse_LastX = e.X ' Curosor Weels Size == 5 -> MouseMove(-,+5)
                mcMouse_LastY = e.Y
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
                    ' Moving up makes e.Y smaller, so the shift grows and the zero row
                    ' Info_FFZeroPixel moves up by the same number of pixels.
                    Me.mcLCZeroPixelShift += mcMouse_LastY - e.Y
                    For ch = 0 To Me.mcLCScaleY.GetUpperBound(0)
                        Me.mcLCScaleY(ch).Invalidate()
                    Next
                Else    ' Synch Period chart
                    Me.mcSyncZeroPixelShift += mcMouse_LastY - e.Y
                    Me.mcSyncScaleY.Invalidate()
                End If
                Me.mcFF.Invalidate()
                Me.mcGridY.Invalidate()
                mcMouse_LastX = e.X
                mcMouse_LastY = e.Y
            End If
        Else    ' Mouse was moved to the next Sender control's region ; Mouse Events are suppressed
            Me.mcMouse_Sender = Nothing
        End If
    End Sub
    Private Sub mcGridY_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcGridY.MouseUp
        Me.mcMouse_Sender = Nothing
    End Sub
    ''' <summary>
    ''' Rescales so the level under the grabbed point moves with the cursor: the factor is
    ''' multiplied by (zero - CurrentY) / (zero - NewY). Example: zero 100, grabbed at y 50 with 0.1
    ''' per pixel, showing 5; dragged to y 25 the factor becomes 0.1 × 50 / 75 = 0.0667, and y 25
    ''' then shows 5.
    ''' </summary>
    Private Sub MultiChart_UpdateSignalPerPixel(ByRef SignalPerPixel As Double, ByVal CurrentY As Integer, ByVal NewY As Integer)
        Dim OldLevel As Double
        Dim NewLevel As Double
        Dim HorizLinePixel As Integer = Me.Info_FFZeroPixel
        ' Either point on the zero row would divide by zero or set the factor to zero, so the move
        ' is ignored.
        If CurrentY = HorizLinePixel Or NewY = HorizLinePixel Then Exit Sub
        OldLevel = SignalPerPixel * (HorizLinePixel - CurrentY)
        NewLevel = SignalPerPixel * (HorizLinePixel - NewY)
        SignalPerPixel *= OldLevel / NewLevel
    End Sub
    ''' <summary>
    ''' Runs on the node that owns the splitter and resizes the chart at child index 2, the one
    ''' docked to the same side as the splitter, so it follows the splitter while it is dragged.
    ''' Nothing changes while SessionIsActive is true.
    ''' </summary>
    Private Sub mcSplitter_SplitterMoving(ByVal sender As Object, ByVal e As SplitterEventArgs) Handles mcSplitter.SplitterMoving
        ' After moving/moved the top-level multicharts must be positioned relative (i.e. "perpendicular") to this splitter
        Dim mcNode As Control
        If (SessionIsActive) Then Exit Sub
        mcNode = sender.parent.controls(2)  ' node is consecutive to Splitter
        With mcSplitter ' scale_splitter properties to Parent.ClientSize
            Select Case .Dock
                Case DockStyle.Left
                    If mcNode.Width <> e.SplitX Then mcNode.Width = e.SplitX
                Case DockStyle.Right
                    ' Right or bottom docking measures from the far edge. Example: parent width
                    ' 800, splitter 3 and SplitX 500 give 297.
                    If mcNode.Width <> (sender.Parent.ClientSize.Width - sender.Width - e.SplitX) Then
                        mcNode.Width = (sender.Parent.ClientSize.Width - sender.Width - e.SplitX)
                    End If
                Case DockStyle.Top
                    If mcNode.Height <> e.SplitY Then mcNode.Height = e.SplitY
                Case DockStyle.Bottom
                    If mcNode.Height <> (sender.Parent.ClientSize.Height - sender.Height - e.SplitY) Then
                        mcNode.Height = (sender.Parent.ClientSize.Height - sender.Height - e.SplitY)
                    End If
            End Select
        End With
        ' Repaints the whole node at once so both charts redraw together during the drag.
        sender.parent.refresh() 'prevent chart_Panels from flickering
    End Sub

#End Region
#Region "------- Custom Draw methods -------"

    ''' <summary>
    ''' Row of the zero line in mcFF. Example: height 201 and shift 0 give 100; shift -100 gives
    ''' 200, the bottom row.
    ''' </summary>
    Public Function Info_FFZeroPixel() As Integer
        If Me.mcViewMode = MultiChartViewMode.mcLCChart Then
            Return mcLCPixelsHeight \ 2 - mcLCZeroPixelShift
        Else
            Return mcSyncPixelsHeight \ 2 - mcSyncZeroPixelShift
        End If
    End Function
    ''' <summary>
    ''' Whole pixels per data point; with a client width of 512 and ExpRegPoints 256 it is 2.
    ''' MultiChart_ControlsArrange makes the width a multiple of ExpRegPoints, so no pixels are left
    ''' over.
    ''' </summary>
    Public Function Info_FFXPixelWidth() As Integer
        Return Me.mcFF.ClientSize.Width \ Main.ExpRegPoints
    End Function
    ''' <summary>
    ''' Draws the time ticks under mcFF. Without a result there is one tick labelled 0; otherwise
    ''' Info_NumberOfScaleXStepsToFit chooses how many equal steps fit, and each label is the
    ''' result's Duration scaled by the tick position. Example: width 512, Duration 1000 and 4 steps
    ''' give ticks every 128 pixels labelled 0, 250, 500, 750.
    ''' </summary>
    Private Sub mcGridX_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcGridX.Paint
        LockedTrace(">> mcGridX_Paint", swTraceType.Graphics)
        Dim NeedValue As Double
        Dim ZeroPixel As Integer
        Dim OneScaleWidth As Single
        Dim gr As Graphics
        Dim i As Integer
        Dim StringToMeasure As String
        Dim pnl As Panel = sender
        Dim n As Integer
        Dim rPoints As Integer
        Dim objUsedResult As Experiment_Result
        gr = e.Graphics
        ZeroPixel = Info_FFXPointCenter(Me.mcFF.ClientSize.Width)
        StringToMeasure = "0 " & IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcLCScaleXUnit, Me.mcSyncScaleXUnit)
        objUsedResult = IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcpReg, Me.mcpSync)
        If objUsedResult Is Nothing Then
            gr.DrawLine(dPenBlack, ZeroPixel, 0, ZeroPixel, pnl.Height \ 3 + 1)
            gr.DrawString(StringToMeasure, pnl.Font, sBrushBlack, ZeroPixel + 0, (pnl.Height \ 4))
            Exit Sub
        Else
            NeedValue = objUsedResult.Duration
            rPoints = Info_NumberOfScaleXStepsToFit(Me.mcFF.ClientSize.Width, NeedValue, pnl)
            OneScaleWidth = Me.mcFF.ClientSize.Width / rPoints
            For i = 0 To rPoints - 1
                n = i * OneScaleWidth
                gr.DrawLine(dPenBlack, ZeroPixel + n, 0, ZeroPixel + n, pnl.Height \ 3 + 1)
                ' draw number under line
                If i = 0 Then
                    ' The first label drops the space and then the unit until it fits one step: "0
                    ' ms", then "0ms", then "0".
                    If Info_MeasurePanelText(pnl, StringToMeasure).Width > OneScaleWidth Then
                        StringToMeasure = "0" & IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcLCScaleXUnit, Me.mcSyncScaleXUnit)
                        StringToMeasure = IIf(Info_MeasurePanelText(pnl, StringToMeasure).Width <= OneScaleWidth, StringToMeasure, "0")
                    End If
                    gr.DrawString(StringToMeasure, pnl.Font, sBrushBlack, ZeroPixel + 0, (pnl.Height \ 4))
                Else
                    gr.DrawString(DoubleToFixLenString(NeedValue * n / Me.mcFF.ClientSize.Width), pnl.Font, sBrushBlack, ZeroPixel + n, pnl.Height \ 4)
                End If
            Next
        End If
        LockedTrace("<< mcGridX_Paint", swTraceType.Graphics)
    End Sub
    ''' <summary>
    ''' Draws the zero line, the position marker and the data for the current view. Each value is
    ''' drawn value / factor pixels above the zero row; for example zero row 100, value 2.5 and 0.05
    ''' per pixel give y 50.
    ''' </summary>
    Private Sub mcFF_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcFF.Paint
        LockedTrace(">> mcFF_Paint", swTraceType.Graphics)
        Dim ZeroPixel As Integer
        Dim gr As Graphics
        Dim divisorWidth As Integer
        Dim ch As Integer
        Dim i As Integer
        Dim pnl As Panel = sender
        Dim ModifiedResult As Experiment_Result
        Dim SinglePointWidth As Integer
        Dim DisplayWidth As Integer
        Dim ChannelNumber As Integer

        ZeroPixel = Info_FFZeroPixel()
        gr = e.Graphics
        SinglePointWidth = Info_FFXPixelWidth()
        ' Dots are one pixel shorter than a point so neighbouring points stay apart; at one pixel
        ' per point they use the full pixel.
        DisplayWidth = IIf(SinglePointWidth = 1, 1, SinglePointWidth - 1)
        ' draws horizontal "y=0" line
        dPenDarkGray.DashStyle = Drawing2D.DashStyle.Solid
        gr.DrawLine(dPenDarkGray, 0, ZeroPixel, pnl.ClientSize.Width - 1, (ZeroPixel))
        ' draws VF if present
        If (Me.mcViewMode = MultiChartViewMode.mcLCChart And Me.mcVFRegPresent) OrElse (Me.mcViewMode = MultiChartViewMode.mcSyncChart And Me.mcVFSyncPresent) Then
            ChannelNumber = IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcVFRegX, Me.mcVFSyncX)
            ' At one pixel per point a rectangle would have no inside, so a line marks the point.
            If SinglePointWidth = 1 Then    ' Stubbornly refuse to draw "Invisible" color on DarkGrey background
                gr.DrawLine(dPenDarkGray, ChannelNumber, 0, ChannelNumber, (pnl.ClientSize.Height - 1))
            Else
                gr.DrawRectangle(dPenDarkGray, SinglePointWidth * ChannelNumber, 0, SinglePointWidth - 1, (pnl.ClientSize.Height - 1))
            End If
        End If
        ModifiedResult = IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcpReg, Me.mcpSync)
        If Not ModifiedResult Is Nothing Then
            divisorWidth = Info_FFXPointCenter(Me.mcFF.ClientSize.Width)
            If mcViewMode = MultiChartViewMode.mcLCChart Then
                ' Channels are drawn from last to first so channel 0 ends up on top.
                For ch = LastChannel To 0 Step -1
                    If Me.mcLCShowChannel(ch) Then    ' if only single pixel width must share color with horizontal and VF lines
                        Dim divisorHeight As Double = Me.mcLCSignalPerPixel(ch)
                        dPenAnyColor.Color = Me.mcLCColor(ch)
                        If Me.mcLCShowAsDots(ch) Then
                            Dim X As Integer = 0
                            Dim Y As Integer
                            For i = 0 To ModifiedResult.UserDataPoints - 1
                                Y = (ZeroPixel) - CInt(ModifiedResult.UserData(ch, i) / divisorHeight)
                                gr.DrawLine(dPenAnyColor, X, Y, X + DisplayWidth, Y)
                                X += SinglePointWidth
                            Next
                        Else    ' Draw Lines all together
                            Dim X As Integer = divisorWidth
                            For i = 0 To ModifiedResult.UserDataPoints - 1
                                ' Each entry of pp gets the X of its point and the Y of its value;
                                ' X starts at the offset returned by Info_FFXPointCenter.
                                pp(i).X = X
                                X += SinglePointWidth
                                pp(i).Y = (ZeroPixel) - CInt(ModifiedResult.UserData(ch, i) / divisorHeight)
                            Next
                            Dim LastMeasured As Point = Point.Empty
                            If ModifiedResult.UserDataPoints <> 0 Then
                                LastMeasured = pp(ModifiedResult.UserDataPoints - 1)
                            End If
                            ' Entries of pp from the last data point up to ExpRegPoints - 1 repeat
                            ' the last measured point, so DrawLines over all of pp adds no visible
                            ' segment after the data; with no data every entry is Point.Empty.
                            For i = ModifiedResult.UserDataPoints To (Main.ExpRegPoints - 1)
                                pp(i) = LastMeasured
                            Next
                            gr.DrawLines(dPenAnyColor, pp)
                        End If
                    End If
                Next
            Else    ' mcSyncChart
                Dim divisorHeight As Double = Me.mcSyncSignalPerPixel
                dPenAnyColor.Color = Me.mcSyncColor
                If Me.mcSyncShowAsDots Then
                    Dim X As Integer = 0
                    Dim Y As Integer
                    ' Sync periods use NextPoint as the count of filled entries instead of
                    ' UserDataPoints.
                    For i = 0 To ModifiedResult.NextPoint - 1
                        Y = (ZeroPixel) - CInt(ModifiedResult.SyncPeriods(i) / divisorHeight)
                        gr.DrawLine(dPenAnyColor, X, Y, X + DisplayWidth, Y)
                        X += SinglePointWidth
                    Next
                Else    ' Draw Lines all together
                    Dim X As Integer = divisorWidth
                    For i = 0 To ModifiedResult.NextPoint - 1
                        pp(i).X = X
                        X += SinglePointWidth
                        pp(i).Y = (ZeroPixel) - CInt(ModifiedResult.SyncPeriods(i) / divisorHeight)
                    Next
                    Dim LastMeasured As Point = Point.Empty
                    If ModifiedResult.NextPoint <> 0 Then
                        LastMeasured = pp(ModifiedResult.NextPoint - 1)
                    End If
                    For i = ModifiedResult.NextPoint To (Main.ExpRegPoints - 1)
                        pp(i) = LastMeasured
                    Next
                    gr.DrawLines(dPenAnyColor, pp)
                End If
            End If
        End If
        LockedTrace("<< mcFF_Paint", swTraceType.Graphics)
    End Sub
    ''' <summary>
    ''' Draws grid lines every grid step, aligned so one falls on the zero row: the first is at
    ''' ZeroPixel Mod step. Example: zero 100 and step 20 give lines at 0, 20, 40 and so on down to
    ''' the bottom.
    ''' </summary>
    Private Sub mcGridY_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcGridY.Paint
        LockedTrace(">> mcGridY_Paint", swTraceType.Graphics)
        Dim YScale As Integer
        Dim gr As Graphics
        Dim AddPx As Integer
        Dim pnl As Panel = sender
        Dim ZeroPixel As Integer = Info_FFZeroPixel()
        gr = e.Graphics ' draw grid
        YScale = mdlMultiChart.Info_FFScaleYGridStep(Me.mcFF)
        AddPx = ZeroPixel Mod YScale
        ' Do...Loop Until draws at least one line even for a very low panel.
        Do
            gr.DrawLine(dPenBlack, 0, AddPx, pnl.ClientSize.Width - 1, AddPx)
            AddPx += YScale
        Loop Until AddPx >= (Me.mcFF.ClientSize.Height) ' align mcFF.height and pnl.height is done outside, as mcSyncScaleY_paint() also uses Info_FFZeroPixel() func 
        LockedTrace("<< mcGridY_Paint", swTraceType.Graphics)
    End Sub
    ''' <summary>
    ''' Serves mcSyncScaleY and, through AddHandler, each LC scale, whose channel is found by its
    ''' position in mcLCScaleY. Each grid line is labelled with factor × (zero - y); for example
    ''' 0.05 per pixel, zero 100 and y 60 give 2. The unit is drawn at the bottom.
    ''' </summary>
    Private Sub mcSyncScaleY_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcSyncScaleY.Paint
        LockedTrace(">> mcSyncScaleY_Paint", swTraceType.Graphics)
        Dim YScale As Integer
        Dim gr As Graphics
        Dim AddPx As Integer
        Dim pnl As Panel = sender
        Dim ZeroPixel As Integer
        Dim ch As Integer
        Dim kSignalPerPixel As Double
        gr = e.Graphics ' draw grid
        ZeroPixel = Info_FFZeroPixel()
        YScale = mdlMultiChart.Info_FFScaleYGridStep(Me.mcFF)
        AddPx = ZeroPixel Mod YScale
        sFormat.Alignment = StringAlignment.Far
        dPenDarkGray.DashStyle = Drawing2D.DashStyle.Dot
        ch = 0
        If Me.mcViewMode = MultiChartViewMode.mcLCChart Then ch = Array.IndexOf(Me.mcLCScaleY, pnl)
        sBrushAnyColor.Color = IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcLCColor(ch), Me.mcSyncColor)
        kSignalPerPixel = IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcLCSignalPerPixel(ch), Me.mcSyncSignalPerPixel)
        Do
            gr.DrawLine(dPenDarkGray, 0, AddPx, pnl.ClientSize.Width - 1, AddPx)
            gr.DrawString(DoubleToFixLenString(kSignalPerPixel * (ZeroPixel - AddPx)), _
                pnl.Font, sBrushAnyColor, pnl.Width - 1, (AddPx - YScale \ 2), sFormat)
            AddPx += YScale
        Loop Until AddPx >= (Me.mcFF.ClientSize.Height) ' align mcFF.height and pnl.height is done outside, as Field Panels (mcFF, mcGridY, so mcSyncScaleY too) are all the same height and the difference applies to GridX only
        gr.DrawString(IIf(Me.mcViewMode = MultiChartViewMode.mcLCChart, Me.mcLCUserUnit(ch), Me.mcSyncUserUnit), pnl.Font, sBrushAnyColor, pnl.Width, (pnl.ClientSize.Height - YScale), sFormat)
        LockedTrace("<< mcSyncScaleY_Paint", swTraceType.Graphics)
    End Sub
#End Region
#Region "------- Stat Info -------"
    ''' <summary>
    ''' Only the stat view is drawn here: for each shown channel, a frequency in Hz and per minute
    ''' is right aligned to the width of a sample string, with name, unit and amplitude to the
    ''' right, separated by lines. Example: 1.25 Hz is shown as 75/min.
    ''' </summary>
    Private Sub MultiChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim swItemText As String = "Node"
        ' Any view value below 0 is labelled Node in the trace text.
        If mcViewMode >= 0 Then
            swItemText = sMultiChartViewMode(mcViewMode)
        End If

        LockedTrace(">> MultiChart_Paint=" & swItemText, swTraceType.Graphics)
        Select Case Me.mcViewMode
            Case MultiChartViewMode.mcLCChart
            Case MultiChartViewMode.mcStat
                Dim mcStat As MultiChart = CType(sender, MultiChart)
                Dim gr As Graphics = e.Graphics
                Dim ch As Integer = 0
                Dim fSize As Size = Info_MeasurePanelText(mcStat, "-0,00E-0/min.  ")
                Dim fTop As Integer = Me.pnlBar.Height + 2
                Dim Freq As Double
                dPenDarkGray.DashStyle = Drawing2D.DashStyle.Solid
                gr.DrawLine(dPenDarkGray, 0, fTop, mcStat.ClientSize.Width - 1, fTop)
                fTop += 2
                ' Do...Loop Until visits channel 0 first and stops after the upper bound of LC.
                Do
                    If Me.mcLCShowChannel(ch) Then
                        ' draw frequencies
                        If mcFrequencySource <> MultiChartFrequencySource.mcNone Then
                            sBrushAnyColor.Color = Color.Black
                            sFormat.Alignment = StringAlignment.Far
                            If mcFrequencySource = MultiChartFrequencySource.mcResults Then
                                Freq = mcpReg.Frequency(ch)
                            Else
                                Freq = LC(ch).FD.Frequency
                            End If
                            gr.DrawString(DoubleToFixLenString(Freq) & " Hz  ", mcStat.Font, sBrushAnyColor, fSize.Width, fTop, sFormat)
                        End If
                        ' LogicalChannelFullName
                        sBrushAnyColor.Color = Me.mcLCColor(ch)
                        sFormat.Alignment = StringAlignment.Near
                        gr.DrawString(LC(ch).Name & ", " & LC(ch).UserUnit, mcStat.Font, sBrushAnyColor, fSize.Width, fTop, sFormat)
                        fTop += fSize.Height
                        If mcFrequencySource <> MultiChartFrequencySource.mcNone Then
                            sBrushAnyColor.Color = Color.Black
                            sFormat.Alignment = StringAlignment.Far
                            If mcFrequencySource = MultiChartFrequencySource.mcResults Then
                                Freq = mcpReg.Frequency(ch)
                            Else
                                Freq = LC(ch).FD.Frequency
                            End If
                            gr.DrawString(CStr(CInt(Freq * 60)) & "/min.  ", mcStat.Font, sBrushAnyColor, fSize.Width, fTop, sFormat)
                        End If
                        ' amplitude is xxx user_units_full
                        If mcpReg IsNot Nothing Then
                            sBrushAnyColor.Color = Color.Black
                            sFormat.Alignment = StringAlignment.Near
                            gr.DrawString("amplitude is" & " " & DoubleToFixLenString(mcpReg.Amplitude(ch)) & " " & LC(ch).UserUnit, _
                                mcStat.Font, sBrushAnyColor, fSize.Width, fTop, sFormat)
                        End If
                        fTop += fSize.Height + 1
                        gr.DrawLine(dPenDarkGray, 0, fTop, mcStat.ClientSize.Width - 1, fTop)
                        fTop += 2
                    End If ' mcLCShowChannel
                    ch += 1
                Loop Until ch > LC.GetUpperBound(0)
            Case Else
        End Select
        LockedTrace("<< MultiChart_Paint=" & swItemText, swTraceType.Graphics)
    End Sub
#End Region
#Region "------- IRS and Measures related functions -------"
    ''' <summary>
    ''' Follows keyboard row changes by broadcasting the new row. The comparison with the stored
    ''' position stops a loop, because ViewFinder_Action_Handler sets CurrentCell, which raises this
    ''' event again with the same row.
    ''' </summary>
    Private Sub mcAnyDataGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mcLCDataGrid.CurrentCellChanged, mcSyncDataGrid.CurrentCellChanged
        Dim dg As DataGrid = sender
        If dg.CurrentRowIndex >= 0 Then
            If Me.mcViewMode = MultiChartViewMode.mcLCDataGrid AndAlso Me.mcVFRegPresent AndAlso Me.mcVFRegX <> dg.CurrentRowIndex Then
                RaiseEvent ViewFinder_Action(VF_Action.vfNewPoint, dg.CurrentRowIndex, VF_Type.vfRegistration)
            ElseIf Me.mcViewMode = MultiChartViewMode.mcSyncDataGrid AndAlso Me.mcVFSyncPresent AndAlso Me.mcVFSyncX <> dg.CurrentRowIndex Then
                RaiseEvent ViewFinder_Action(VF_Action.vfNewPoint, dg.CurrentRowIndex, VF_Type.vfSyncPeriods)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clicks on cells or row headers work like those on mcFF: a left single click shows the marker
    ''' here and moves it, a right single click hides it only here, and double clicks set or remove
    ''' it through the broadcast.
    ''' </summary>
    Private Sub mcAnyDataGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mcLCDataGrid.MouseDown, mcSyncDataGrid.MouseDown
        Dim dg As DataGrid = sender
        Dim myHitTest As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)
        If myHitTest.Type = DataGrid.HitTestType.Cell Or myHitTest.Type = DataGrid.HitTestType.RowHeader Then
            Dim VFtype As VF_Type = IIf(Me.mcViewMode = MultiChartViewMode.mcLCDataGrid, VF_Type.vfRegistration, VF_Type.vfSyncPeriods)
            If e.Clicks = 1 Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If Me.mcViewMode = MultiChartViewMode.mcLCDataGrid Then
                        Me.mcVFRegPresent = True
                    Else
                        Me.mcVFSyncPresent = True
                    End If

                    RaiseEvent ViewFinder_Action(VF_Action.vfNewPoint, myHitTest.Row, VFtype)

                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    If Me.mcViewMode = MultiChartViewMode.mcLCDataGrid Then
                        Me.mcVFRegPresent = False
                    Else
                        Me.mcVFSyncPresent = False
                    End If
                    dg.UnSelect(IIf(Me.mcViewMode = MultiChartViewMode.mcLCDataGrid, Me.mcVFRegX, Me.mcVFSyncX))
                End If

            ElseIf e.Clicks = 2 Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    RaiseEvent ViewFinder_Action(VF_Action.vfAllSet, myHitTest.Row, VFtype)

                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    RaiseEvent ViewFinder_Action(VF_Action.vfAllRemove, 0, VFtype)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mono's DataGrid never raises Paint, so a grid that is invalidated gets its table brought up
    ''' to date here, once the work that invalidated it is done.
    ''' </summary>
    Private Sub mcAnyDataGrid_Invalidated(ByVal sender As Object, ByVal e As InvalidateEventArgs) Handles mcLCDataGrid.Invalidated, mcSyncDataGrid.Invalidated
        ' BeginInvoke runs the fill after the current message is handled, and it needs a window
        ' handle, so nothing is queued before the grid is created.
        If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf MultiChart_FillTables))
    End Sub
    ''' <summary>
    ''' Refills only when the shown result differs from the last one written or its point count
    ''' changed, so repeated invalidations of unchanged data do no table work.
    ''' </summary>
    Private Sub MultiChart_FillTables()
        If mcViewMode = MultiChartViewMode.mcLCDataGrid AndAlso ((LastpReg IsNot mcpReg) OrElse ((mcpReg IsNot Nothing) AndAlso (mcpReg.UserDataPoints <> LastpRegNextPoint))) Then
            MultiChart_FillRegistrationTable(Me)
        ElseIf mcViewMode = MultiChartViewMode.mcSyncDataGrid AndAlso ((LastpSync IsNot mcpSync) OrElse ((mcpSync IsNot Nothing) AndAlso (mcpSync.NextPoint <> LastpSyncNextPoint))) Then
            MultiChart_FillSyncPeriodsTable(Me)
        End If
    End Sub
    Private Sub mcLCDataGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcLCDataGrid.Paint
        LockedTrace(">> mcLCDataGrid_Paint", swTraceType.Graphics)
        MultiChart_FillTables()
        ' Selecting the marker row after the fill keeps it highlighted when rows are rewritten.
        If mcVFRegPresent Then Me.mcLCDataGrid.Select(mcVFRegX)
        LockedTrace("<< mcLCDataGrid_Paint", swTraceType.Graphics)
    End Sub
    Private Sub mcSyncDataGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mcSyncDataGrid.Paint
        LockedTrace(">> mcSyncDataGrid_Paint", swTraceType.Graphics)
        MultiChart_FillTables()
        If mcVFSyncPresent Then Me.mcSyncDataGrid.Select(mcVFSyncX)
        LockedTrace("<< mcSyncDataGrid_Paint", swTraceType.Graphics)
    End Sub
    ''' <summary>
    ''' Writes the registration result into the shared table incrementally: for the same result only
    ''' rows from the last filled count onward are written, otherwise rows are written from 0, and
    ''' rows beyond a shorter new result are blanked. Rows are overwritten by index, never added, so
    ''' tblMemReg must already hold a row for each point index.
    ''' </summary>
    Private Shared Sub MultiChart_FillRegistrationTable(ByVal mc As MultiChart)
        '''''''''''''''''''''''''''''''''''''''''''
        ' This subroutine does not check whether the Registration table is actually present or not,
        ' It just does it's stuff, supposing that all necessary events are taken care of "client-side"
        '''''''''''''''''''''''''''''''''''''''''''
        Dim row As Integer
        Dim end_row As Integer
        Dim clear_end_row As Integer
        Dim LastChannelColumn As Integer
        Dim col As Integer
        Dim StartFromBeginning As Integer
        Dim pReg As Experiment_Result = mc.mcpReg
        Dim tblReg As DataTable = tblMemReg
        Dim row_data As DataRow
        LastChannelColumn = Main.LC.GetUpperBound(0)
        ' 1) find out might rows of Last Result can be re-used for pReg
        If pReg IsNot Nothing AndAlso LastpReg Is pReg Then
            StartFromBeginning = 0 ' keep same Result and ReuseLines
        Else
            StartFromBeginning = 1 ' rebuild list from scratch
        End If
        ' Example: the same result grown from 100 to 150 points writes rows 100 to 149; a new
        ' result of 80 points after 150 writes rows 0 to 79 and blanks 80 to 149.
        row = IIf(StartFromBeginning, 0, LastpRegNextPoint)
        end_row = 0
        If pReg IsNot Nothing Then end_row = pReg.UserDataPoints
        ' Must read LastpRegNextPoint before it is overwritten; -1 makes the blanking loop empty
        ' when nothing shrank.
        clear_end_row = IIf(end_row >= LastpRegNextPoint, -1, LastpRegNextPoint - 1)
        LastpRegNextPoint = end_row ' may save some time in some future
        ' modify LastpRegNextPoint AFTER theline above and BEFORE following updates  !!!!
        LastpReg = mc.mcpReg
        ' 2) refill table
        tblReg.BeginLoadData()
        Dim sTime As String = GridCellRightBlanks & mc.mcLCScaleXUnit
        For row = row To end_row - 1 ' Curcell is not taken into account for current row, must be updated in mcLCDataGrid_Paint() !!!!
            row_data = tblReg.Rows(row)
            row_data.BeginEdit()
            ' Time of the point is row × Duration / ExpRegPoints; for example Duration 1000,
            ' ExpRegPoints 256 and row 128 give 500.
            row_data(0) = DoubleToFixLenString((row * pReg.Duration) / Main.ExpRegPoints) & sTime
            For col = 0 To LastChannelColumn
                row_data(col + 1) = DoubleToFixLenString(pReg.UserData(col, row)) & GridCellRightBlanks & mc.mcLCUserUnit(col)
            Next
            row_data.EndEdit()
            LockedTrace("", swTraceType.Graphics)
        Next
        ' when Empty value is reached -> clear the REST of the table
        For row = end_row To clear_end_row
            row_data = tblReg.Rows(row)
            row_data.BeginEdit()
            For col = 0 To LastChannelColumn + 1
                row_data(col) = ""
            Next
            row_data.EndEdit()
            LockedTrace("", swTraceType.Graphics)
        Next
        tblReg.EndLoadData()
        tblReg.AcceptChanges() ' For DataGrid to be aware about the changes
    End Sub
    ''' <summary>
    ''' Writes sync periods into the shared table in the same incremental way, adding the running
    ''' time since the start. When resuming, the periods of rows already written are summed first so
    ''' the time offset of the first new row is correct.
    ''' </summary>
    Private Shared Sub MultiChart_FillSyncPeriodsTable(ByVal mc As MultiChart)
        '''''''''''''''''''''''''''''''''''''''''''
        ' This subroutine does not check whether the Registration table is actually present or not,
        ' It just does it's stuff, supposing that all necessary events are taken care of "client-side"
        '''''''''''''''''''''''''''''''''''''''''''
        Dim row As Integer
        Dim start_row As Integer
        Dim col As Integer
        Dim end_row As Integer
        Dim clear_end_row As Integer
        Dim StartFromBeginning As Integer
        Dim pSync As Experiment_Result = mc.mcpSync
        Dim ShiftTimeMicroseconds As Integer
        Dim tblMem As DataTable = tblMemSync
        Dim row_data As DataRow
        ' 1) find out might rows of Last Result can be re-used for pReg
        If pSync IsNot Nothing AndAlso LastpSync Is pSync Then
            StartFromBeginning = 0 ' keep same Result and ReuseLines
        Else
            StartFromBeginning = 1 ' rebuild list from scratch
        End If
        start_row = IIf(StartFromBeginning, 0, LastpSyncNextPoint)
        end_row = 0
        If pSync IsNot Nothing Then
            end_row = pSync.NextPoint
        End If
        clear_end_row = IIf(end_row >= LastpSyncNextPoint, -1, LastpSyncNextPoint - 1)
        LastpSyncNextPoint = end_row ' may save some time in some future
        ' modify LastpSyncNextPoint AFTER theline above and BEFORE following updates  !!!!
        LastpSync = mc.mcpSync
        ' 2) refill table
        tblMem.BeginLoadData()
        ShiftTimeMicroseconds = 0
        For row = 0 To start_row - 1
            ' Periods are multiplied by 1000 and accumulated as whole microseconds, matching the "
            ' mks" column.
            ShiftTimeMicroseconds += CInt(pSync.SyncPeriods(row) * 1000)
        Next
        For row = start_row To end_row - 1 ' Curcell is not taken into account for current row, must be updated in mcLCDataGrid_Paint() !!!!
            row_data = tblMem.Rows(row)
            row_data.BeginEdit()
            ' Only whole seconds of the offset are added to the start date; for example four
            ' periods of 400 give 1,600,000 microseconds, which adds 1 second.
            row_data(0) = DateAdd(DateInterval.Second, ShiftTimeMicroseconds \ 1000000, pSync.StartedDate)
            ' The start-shift column is StartedAt plus the accumulated offset, with digit
            ' grouping.
            row_data(1) = Format(pSync.StartedAt + ShiftTimeMicroseconds, "#,###,##0") & " mks"
            row_data(2) = DoubleToFixLenString(pSync.SyncPeriods(row)) & GridCellRightBlanks & mc.mcSyncUserUnit
            row_data.EndEdit()
            LockedTrace("", swTraceType.Graphics)
            ShiftTimeMicroseconds += CInt(pSync.SyncPeriods(row) * 1000)
        Next
        ' when Empty value is reached -> clear the REST of the table
        For row = end_row To clear_end_row
            row_data = tblMem.Rows(row)
            row_data.BeginEdit()
            For col = 0 To 2
                row_data(col) = ""
                LockedTrace("", swTraceType.Graphics)
            Next
            row_data.EndEdit()
        Next
        LockedTrace("==mcSyncDataGrid_Paint: before tbl.EndLoadData()->tbl.AcceptChanges", swTraceType.Graphics)
        tblMem.EndLoadData()
        tblMem.AcceptChanges() ' For DataGrid to be aware about the changes
    End Sub
    ''' <summary>
    ''' VB allows RaiseEvent only inside the declaring class, so code outside uses this to broadcast
    ''' a position change to all charts.
    ''' </summary>
    Public Shared Sub MultiChart_RaiseEvent_ViewFinderAction(ByVal Action As VF_Action, ByVal NewX As Integer, ByVal vfType As VF_Type)
        RaiseEvent ViewFinder_Action(Action, NewX, vfType)
    End Sub
#End Region

End Class
