''' <summary>
''' Manages the logical channel setup: fills the LC table with default input and output channels,
''' lets the user edit one through the fChannel dialog, and raises Channel_Changed with the changed
''' index, or -1 meaning every channel. After a reset, or an edit of an output channel, it opens a
''' short DAQ session to set the DAC output to the channel's CodeOf0.
''' </summary>
Module mdlLogicalChannel

    Public Event Channel_Changed(ByVal LCIndex As Integer)

    Public Sub Set_Default_LogicalChannels()

        Dim i As Integer

        For i = FirstInputChannel To LastInputChannel
            LC(i) = New Logical_Channel(0, i)
        Next i

        For i = FirstOutputChannel To LastOutputChannel
            ' Output channels are numbered from 0 within their own range, so
            ' LC(FirstOutputChannel) gets number 0.
            LC(i) = New Logical_Channel(1, i - FirstOutputChannel)
        Next i

        Call RaiseChangedEvent_onEveryLogicalChannel()

        ' Only DACs 0 and 1 are set; if the session fails, offline mode is checked instead.
        If DAQ_SessionOpen(False) Then
            Call DAQ_DACSetPoint(0, LC(FirstOutputChannel).Data.CodeOf0)
            Call DAQ_DACSetPoint(1, LC(LastOutputChannel).Data.CodeOf0)
            Call DAQ_SessionClose(False, False, False)
        Else
            fResponse.mnuFileDAQOffLine.Checked = True
            MsgBox("DAQ offline mode is set.", MsgBoxStyle.Information)
        End If

    End Sub

    Public Sub ChannelOptions_Edit()

        Dim CI As Integer

        ' Edit Selected Channel

        CI = fResponse.dgrChannels.CurrentRowIndex
        ' The grid's current row is used directly as the LC index.
        fChannel.chn.Data = LC(CI).Data
        fChannel.ShowDialog(fResponse)
        If fChannel.Is_Changed Then
            Call Experiment_SetChanged(True)
            LC(CI).Data = fChannel.chn.Data
            LC(CI).Fill_DataRow(fResponse.dstExperiment.Tables(1).Rows(CI))

            Call Charts_SetAllChannelMaxValue(False)
            Call Charts_ReInitAllChartsChannelNames()
            Call Charts_PaintAllCharts(True, True, False)

            RaiseEvent Channel_Changed(CI)
        End If
        'to set DAC's output to the default value after the changes
        If LC(CI).Type = 1 Then
            If DAQ_SessionOpen(False) Then
                Call DAQ_DACSetPoint(LC(CI).Data.Number, LC(CI).Data.CodeOf0)
                Call DAQ_SessionClose(False, False, False)
            End If
        End If

    End Sub

    Public Sub RaiseChangedEvent_onEveryLogicalChannel()

        RaiseEvent Channel_Changed(-1)

    End Sub

    Public Function Default_LCName_v10(ByVal ChannelType_0_1 As Integer, ByVal ChannelNumber_0_to_Max As Integer)
        ' E.g. (0, 2) gives "Input Logical Channel Number 3".
        Return IIf((ChannelType_0_1 = 0), "Input", "Output") & " Logical Channel Number " & (ChannelNumber_0_to_Max + 1)
    End Function

    Public Function Default_LCName_v11(ByVal ChannelType_0_1 As Integer, ByVal ChannelNumber_0_to_Max As Integer)
        ' E.g. (1, 0) gives "LC Output-1".
        Return "LC " & IIf((ChannelType_0_1 = 0), "Input-", "Output-") & (ChannelNumber_0_to_Max + 1)
    End Function
End Module
