Option Strict Off
Option Explicit On

''' <summary>
''' Edits one experiment step. The callers fill ExpStep with .Parameters, show the dialog and take
''' ExpStep back when Is_Changed is True. Every field goes through Experiment_Step's text property
''' of the same name, so the step's own checks and messages apply.
''' </summary>
Public Class frmStep
    Inherits System.Windows.Forms.Form

    Public ExpStep As New Experiment_Step(1)
    Public Is_Changed As Boolean = False

    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtStepNumber As TextBox
    Friend WithEvents cmbSyncSource As ComboBox
    Private grpOutput(1) As GroupBox
    Private cmbPeriodOrFreq(1) As ComboBox

    ''' <summary>
    ''' The fields in the order OK assigns them, so that each property finds the ones its checks
    ''' depend on already set: type before duration, modes before what they enable, RegDuration,
    ''' RegSync and RegDelay before RegPeriod, SyncMode and SyncSource before SyncLevel, the pulse
    ''' type before its width, the width before its period or frequency, and period, quantity and
    ''' sync before the series period.
    ''' </summary>
    Private FieldProperty As New Collections.Generic.List(Of String)
    Private FieldControl As New Collections.Generic.List(Of Control)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim grp As GroupBox, ch As Integer

        grp = NewGroup("Step", 0, 0, 190)
        txtStepNumber = AddField(grp, "Step Number:", "StepNumber", New TextBox)
        AddField(grp, "End of Step:", "StepType", NewList(tStepType))
        AddField(grp, "Step Duration, sec:", "StepDuration", New TextBox)
        AddField(grp, "User's Text:", "StepText", New TextBox)

        grp = NewGroup("Registration", 0, 195, 215)
        AddField(grp, "Mode:", "RegMode", NewList(tMode))
        AddField(grp, "Quantity:", "RegQuantity", New TextBox)
        AddField(grp, "Duration, ms:", "RegDuration", New TextBox)
        AddField(grp, "Synchronous:", "RegSync", New CheckBox)
        AddField(grp, "Start Delay, ms:", "RegDelay", New TextBox)
        AddField(grp, "Period, sec:", "RegPeriod", New TextBox)

        grp = NewGroup("Synchronization", 1, 0, 245)
        AddField(grp, "Mode:", "SyncMode", NewList(tMode))
        cmbSyncSource = AddField(grp, "Source:", "SyncSource", NewList(New String() {}))
        AddField(grp, "Level:", "SyncLevel", New TextBox)
        AddField(grp, "Edge:", "SyncEdge", NewList(tEdgeType))
        AddField(grp, "Store Periods:", "SyncStorePeriods", New CheckBox)
        AddField(grp, "Timeout, sec:", "SyncTimeout", New TextBox)

        grp = NewGroup("Frequency Detector", 1, 250, 160)
        AddField(grp, "Sample Period, mks:", "FrequencySamplePeriod", New TextBox)
        AddField(grp, "Periods:", "FrequencyPeriods", New TextBox)

        For ch = 0 To 1
            grp = NewGroup("", 2 + ch, 0, 410)
            grpOutput(ch) = grp
            AddField(grp, "Mode:", "PulseMode" & ch, NewList(tMode))
            AddField(grp, "Pulse Type:", "PulseType" & ch, NewList(tPulseType))
            AddField(grp, "Width, mks:", "PulseWidth" & ch, New TextBox)
            AddField(grp, "Amplitude:", "PulseAmplitude" & ch, New TextBox)
            cmbPeriodOrFreq(ch) = NewList(New String() {"Period, mks:", "Frequency, Hz:"})
            AddField(grp, cmbPeriodOrFreq(ch), "PulsePeriod" & ch, New TextBox)
            AddField(grp, "Series Quantity:", "PulseSeriesQuantity" & ch, New TextBox)
            AddField(grp, "Synchronous:", "PulseSync" & ch, New CheckBox)
            AddField(grp, "Start Delay, ms:", "PulseDelay" & ch, New TextBox)
            AddField(grp, "Series Period, ms:", "PulseSeriesPeriod" & ch, New TextBox)
            AddField(grp, "Series Type:", "PulseSeriesType" & ch, NewList(tSeriesType))
        Next ch

        btnOK = New Button
        btnOK.Text = "OK"
        btnOK.Location = New Point(4 * 250 - 180, 420)
        btnCancel = New Button
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.Location = New Point(4 * 250 - 90, 420)
        Me.Controls.Add(btnOK)
        Me.Controls.Add(btnCancel)

        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(4 * 250 + 5, 452)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Step"
    End Sub

    Private Function NewGroup(ByVal Caption As String, ByVal Column As Integer, ByVal Top As Integer, ByVal Height As Integer) As GroupBox
        Dim grp As New GroupBox
        grp.Text = Caption
        grp.Location = New Point(5 + 250 * Column, 5 + Top)
        grp.Size = New Size(245, Height)
        Me.Controls.Add(grp)
        Return grp
    End Function

    Private Function NewList(ByVal Items() As String) As ComboBox
        Dim cmb As New ComboBox
        cmb.DropDownStyle = ComboBoxStyle.DropDownList
        Load_Combo(cmb, Items)
        Return cmb
    End Function

    ''' <summary>
    ''' Puts a caption (a text or a control) and the field's control on the next row of the group.
    ''' </summary>
    Private Function AddField(ByVal grp As GroupBox, ByVal Caption As Object, ByVal PropertyName As String, ByVal Field As Control) As Control
        Dim top As Integer = 18 + 26 * (grp.Controls.Count \ 2)
        Dim cap As Control = TryCast(Caption, Control)
        If cap Is Nothing Then
            cap = New Label
            cap.Text = CStr(Caption)
        End If
        cap.Location = New Point(6, top + 2)
        cap.Size = New Size(115, 20)
        Field.Location = New Point(124, top)
        Field.Size = New Size(115, 20)
        Field.TabIndex = FieldControl.Count
        Field.Name = PropertyName
        grp.Controls.Add(cap)
        grp.Controls.Add(Field)
        FieldProperty.Add(PropertyName)
        FieldControl.Add(Field)
        Return Field
    End Function

    ''' <summary>
    ''' Runs each time the dialog is shown, as the one form serves every edit.
    ''' </summary>
    Private Sub frmStep_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Not Visible Then Exit Sub
        Dim i As Integer
        Is_Changed = False
        Dim names(LastChannel) As String
        For i = 0 To LastChannel
            names(i) = LC(i).Name
        Next i
        Load_Combo(cmbSyncSource, names)
        grpOutput(0).Text = LC(FirstOutputChannel).Name
        grpOutput(1).Text = LC(FirstOutputChannel + 1).Name
        cmbPeriodOrFreq(0).SelectedIndex = 0
        cmbPeriodOrFreq(1).SelectedIndex = 0

        For i = 0 To FieldControl.Count - 1
            Dim value As String
            If FieldProperty(i) = "StepDuration" Then
                value = ExpStep.StepDuration(False)
            Else
                value = CStr(CallByName(ExpStep, FieldProperty(i), CallType.Get))
            End If
            If TypeOf FieldControl(i) Is ComboBox Then
                ' Lists show the getter's text; SyncSource gives the index itself.
                Dim cmb As ComboBox = CType(FieldControl(i), ComboBox)
                Dim ind As Integer = cmb.Items.IndexOf(value)
                If ind = -1 AndAlso IsNumeric(value) Then ind = CInt(value)
                cmb.SelectedIndex = CInt(IIf(ind < cmb.Items.Count, ind, -1))
            ElseIf TypeOf FieldControl(i) Is CheckBox Then
                CType(FieldControl(i), CheckBox).Checked = CBool(value)
            Else
                FieldControl(i).Text = value
            End If
        Next i
        txtStepNumber.Focus()
    End Sub

    ''' <summary>
    ''' Assigns every field in order to a copy of the step. Returns the control whose value was
    ''' refused, with the property's message, or Nothing when all were taken.
    ''' </summary>
    Private Function Assign_Fields(ByVal st As Experiment_Step, ByRef Message As String) As Control
        Dim i As Integer
        For i = 0 To FieldControl.Count - 1
            Dim value As String
            If TypeOf FieldControl(i) Is ComboBox Then
                value = CStr(CType(FieldControl(i), ComboBox).SelectedIndex)
            ElseIf TypeOf FieldControl(i) Is CheckBox Then
                value = CStr(CType(FieldControl(i), CheckBox).Checked)
            Else
                value = FieldControl(i).Text
            End If
            Try
                Select Case FieldProperty(i)
                    Case "StepDuration"
                        ' Only a step that ends by its duration needs one.
                        st.StepDuration(st.Data.StepType = stStepType.Step_Duration_Controlled) = value
                    Case "PulsePeriod0", "PulsePeriod1"
                        Dim ch As Integer = CInt(Strings.Right(FieldProperty(i), 1))
                        CallByName(st, CStr(IIf(cmbPeriodOrFreq(ch).SelectedIndex = 1, "PulseFreq", "PulsePeriod")) & ch, CallType.Let, value)
                    Case Else
                        CallByName(st, FieldProperty(i), CallType.Let, value)
                End Select
            Catch ex As Exception
                ' The late-bound call may wrap the property's own error.
                While ex.InnerException IsNot Nothing
                    ex = ex.InnerException
                End While
                Message = ex.Message
                Return FieldControl(i)
            End Try
        Next i
        Return Nothing
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim st As New Experiment_Step(0)
        st.Parameters = ExpStep
        Dim Message As String = ""
        Dim Field As Control = Assign_Fields(st, Message)
        If Field IsNot Nothing Then
            MsgBox(Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
            Field.Focus()
            Exit Sub
        End If
        ExpStep.Parameters = st
        Is_Changed = True
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
