''' <summary>
''' Drives the logical-channel dialog from the Options tab and checks where an edit lands. Each test
''' selects a grid row, queues handlers for the dialogs the menu command will open, clicks the
''' command, then inspects the channel object, the channels table, the channel combo and the changed
''' label. Ui.Dialogs records each dialog's caption or message text in the order shown, so the tests
''' can also check which dialogs appeared and in what order.
''' </summary>
<Collection("Program")>
Public Class ChannelTests

    ''' <summary>
    ''' Blank resets the channel names to their defaults, which the second test relies on ("LC
    ''' Input-3"). The current row chooses which channel mnuEditChannelOptions opens, so
    ''' SelectChannel(1) edits LC(1).
    ''' </summary>
    Private Shared Sub SelectChannel(ByVal row As Integer)
        Experiments.Blank()
        fResponse.tabResponse.SelectedTab = fResponse.tbpOptions
        fResponse.dgrChannels.CurrentRowIndex = row
    End Sub

    <Fact>
    Public Sub Edit_RenamesAndRescalesTheChannelEverywhere()
        Ui.Run(Sub() SelectChannel(1))
        Ui.ClearDialogs()
        Ui.Expect(Fill(Of frmLogicalChannel)(
            Sub(f)
                f.txtName.Text = "Force"
                f.txtUserUnit.Text = "N"
                f.txtUnitsPerVolt.Text = "2.5"
                f.cmbADCChannelRange.SelectedIndex = 1
            End Sub, "OK"))
        Ui.Run(Sub() fResponse.mnuEditChannelOptions.PerformClick())
        Ui.Run(Sub()
                   Assert.Equal("Force", LC(1).Name)
                   Dim row As DataRow = fResponse.dstExperiment.Tables(1).Rows(1)
                   Assert.Equal("Input-2", row(0))
                   Assert.Equal("Force", row(1))
                   ' The range at index 1 shows as ±2.5 V in column 4.
                   Assert.Equal("±2.5 V", row(4))
                   Assert.Equal("N", row(6))
                   ' The user-unit range is units per volt times the ADC range: 2.5 × ±2.5 V gives
                   ' -6.25..6.25 N.
                   Assert.Equal("-6.25..6.25 N", row(8))
                   ' The channel combos list each channel as "name, unit", so they pick up the
                   ' rename as well.
                   Assert.Equal("Force, N", cmbChannel(0).Items(1).ToString)
                   Assert.Equal("Is Changed", fResponse.lblChanged.Text)
               End Sub)
        Assert.Equal(New String() {"Logical Channel"}, Ui.Dialogs.ToArray)
    End Sub

    <Fact>
    Public Sub Edit_RefusedValueKeepsTheDialogOpenAndCancelChangesNothing()
        Dim stillOpen As Boolean
        Ui.Run(Sub() SelectChannel(2))
        Ui.ClearDialogs()
        Ui.Expect(Sub(f)
                      Dim dlg As frmLogicalChannel = CType(f, frmLogicalChannel)
                      dlg.txtName.Text = "  "
                      dlg.txtUserUnit.Text = "mV"
                      Ui.Press(dlg.btnOK)
                      ' This is read inside the handler, before Cancel closes the dialog. It shows
                      ' that the refused OK left the dialog open, with focus back on the name box.
                      stillOpen = dlg.Visible AndAlso dlg.ActiveControl Is dlg.txtName
                      Ui.Press(dlg.btnCancel)
                  End Sub, Click("OK"))
        Ui.Run(Sub() fResponse.mnuEditChannelOptions.PerformClick())
        Assert.True(stillOpen)
        ' Dialogs(0) is the channel dialog's own caption, so the refusal message is entry 1.
        Assert.StartsWith("Logical Channel Name." & vbCrLf & vbCrLf & "'  ' is specified." & vbCrLf & "Name can't be empty", Ui.Dialogs(1))
        Ui.Run(Sub()
                   Assert.Equal("LC Input-3", LC(2).Name)
                   Assert.Equal("V", LC(2).UserUnit)
                   Assert.False(fChannel.Is_Changed)
                   Assert.Equal("Is Not Changed", fResponse.lblChanged.Text)
               End Sub)
    End Sub

End Class
