' Drives the L1450 data-acquisition board for an experiment run. DAQ_ChainStart records the step
' range and opens a session; DAQ_SessionOpen acquires, configures and starts the ADC and DAC
' streams; DAQ_SessionClose stops and releases them. Between these, DAQ_StepStartNext loads the
' next experiment step into module-level state (stop time, registration, sync and pulse modes,
' frequency detectors), and DAQ_StepStop advances GTime_mks from the ADC ring position. All state
' is shared through public module fields, so a session must be open before stepping. The session,
' set-point and get-point routines skip the board when the offline menu item is checked.
Imports System.Threading
Imports System.Runtime.InteropServices

Module mdlDAQ
    Public NextRegTime_mks As Long ' the time Registration Request may be!!! set if Reg Cyclic Mode
    Public SyncPrev, SyncCur, SyncADCLevelCode As Short    ' current Synchro Channel code
    Public RegAvailableAT_mks, PulsingAvailableAT_mks As Long   ' the time registration may start after end of Synchro Delay 
    Public ActSyncPulse0, ActSyncPulse1 As Boolean
    Public NextFDSample_mks As Long
    Public PipesProcStarted_Date As Date
    Public ADCBufferUsed_ms As Double ' to count autoinit stream used time.
    Public MaxSyncPulseShift_ms As Double

#Region " Definitions "
    Public Const Enable_L1450ADCStreamCorrection = 1
    Public Const ADCFreq = 200              ' ADC Clock Ferquency in kHz
    Public Const ADCMaxCode As Short = 8000
    Public Const HardDelay_ms = 10
    Public Const BufferedDelay_mks = 20000
    Public Const MinSyncPulseDelay_ms = 30

    ' Pipelined Block Crossing the PC <-> DAQ link. 
    Public Const ADCPBlockChannels = 10     ' channels in 1 ADC pipelined block
    ''' <summary>
    ''' Evaluates to 10 × 1000 \ 200 = 50 mks, the time one 10-channel block takes at the ADC clock.
    ''' </summary>
    Public Const ADCPBlockTime_mks = ADCPBlockChannels * 1000 \ ADCFreq
    Public Const ADCFIFO As Short = 1000         ' OF L.398, p.7 - fifo size of ADC buffer in samples 
    Public Const ADCIRQStep As Short = 1000      ' OF L.398, p.7 - Interrupt will be initialized when every IRQ Step points has been registered 
    Public Const ADCPages As Short = 50
    ''' <summary>
    ''' 1000 × 50 = 50000 words; DAQ_StepStop uses it as the wrap length of the ADC ring.
    ''' </summary>
    Public Const ADCBufSize As Integer = CInt(ADCFIFO) * ADCPages   ' OF L.394 p.8 - ADC Buffer size in words per channel.
    Public Const ADCPage_ms = 5
    Public Const pADC As Int32 = 1          ' ADC stream id
    Public Const pDAC As Int32 = 2          ' DAC stream id
    ''' <summary>
    ''' Full-scale levels indexed by the 2-bit range field (bits 6–7) packed into each channel word;
    ''' the code-conversion functions use them.
    ''' </summary>
    Public ADCMaxLevels() As Double = {10, 2.5, 0.625, 0.15625}
    Public Const DACFreq = 100          ' DAC Clock Ferquency in kHz
    Public Const DACMaxCode As Short = 2047
    Public Const DACMaxLevel = 5.0
    Public Const DACPBlockChannels = 2      ' channels in 1 DAC pipelined block
    ''' <summary>
    ''' 2 × 1000 \ 100 = 20 mks per DAC block.
    ''' </summary>
    Public Const DACPBlockTime_mks = DACPBlockChannels * 1000 \ DACFreq
    Public Const DACFIFO As Short = 500         ' OF L.398, p.7 - fifo size of DAC buffer in samples 
    Public Const DACIRQStep As Short = 500      ' OF L.398, p.7 - Interrupt will be initialized when every IRQ Step points has been registered 
    Public Const DACPages As Short = 50
    ''' <summary>
    ''' 500 × 50 = 25000 words, which DAQ_DACBufferClean fills as 12500 A/B pairs.
    ''' </summary>
    Public Const DACBufSize As Integer = DACFIFO * DACPages   ' OF L.394 p.8 - ADC Buffer size in words per channel
    Public Const DACPage_ms = 5
#End Region

#Region " DAQ Device variables "
    Public CStep As Experiment_Step
    Public CInd, StepsToExecute As Integer
    Public GTime_mks As Long = 0    ' global time in mks - from the very session start
    ''' <summary>
    ''' Long.MaxValue means no time limit. DAQ_StepStartNext sets a finite value only for
    ''' duration-controlled steps, and Response_AskUserInput sets it to the current time.
    ''' </summary>
    Public StopStepAt_mks As Long = &H7FFFFFFFFFFFFFFF
    Public SessionIsActive As Boolean = False   ' Session to load L1450XP.dll and configure the boart - it is opened by syncro pulse every time
    ''' <summary>
    ''' -1 when the current step has no synchronization input; otherwise this is the LC index of the
    ''' sync source.
    ''' </summary>
    Public SyncChannel As Integer = -1
    ''' <summary>
    ''' -1 means no sync edge has been seen yet in the current step; it is reset at every step
    ''' start.
    ''' </summary>
    Public SyncRaisedAt_mks As Long = -1
    Public SyncTimeoutAt_mks As Long = &H7FFFFFFFFFFFFFFF
  
    Public Enum ADCModes
        ADC_Free = 0
        ADC_SyncDelay = 1
        ADC_Registration = 2
    End Enum
    Public Enum RegModes
        Reg_Disabled = 0
        Reg_Cyclic = 1
        Reg_Sync = 2
    End Enum
    Public Enum PulseModes
        Pulse_Disabled = 0
        Pulse_Cyclic = 1
        Pulse_Sync = 2
    End Enum
    Public Enum SyncModes
        Sync_Disabled = 0
        Sync_Input = 1
    End Enum
    Public StepReg As RegModes = RegModes.Reg_Disabled
    Public StepSync As SyncModes = SyncModes.Sync_Disabled
    Public StepPulse0 As PulseModes = PulseModes.Pulse_Disabled
    Public StepPulse1 As PulseModes = PulseModes.Pulse_Disabled
    Public RegCount As Integer
    Public ADCMode As ADCModes = ADCModes.ADC_Free
    Public ThreadAskUserInput As Thread
#End Region

#Region " I/O Control functions "
    ''' <summary>
    ''' Returns True only when every stage succeeds or the offline item is checked. Any failure
    ''' shows a message, closes what was opened and returns the default False. With StartPipeProc
    ''' False the board is configured but not started, and a null device handle is not reported.
    ''' </summary>
    Public Function DAQ_SessionOpen(ByVal StartPipeProc As Boolean) As Boolean

        SessionIsActive = False
        L1450Device = IntPtr.Zero
        If Not fResponse.mnuFileDAQOffLine.Checked Then
            ' Errors raised by Get_L1450Device are trapped so they can be shown instead of
            ' propagating.
            On Error Resume Next
            L1450Device = Get_L1450Device(0)
            If Err.Number <> 0 Then
                MsgBox(Err.Description, MsgBoxStyle.Critical)
                Exit Function
            End If
            On Error GoTo 0
            If L1450Device.Equals(IntPtr.Zero) Then
                If StartPipeProc Then MsgBox("DAQ_SessionOpen: L1450 Device in Slot 0 can't be Get", MsgBoxStyle.Critical)
                Exit Function
            End If
            Dim p = API_OpenLDevice(L1450Device)
            If p.ToInt32 = -1 Then
                MsgBox("DAQ_SessionOpen: API_OpenLDevice returned ERROR", MsgBoxStyle.Critical)
                ' ReleaseOnly is used because the device was not opened, so it must not be stopped
                ' or closed; later failures close it fully.
                DAQ_SessionClose(True)
                Exit Function
            End If

            ' Loads the BIOS image named l1450 from the startup folder before the board is tested
            ' and configured.
            If API_LoadBios(L1450Device, String.Concat(Application.StartupPath, "\l1450")) <> 0 Then
                MsgBox("DAQ_SessionOpen: API_LoadBios returned ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If

            If API_PlataTest(L1450Device) <> 0 Then
                MsgBox("DAQ_SessionOpen: API_PlataTest returned ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            ' Fills pd1450, whose KoefADC calibration words DAQ_ADCGetPoint applies later.
            If API_ReadPlataDescr(L1450Device, pd1450) <> 0 Then
                MsgBox("DAQ_SessionOpen: API_ReadPlataDescr returned ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            If API_EnableCorrection(L1450Device, Enable_L1450ADCStreamCorrection) <> 0 Then
                MsgBox("DAQ_SessionOpen: API_EnableCorrection returned ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If

            ' Parks both DAC outputs at their channels' zero codes before any streaming.
            DAQ_DACSetPoint(0, LC(FirstOutputChannel).Data.CodeOf0)
            DAQ_DACSetPoint(1, LC(LastOutputChannel).Data.CodeOf0)

            Dim i As Integer
            Dim ret As Integer = 0

            ADCPar.s_Type = pADC
            ADCPar.FIFO = ADCFIFO
            ADCPar.IRQStep = ADCIRQStep
            ' Pages receives ADCPBlockTime_mks, which is 50, the same number as ADCPages.
            ADCPar.Pages = ADCPBlockTime_mks
            ADCPar.AutoInit = 1
            ADCPar.dRate = ADCFreq ' 200 'kHz
            ADCPar.dScale = 0
            ADCPar.dKadr = 0
            ADCPar.SynchroType = 3
            ADCPar.SynchroSensitivity = 0
            ADCPar.SynchroMode = 0
            ADCPar.AdChannel = 0
            ADCPar.AdPorog = 0
            ADCPar.NCh = ADCPBlockChannels
            For i = 0 To ADCPBlockChannels - 1   '2 - 6 Find the proper description in file
                ' Each channel word packs the ADC channel number in the low bits and the range
                ' index shifted left 6. This is the layout DAQ_ADCGetPoint decodes with (x >> 6)
                ' And 3.
                ADCPar.Chn(i) = CShort(LC(i).Data.ADCChannelNumber Or CShort(LC(i).Data.ADCChannelRange << 6))
            Next i

            ADCPar.IrqEna = &H1 'enable interrupt 
            ADCPar.AdcEna = &H1 'enable interrupt 

            ret = API_FillADCparameters(L1450Device, ADCPar)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_FillADCparameters returned ERROR.", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            ' Requests the full 50000-word ring. ADCSyncAddr, passed in the next call, is the
            ' location DAQ_StepStop reads as the ring position.
            ADCUsedSize = ADCBufSize
            ret = API_RequestBufferStream(L1450Device, ADCUsedSize, pADC)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_RequestBufferStream returned ERROR.", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            ret = API_SetParametersStreamADC(L1450Device, ADCPar, ADCUsedSize, _
                    ADCDataAddr, ADCSyncAddr, pADC)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_SetParametersStreamADC returned ERROR.", _
                MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            ' DAC

            DACPar.s_Type = pDAC
            DACPar.FIFO = DACFIFO
            DACPar.IRQStep = DACIRQStep  ' CONSTANT or WRITE A PROMPT IN SCRIBE INIT !? 
            DACPar.Pages = ADCPBlockTime_mks
            DACPar.AutoInit = 1
            DACPar.dRate = DACFreq '100 khz
            DACPar.IrqEna = &H1 'enable interrupt 
            DACPar.DacEna = &H1 'enable output 
            DACPar.DacNumber = 0 'DAC A
            ret = API_FillDACparameters(L1450Device, DACPar)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_FillDACparameters returned ERROR.", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If
            DACUsedSize = DACBufSize

            ret = API_RequestBufferStream(L1450Device, DACUsedSize, pDAC)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_RequestBufferStream returned ERROR.", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If

            ret = API_SetParametersStreamDAC(L1450Device, DACPar, DACUsedSize, DACDataAddr, DACSyncAddr, pDAC)
            If ret <> 0 Then
                MsgBox("DAQ_SessionOpen: API_SetParametersStreamDAC returned ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose(False)
                Exit Function
            End If

            If StartPipeProc Then
                ' The DAC buffer is filled with zero codes before the device starts, so the first
                ' streamed output holds both channels at zero.
                DAQ_DACBufferClean()
                ret = API_InitStartLDevice(L1450Device)
                If ret <> 0 Then
                    MsgBox("DAQ_SessionOpen: API_InitStartLDevice returned ERROR.", MsgBoxStyle.Critical)
                    DAQ_SessionClose(False)
                    Exit Function
                End If
                ret = API_StartLDevice(L1450Device)
                If ret <> 0 Then
                    MsgBox("DAQ_SessionOpen: API_StartLDevice returned ERROR.", MsgBoxStyle.Critical)
                    DAQ_SessionClose(False)
                    Exit Function
                End If
                SessionIsActive = True
                DAQ_StartPipesProc()
            End If

        End If
        ' Also reached in offline mode and when StartPipeProc is False, so SessionIsActive is True
        ' in those cases without a running device.
        SessionIsActive = True

        DAQ_SessionOpen = True
    End Function

    ''' <summary>
    ''' Always clears SessionIsActive. ReleaseOnly skips stopping and closing and only releases the
    ''' handle; StopLDevice False closes without stopping. Returns False if stop, close or release
    ''' reports an error. Failures of the reinitialisation after stopping are shown but do not
    ''' change the result.
    ''' </summary>
    Public Function DAQ_SessionClose(Optional ByVal ReleaseOnly As Boolean = False, Optional ByVal StopPipesProc As Boolean = False, Optional ByVal StopLDevice As Boolean = True) As Boolean
        Dim ret As Integer
        DAQ_SessionClose = True

        SessionIsActive = False
        If fResponse.mnuFileDAQOffLine.Checked Then Exit Function

        If Not ReleaseOnly Then
            If StopLDevice Then
                ret = API_StopLDevice(L1450Device)
                If ret <> 0 Then
                    MsgBox("DAQ_SessionClose: API_StopLDevice ERROR", MsgBoxStyle.Critical)
                    DAQ_SessionClose = False
                End If
                ' After stopping, the BIOS is reloaded, correction is re-enabled and both DAC
                ' outputs return to their zero codes, leaving the board idle at zero output.
                ret = API_LoadBios(L1450Device, Application.StartupPath & "\l1450")
                If ret <> 0 Then
                    MsgBox("DAQ_SessionClose: ReINIT: API_LoadBios returned ERROR.", MsgBoxStyle.Critical)
                Else
                    ret = API_EnableCorrection(L1450Device, Enable_L1450ADCStreamCorrection)
                    If ret <> 0 Then
                        MsgBox("DAQ_SessionClose: ReINIT: API_EnableCorrection returned ERROR.", MsgBoxStyle.Critical)
                    Else

                        DAQ_DACSetPoint(0, LC(FirstOutputChannel).Data.CodeOf0)
                        DAQ_DACSetPoint(1, LC(LastOutputChannel).Data.CodeOf0)
                    End If
                End If


            End If
            ret = API_CloseLDevice(L1450Device)
            If ret <> 0 Then
                MsgBox("DAQ_SessionClose: API_CloseLDevice ERROR", MsgBoxStyle.Critical)
                DAQ_SessionClose = False
            End If
        End If
        ret = API_Release(L1450Device)
        If ret <> 0 Then
            MsgBox("DAQ_SessionClose: API_Release ERROR", MsgBoxStyle.Critical)
            DAQ_SessionClose = False
        End If
        ' Pipe processing is stopped last, and only on request; DAQ_ChainStop is the shown caller
        ' that requests it.
        If StopPipesProc Then DAQ_StopPipesProc()

    End Function

    ''' <summary>
    ''' Returns the result of DAQ_SessionOpen. FirstInd indexes ExpSteps directly.
    ''' </summary>
    Public Function DAQ_ChainStart(ByVal FirstInd As Integer, ByVal Steps As Integer) As Boolean
        ' Start Session with Reset
        Application.DoEvents()
        GC.Collect() : GC.WaitForPendingFinalizers() '' curious thing
        ' Set one below the first index because DAQ_StepStartNext increments CInd before reading
        ' ExpSteps. For example, FirstInd 3 gives CInd 2, and the first step run is ExpSteps(3).
        CInd = FirstInd - 1
        StepsToExecute = Steps
        ADCBufferUsed_ms = 0
        MaxSyncPulseShift_ms = 0
        ' Status bookkeeping starts from the first step's stored status.
        LastStatusStepInd = FirstInd
        LastStatusValue = ExpSteps(FirstInd).Data.StepStatus
        DAQ_ChainStart = DAQ_SessionOpen(True)

    End Function

    Public Sub DAQ_ChainStop()
        DAQ_SessionClose(False, True)
    End Sub

    ''' <summary>
    ''' Advances to the next step, or ends the chain once StepsToExecute is used up. Every per-step
    ''' timing and mode field is derived from the step's settings, measured against the current
    ''' GTime_mks.
    ''' </summary>
    Public Sub DAQ_StepStartNext()

        If StepsToExecute <= 0 Then
            DAQ_ChainStop()
            Exit Sub
        End If

        StepsToExecute -= 1
        CInd += 1
        CStep = ExpSteps(CInd)
        ' The trace shows CInd + 1 as a one-based step number.
        lbStringWriter.LockedTrace("DAQ_StepStartNext: started NEW STEP  " & (CInd + 1), lbStringWriter.swTraceType.Pipe)


        Select Case CStep.Data.StepType
            Case stStepType.User_Input_Controlled
                StopStepAt_mks = Long.MaxValue
                ' RegCount is 0 when registration is disabled. User- and duration-controlled steps
                ' use -1 instead of a quantity, while quantity-controlled steps take RegQuantity.
                RegCount = CInt(IIf(CStep.Data.RegMode = stMode.Disabled, 0, -1))
            Case stStepType.Registration_Quantity_Controlled
                StopStepAt_mks = Long.MaxValue
                RegCount = CInt(IIf(CStep.Data.RegMode = stMode.Disabled, 0, CStep.Data.RegQuantity))
            Case stStepType.Step_Duration_Controlled
                ' StepDuration is in seconds: a 5-second step started at GTime 2,000,000 mks stops
                ' at 7,000,000 mks.
                StopStepAt_mks = GTime_mks + CStep.Data.StepDuration * 1000000L
                RegCount = CInt(IIf(CStep.Data.RegMode = stMode.Disabled, 0, -1))
        End Select
        ' Pulse flags and the sync edge time are cleared so nothing carries over from the previous
        ' step.
        ActSyncPulse0 = False : ActSyncPulse1 = False : SyncRaisedAt_mks = -1

        If CStep.Data.SyncMode = stMode.Disabled Then
            SyncChannel = -1 : StepSync = SyncModes.Sync_Disabled : SyncTimeoutAt_mks = Long.MaxValue
        Else
            SyncChannel = CStep.Data.SyncSource
            StepSync = SyncModes.Sync_Input
            ' Sync comparisons are made in ADC codes. An ADC channel's level converts directly,
            ' while a DAC channel's level and zero code are converted to ADC codes for its ADC
            ' range.
            If LC(SyncChannel).Data.Type = 0 Then   ' ADC, code = level
                SyncADCLevelCode = LC(SyncChannel).UserUnitsToCode(CStep.Data.SyncLevel)
                SyncCur = LC(SyncChannel).Data.CodeOf0
            Else  ' DAC, code = setpoint. convert to ADC Code
                SyncADCLevelCode = DACCode_To_ADCCode(LC(SyncChannel).UserUnitsToCode(CStep.Data.SyncLevel), CInt(LC(SyncChannel).ADCChannelRange))
                SyncCur = DACCode_To_ADCCode(LC(SyncChannel).Data.CodeOf0, CInt(LC(SyncChannel).ADCChannelRange))
            End If
            ' A timeout of 0 means the step never times out; otherwise seconds are converted to an
            ' absolute deadline in mks.
            SyncTimeoutAt_mks = CLng(IIf(CStep.Data.SyncTimeout <> 0, GTime_mks + 1000000L * CStep.Data.SyncTimeout, Long.MaxValue))
            RegAvailableAT_mks = GTime_mks : PulsingAvailableAT_mks = GTime_mks
        End If

        If CStep.Data.RegMode = stMode.Disabled Then
            StepReg = RegModes.Reg_Disabled
        Else
            ' Synchronized registration is chosen only when the step asks for it and has a sync
            ' input; otherwise enabled registration falls back to cyclic.
            Dim RegSyncAllowed As Boolean = CStep.Data.RegSync AndAlso (StepSync <> SyncModes.Sync_Disabled)
            StepReg = CType(IIf(RegSyncAllowed, RegModes.Reg_Sync, RegModes.Reg_Cyclic), RegModes)
        End If
        ADCMode = ADCModes.ADC_Free
        ' Cyclic registration may start at once, while synchronized or disabled registration waits
        ' at Long.MaxValue.
        NextRegTime_mks = CLng(IIf(StepReg = RegModes.Reg_Cyclic, GTime_mks, Long.MaxValue))

        If CStep.Pulse0.Mode = stMode.Disabled Then
            StepPulse0 = PulseModes.Pulse_Disabled
        Else
            ' Same fallback rule as for registration: a pulse that asks for sync on a step without
            ' sync runs cyclically.
            Dim PulsingSyncAllowed As Boolean = CStep.Pulse0.Sync AndAlso (StepSync <> SyncModes.Sync_Disabled)
            StepPulse0 = CType(IIf(PulsingSyncAllowed, PulseModes.Pulse_Sync, PulseModes.Pulse_Cyclic), PulseModes)
        End If

        If CStep.Pulse1.Mode = stMode.Disabled Then
            StepPulse1 = PulseModes.Pulse_Disabled
        Else
            Dim PulsingSyncAllowed As Boolean = CStep.Pulse1.Sync AndAlso (StepSync <> SyncModes.Sync_Disabled)
            StepPulse1 = CType(IIf(PulsingSyncAllowed, PulseModes.Pulse_Sync, PulseModes.Pulse_Cyclic), PulseModes)
        End If

        NextFDSample_mks = GTime_mks
        ' Every channel's frequency detector restarts with this step's period count and a baseline
        ' in ADC codes. DAC channels' zero codes are converted as for sync.
        For i As Integer = 0 To LastChannel

            If LC(i).Data.Type = 0 Then
                LC(i).FD.ResetDetector(LC(i).Data.ADCThresholdCode, CStep.Data.FrequencyPeriods, LC(i).Data.CodeOf0, GTime_mks, FrequencyDetector.FrequencyDetectorCommonTimeout_mks)
            Else
                LC(i).FD.ResetDetector(LC(i).Data.ADCThresholdCode, CStep.Data.FrequencyPeriods, DACCode_To_ADCCode(LC(i).Data.CodeOf0, LC(i).Data.ADCChannelRange), GTime_mks, FrequencyDetector.FrequencyDetectorCommonTimeout_mks)
            End If
        Next

        If CStep.Data.StepType = stStepType.User_Input_Controlled Then
            ' The dialog runs on its own below-normal thread, so stepping continues while the user
            ' answers; Response_AskUserInput ends the step.
            ThreadAskUserInput = New Thread(AddressOf Response_AskUserInput)
            ThreadAskUserInput.Priority = ThreadPriority.BelowNormal
            ThreadAskUserInput.Start()
        End If
        ' Status is set last, after all the step fields are ready.
        CStep.Data.StepStatus = stStepStatus.StepExecuting

    End Sub

    ''' <summary>
    ''' Marks the step done and advances GTime_mks by the ADC data acquired since StoppedADCPBlock,
    ''' plus the fixed HardDelay_ms.
    ''' </summary>
    Public Sub DAQ_StepStop(ByVal StoppedADCPBlock As Integer)

        CStep.Data.StepStatus = stStepStatus.StepDone
        GC.Collect()
        Dim LastADCBuf As Integer = Marshal.ReadInt32(ADCSyncAddr)
        ' The sync value is a position in the ADC ring. When it is below the stop position the
        ' ring has wrapped, so one buffer length is added.
        If LastADCBuf < StoppedADCPBlock Then LastADCBuf += ADCBufSize
        ' Because * binds tighter than \ in Visual Basic, the word difference is divided by 500
        ' (10 × 50). For example, sync 600 against stop 49900 gives 600 + 50000 − 49900 = 700; 700
        ' \ 500 = 1, and adding 10000 makes 10001 mks.
        Dim CorrectedTime_mks As Long = (LastADCBuf - StoppedADCPBlock) \ ADCPBlockChannels * ADCPBlockTime_mks + HardDelay_ms * 1000
        lbStringWriter.LockedTrace("DAQ_StepStop finished Step " & CStep.Data.StepNumber & " corrected +" & CorrectedTime_mks, lbStringWriter.swTraceType.Pipe)
        GTime_mks += CorrectedTime_mks

    End Sub

    ''' <summary>
    ''' Writes one DAC code at once through the asynchronous I/O call, outside the stream, and does
    ''' nothing offline. It reuses the module-level ASyncPar, so every call overwrites its fields.
    ''' </summary>
    Public Sub DAQ_DACSetPoint(ByVal DACChannel As Integer, ByVal DACCode As Short) 'Set DACPoint


        If fResponse.mnuFileDAQOffLine.Checked Then Exit Sub

        ASyncPar.s_Type = 9

        ASyncPar.Mode = DACChannel ' (DAC Channel)
        ASyncPar.Data(0) = DACCode
        Dim ret As Integer = API_IoAsync(L1450Device, ASyncPar)
        If ret <> 0 Then
            MsgBox("DAQ_DACSetPoint: Error setting DAC Value", MsgBoxStyle.Critical)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Reads one ADC sample for a packed channel word and applies pd1450 calibration for the range
    ''' in bits 6–7. Returns 0 offline and 32767 on an I/O error.
    ''' </summary>
    Public Function DAQ_ADCGetPoint(ByVal ADCChannelParam As Short) As Short
        If fResponse.mnuFileDAQOffLine.Checked Then Exit Function
        ASyncPar.s_Type = 6
        ASyncPar.Chn(0) = ADCChannelParam
        Dim ret As Integer = API_IoAsync(L1450Device, ASyncPar)
        If Not ret = 0 Then
            MsgBox("DAQ_ADCGetPoint: Error getting ADC Value", MsgBoxStyle.Critical)
            Return 32767
        End If
        Dim Rng As Integer = CInt((ADCChannelParam >> 6) And &H3)
        Dim mv As Short = pd1450.KoefADC(Rng)
        Dim md As Short = pd1450.KoefADC(4 + Rng)

        ' KoefADC(Rng) is added to the raw code and KoefADC(4 + Rng) scales it. A negative scale
        ' divides by its magnitude and a positive one multiplies, both relative to 32767.
        If md < 0 Then
            Return CShort(CInt(ASyncPar.Data(0) + mv) * 32767 / -md)
        Else
            Return CShort(CInt(ASyncPar.Data(0) + mv) * md / 32767)
        End If
    End Function
#End Region

#Region " DAC Buffer "

    ''' <summary>
    ''' Runs as ThreadAskUserInput. It shows the dialog with the step's text and keeps only the
    ''' first 80 characters of a non-empty answer. It then writes the step back to row StepNumber −
    ''' 1 of the experiment table and ends the step.
    ''' </summary>
    Public Sub Response_AskUserInput()
        ' The dialog and the form's controls are handled on the form's thread: under Mono a thread
        ' that shows a form runs a message loop of its own on the one X connection, and the form's
        ' thread then waits forever for an event that loop took.
        fResponse.Invoke(New MethodInvoker(Sub()
            Experiment_Navigation(False, True)
            Dim t As String = Trim(InputBox("Enter text to store and Press Ok to finish Step." & vbCrLf & _
             "Press Cancel to finish Step and leave User Text of the Step unchanged", Assembly_Name & " - User Input controlled Step Duration Dialog", CStep.Data.StepText))
            ' InputBox returns an empty string on Cancel, so Cancel and a blank answer both leave
            ' the text unchanged.
            If Not t = "" Then CStep.Data.StepText = Left(t, 80)
            CStep.Fill_DataRow(fResponse.dstExperiment.Tables(0).Rows(CStep.Data.StepNumber - 1))
            Experiment_Navigation(False, False)
        End Sub))
        ' Setting the stop time to the current global time makes the step's end already due.
        StopStepAt_mks = GTime_mks

        ' ThreadAskUserInput is the thread running this method, so this call ends that thread
        ' itself.
        ThreadAskUserInput.Abort()

    End Sub
    ' "DAC F O"  -   48    4F  "DAC F F" - 48 ff

    Public Sub DAQ_DACBufferClean()
        ' Fills the whole DAC stream buffer with both outputs' zero codes. Channel A words keep
        ' the low 12 bits of the zero code; channel B words also set bit 12 (4096).
        Dim CodeOf0, DACCodeDA, DACCodeDB As Short
        ' --------- Clean segment 


        ' 4096 channel A
        ' BLANK FIRST HALF
        CodeOf0 = LC(FirstOutputChannel).Data.CodeOf0

        DACCodeDA = CShort(CodeOf0 And 4095)
        ' 8192 channel B
        ' BLANK SECOND HALF
        CodeOf0 = LC(LastOutputChannel).Data.CodeOf0
        DACCodeDB = CShort((CodeOf0 And 4095) Or 4096)

        ' Each 4-byte frame holds an A word at offset 4i and a B word at 4i + 2. Together the
        ' 12500 frames cover 25000 words, which is DACBufSize.
        For i As Integer = 12499 To 0 Step -1
            Marshal.WriteInt16(DACDataAddr, (4 * i + 0), DACCodeDA) ' DAC A out
            Marshal.WriteInt16(DACDataAddr, (4 * i + 2), DACCodeDB) ' DAC B out
        Next

    End Sub


#End Region

#Region "                       DAC<->ADC Code converting functions "

    ''' <summary>
    ''' Volts per DAC code: a 5 V span over 2047 codes, about 0.0024426.
    ''' </summary>
    Private Const ADCtoDAC As Double = (2 * 2.5 / 2047)

    Public Function ADCCode_To_DACCode(ByVal ADCCode As Short, ByVal ADCRangeInd As Integer) As Short
        ' Converts through volts, where ADC volts per code is ADCMaxLevels(r) / 8000. Range 1
        ' gives 0.0003125, so ADC code 3999 → 4000 × 0.0003125 = 1.25 V → 511.75 DAC steps − 3 =
        ' 508.75, rounded to 509.
        ADCCode_To_DACCode = CShort((ADCCode + 1) * (ADCMaxLevels(ADCRangeInd) / ADCMaxCode) / ADCtoDAC - 3)
    End Function

    Public Function DACCode_To_ADCCode(ByVal DACCode As Short, ByVal ADCRangeInd As Integer) As Short
        ' Inverse of ADCCode_To_DACCode, but rounding makes the round trip approximate. In range
        ' 1, DAC 509 → 512 × 5 / 2047 ≈ 1.2506 V → 4001.96 − 1, rounded to 4001.
        Dim DC As Integer = DACCode + 3
        DACCode_To_ADCCode = CShort(DC * ADCtoDAC / (ADCMaxLevels(ADCRangeInd) / ADCMaxCode) - 1)
    End Function
#End Region

#Region "                       Data Types "

    ''' <summary>
    ''' Callback signature that takes a new step status and returns a Boolean.
    ''' </summary>
    Public Delegate Function dCStep_ChangeStatus(ByVal st As stStepStatus) As Boolean
#End Region
End Module
