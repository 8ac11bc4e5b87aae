Option Strict Off
Option Explicit On

''' <summary>
''' Edits one logical channel. ChannelOptions_Edit puts the channel's data into chn, shows the
''' dialog and copies chn.Data back when Is_Changed is True.
''' </summary>
Public Class frmLogicalChannel
    Inherits System.Windows.Forms.Form

    Public chn As New Logical_Channel(0, 0)
    Public Is_Changed As Boolean = False

    Friend WithEvents lblPhisicalName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents txtADCChannelNumber As TextBox
    Friend WithEvents cmbADCChannelRange As ComboBox
    Friend WithEvents txtUserLevelOf0 As TextBox
    Friend WithEvents txtUserUnit As TextBox
    Friend WithEvents txtUnitsPerVolt As TextBox
    Friend WithEvents txtADCChannelThreshold As TextBox
    Friend WithEvents lblUserRange As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim i As Integer
        Me.lblPhisicalName = New Label
        Me.txtName = New TextBox
        Me.txtADCChannelNumber = New TextBox
        Me.cmbADCChannelRange = New ComboBox
        Me.txtUserLevelOf0 = New TextBox
        Me.txtUserUnit = New TextBox
        Me.txtUnitsPerVolt = New TextBox
        Me.txtADCChannelThreshold = New TextBox
        Me.lblUserRange = New Label
        Me.btnOK = New Button
        Me.btnCancel = New Button

        ' The range labels follow ADCMaxLevels, so an item's index is the range number.
        Me.cmbADCChannelRange.DropDownStyle = ComboBoxStyle.DropDownList
        For i = 0 To mdlDAQ.ADCMaxLevels.GetUpperBound(0)
            Me.cmbADCChannelRange.Items.Add("±" & CStr(mdlDAQ.ADCMaxLevels(i)) & " V")
        Next i

        Dim captions() As String = {"Channel:", "Name:", "ADC Channel Number:", "ADC Input Range:", "Level of 0, V:", _
            "User's Unit:", "Units per Volt:", "Frequency Detector Threshold:", "User's Range:"}
        Dim fields() As Control = {lblPhisicalName, txtName, txtADCChannelNumber, cmbADCChannelRange, txtUserLevelOf0, _
            txtUserUnit, txtUnitsPerVolt, txtADCChannelThreshold, lblUserRange}
        For i = 0 To fields.GetUpperBound(0)
            Dim lbl As New Label
            lbl.Text = captions(i)
            lbl.Location = New Point(8, 12 + 28 * i)
            lbl.Size = New Size(176, 20)
            Me.Controls.Add(lbl)
            fields(i).Location = New Point(188, 10 + 28 * i)
            fields(i).Size = New Size(180, 20)
            fields(i).TabIndex = i
            Me.Controls.Add(fields(i))
        Next i

        Me.btnOK.Text = "OK"
        Me.btnOK.Location = New Point(188, 12 + 28 * fields.Length)
        Me.btnOK.TabIndex = fields.Length
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = DialogResult.Cancel
        Me.btnCancel.Location = New Point(288, 12 + 28 * fields.Length)
        Me.btnCancel.TabIndex = fields.Length + 1
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)

        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(380, 50 + 28 * fields.Length)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Logical Channel"
    End Sub

    ''' <summary>
    ''' Runs each time the dialog is shown, as the one form serves every edit.
    ''' </summary>
    Private Sub frmLogicalChannel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Not Visible Then Exit Sub
        Is_Changed = False
        With chn
            lblPhisicalName.Text = .PhisicalName
            txtName.Text = .Name
            txtADCChannelNumber.Text = CStr(.Data.ADCChannelNumber + 1)
            cmbADCChannelRange.SelectedIndex = .Data.ADCChannelRange
            txtUserLevelOf0.Text = .UserLevelOf0
            txtUserUnit.Text = .UserUnit
            txtUnitsPerVolt.Text = .UnitsPerVolt
            txtADCChannelThreshold.Text = .ADCChannelThreshold
            lblUserRange.Text = .Get_UserRange()
        End With
        txtName.Focus()
    End Sub

    ''' <summary>
    ''' Assigns every field to a copy of chn in the order Logical_Channel asks for. Returns the
    ''' control whose value was refused, with the property's message, or Nothing when all were taken.
    ''' </summary>
    Private Function Assign_Fields(ByVal c As Logical_Channel, ByRef Message As String) As Control
        Dim Field As Control = txtName
        Try
            c.Name = txtName.Text
            Field = txtADCChannelNumber
            ' Shown 1-based, as the Options grid shows it.
            Dim num As Integer
            If Integer.TryParse(Trim(txtADCChannelNumber.Text), num) Then c.ADCChannelNumber = CStr(num - 1) Else c.ADCChannelNumber = txtADCChannelNumber.Text
            Field = cmbADCChannelRange
            c.ADCChannelRange = CStr(cmbADCChannelRange.SelectedIndex)
            Field = txtUserLevelOf0
            c.UserLevelOf0 = txtUserLevelOf0.Text
            Field = txtUserUnit
            c.UserUnit = txtUserUnit.Text
            Field = txtUnitsPerVolt
            c.UnitsPerVolt = txtUnitsPerVolt.Text
            ' The threshold is bounded by the user range, so it goes after the scaling.
            Field = txtADCChannelThreshold
            c.ADCChannelThreshold = txtADCChannelThreshold.Text
        Catch ex As Exception
            Message = ex.Message
            Return Field
        End Try
        Return Nothing
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim c As New Logical_Channel(chn.Data.Type, chn.Data.Number)
        c.Data = chn.Data
        Dim Message As String = ""
        Dim Field As Control = Assign_Fields(c, Message)
        If Field IsNot Nothing Then
            MsgBox(Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Me.Text)
            Field.Focus()
            Exit Sub
        End If
        chn.Data = c.Data
        Is_Changed = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Fields_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtADCChannelNumber.TextChanged, _
        cmbADCChannelRange.SelectedIndexChanged, txtUserLevelOf0.TextChanged, txtUserUnit.TextChanged, txtUnitsPerVolt.TextChanged
        ' Shows the user range that the values typed so far give. Fill_DataRow also moves the
        ' range list while the dialog is hidden; there is nothing to show then.
        If Not Visible Then Exit Sub
        Dim c As New Logical_Channel(chn.Data.Type, chn.Data.Number)
        c.Data = chn.Data
        Assign_Fields(c, "")
        lblUserRange.Text = c.Get_UserRange()
    End Sub

End Class
