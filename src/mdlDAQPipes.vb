''' <summary>
''' Runs a high-priority loop that streams data between the program and two ring buffers, whose
''' current positions are read from L1450XP.ADCSyncAddr and L1450XP.DACSyncAddr. At each step start,
''' DAQ_PipesProc aligns the ADC and DAC positions. It then repeatedly hands newly written ADC slots
''' to DAQ_ADCPipeAccept and refills already played DAC slots through DAQ_DACPipePut. Each accepted
''' ADC block advances the shared clock GTime_mks and drives step stop, sync detection, frequency
''' sampling and registration, and a sync edge can rewrite pending DAC data through
''' DAQ_SyncPulseRefresh. Registration state (pCurRes, NextPBlock and the skip counters) is set by
''' DAQ_ADCRegistrationStart before any block is copied in ADC_Registration mode.
''' </summary>
Module mdlDAQPipes
    Public ThreadPipesProc As Threading.Thread
    Public NextADCPBlockInd As Integer                      'Index of next ADC PipeBlock to be accepted

    ''' <summary>
    ''' Compared with the DAC sync position: slots between the two have been played and are
    ''' refilled, and DAQ_SyncPulseRefresh rewrites only up to this index.
    ''' </summary>
    Public NextDACPBlockInd As Integer                      'Index of next DAC PipeBlock to be written


    Private PBlocksToSkip As Integer                        'Counters to skip PipeBlocks in registration: start reg time = reg down
    ''' <summary>
    ''' Counts blocks dropped since the last kept point; a block is kept when this equals
    ''' PBlocksToSkip.
    ''' </summary>
    Private PBlocksSkipped As Integer
    ''' <summary>
    ''' Index of the next point slot in pCurRes; registration ends when it reaches ExpRegPoints.
    ''' </summary>
    Private NextPBlock As Integer
    ''' <summary>
    ''' Result object filled by the current registration; a new one is created at each registration
    ''' start.
    ''' </summary>
    Private pCurRes As Experiment_Result

    ''' <summary>
    ''' Starts DAQ_PipesProc on its own thread at highest priority and returns after a 30 ms pause.
    ''' </summary>
    Public Sub DAQ_StartPipesProc()
        ThreadPipesProc = New System.Threading.Thread(AddressOf DAQ_PipesProc)
        ThreadPipesProc.Priority = Threading.ThreadPriority.Highest
        ThreadPipesProc.Start()
        System.Threading.Thread.Sleep(30)
    End Sub
    ''' <summary>
    ''' DAQ_PipesProc has no exit path of its own, so it is ended by aborting its thread, then
    ''' waiting for it to finish.
    ''' </summary>
    Public Sub DAQ_StopPipesProc()
        ThreadPipesProc.Abort()
        ThreadPipesProc.Join()
    End Sub
    Public Sub DAQ_PipesProc()

        lbStringWriter.LockedTrace("DAQ_PipesProc: ENTERED with IsThreadPool=" & _
        Threading.Thread.CurrentThread.IsThreadPoolThread & " and Priority=" & _
        Threading.Thread.CurrentThread.Priority.ToString, lbStringWriter.swTraceType.Pipe)
        Threading.Thread.Sleep(1)
        ' Blocks until the DAC position wraps back below its previous value, so the clock reset
        ' below happens at the start of a DAC ring pass.
        DAQ_1DACBufferSkip()


        ' Time base in microseconds for the whole run; DAQ_ADCPipeAccept advances it per ADC block
        ' and every schedule time is compared against it.
        GTime_mks = 0
        PipesProcStarted_Date = Now
10:     Do
            ' Reached again whenever DAQ_ADCPipeAccept reports that the step stopped, so every
            ' step re-aligns both rings before streaming.
            DAQ_StepStartNext()                     'Start new step: put pulses; check isregstart
            lbStringWriter.LockedTrace("DAQ_PipesProc: DAQ_StepStartNext() returned", lbStringWriter.swTraceType.Pipe)

            Dim PBlockToAccept, PBlockToPut As Integer
            ' Both flags start True: ADC accepting first waits out the initial mismatch, and the
            ' first DAC pass refills even when the position has not moved.
            Dim SkipADCAccept As Boolean = True
            Dim SkipDACPut As Boolean = True

            ' Busy-waits for the DAC position to change, so alignment starts right after the DAC
            ' position advances.
            NextDACPBlockInd = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
            Do
            Loop Until NextDACPBlockInd <> Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
            NextDACPBlockInd = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)

            ' ADC slot two pages (2000 slots) before the ADC page matching this DAC page. Example:
            ' DAC position 5000 is page 10, so 10000 + 48000 = 58000, wrapped to 8000. The ADC
            ' position runs 0 to 49000, so 50000 wraps to 0.
            PBlockToPut = (NextDACPBlockInd \ DACFIFO) * ADCFIFO + 48000
            If PBlockToPut >= ADCBufSize Then PBlockToPut -= ADCBufSize

            Do
            Loop Until PBlockToPut = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.ADCSyncAddr)
            ' Accepting starts at the ADC page matching the DAC page; since the ADC writer is now
            ' two pages earlier, the skip check below holds off until it passes that page.
            NextADCPBlockInd = (NextDACPBlockInd \ DACFIFO) * ADCFIFO

            lbStringWriter.LockedTrace("DAQ_PipesProc: Will enter loop", lbStringWriter.swTraceType.Pipe)
20:         Do
                Dim Worked As Boolean = False                           'Used to sleep if both skips are false

                ' ADC Accept:
                PBlockToAccept = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.ADCSyncAddr)
                If SkipADCAccept Then                               'Skip initital Mismatch buffer
                    Dim skip As Integer
                    ' Skip is how far the ADC writer still lags behind NextADCPBlockInd, measured
                    ' forward around the ring. Example: with NextADCPBlockInd 10000 and the writer
                    ' at 8000, skip is 2000 and accepting waits; at 10000 skip is 0 and it still
                    ' waits; at 10100 skip becomes ADCBufSize minus 100, so the flag clears and
                    ' accepting starts at 10000.
                    If PBlockToAccept <= NextADCPBlockInd Then
                        skip = NextADCPBlockInd - PBlockToAccept
                    Else
                        skip = ADCBufSize - PBlockToAccept + NextADCPBlockInd
                    End If
                    If 0 <= skip And skip <= 2000 Then
                        lbStringWriter.LockedTrace("DAQ_PipesProc: skiping ADC", lbStringWriter.swTraceType.Pipe)
                        ' Skips ADC work but still services the DAC side; no sleep happens while
                        ' this skip is active.
                        GoTo 30
                    Else
                        SkipADCAccept = False
                    End If
                End If
                If NextADCPBlockInd <> PBlockToAccept Then
                    lbStringWriter.LockedTrace("ADC Accepting=A" & CStr(PBlockToAccept \ ADCFIFO), lbStringWriter.swTraceType.Pipe)
                    ' Backlog in ms is 5 times the waiting slots divided by 1000, so 2000 waiting
                    ' slots give 10 ms; ADCBufferUsed_ms keeps the largest value seen.
                    Dim USED_ms As Double = 5 * IIf(NextADCPBlockInd < PBlockToAccept, PBlockToAccept - NextADCPBlockInd, ADCBufSize - NextADCPBlockInd + PBlockToAccept) / 1000
                    If ADCBufferUsed_ms < USED_ms Then
                        ADCBufferUsed_ms = USED_ms
                    End If

                    ' A wrapped range is accepted in two parts, first to the ring end, then from
                    ' 0, and OrElse skips the second part once the first stops the step. A True
                    ' result jumps to the next step without updating NextADCPBlockInd. Counts are
                    ' slots divided by ADCPBlockChannels.
                    If NextADCPBlockInd < PBlockToAccept Then
                        If DAQ_ADCPipeAccept(NextADCPBlockInd, (PBlockToAccept - NextADCPBlockInd) / ADCPBlockChannels) Then GoTo 10
                    Else
                        If DAQ_ADCPipeAccept(NextADCPBlockInd, (ADCBufSize - NextADCPBlockInd) / ADCPBlockChannels) OrElse _
                        DAQ_ADCPipeAccept(0, PBlockToAccept / ADCPBlockChannels) Then GoTo 10
                    End If
                    NextADCPBlockInd = PBlockToAccept
                    Worked = True
                End If
30:             ' DAC Put:
                ' Slots from NextDACPBlockInd up to the hardware position have been played and are
                ' refilled here.
                PBlockToPut = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
                ' An unmoved position is refilled only on the first pass, where the Else branch
                ' below then rewrites the whole ring, e.g. from 5000 to the end and from 0 to
                ' 5000.
                If NextDACPBlockInd = PBlockToPut Then
                    If SkipDACPut Then
                        SkipDACPut = False
                    Else
                        GoTo 40
                    End If
                End If

                lbStringWriter.LockedTrace("DAC Writing=D" & CStr(PBlockToPut \ DACFIFO), lbStringWriter.swTraceType.Pipe)

                If NextDACPBlockInd < PBlockToPut Then
                    ' Counts are halved because each DAC entry is a pair of slots, one per output
                    ' channel.
                    DAQ_DACPipePut(NextDACPBlockInd, (PBlockToPut - NextDACPBlockInd) / 2)
                Else
                    DAQ_DACPipePut(NextDACPBlockInd, (DACBufSize - NextDACPBlockInd) / 2)
                    DAQ_DACPipePut(0, PBlockToPut / 2)
                End If
                NextDACPBlockInd = PBlockToPut
                Worked = True
40:             If Not Worked And Not SkipADCAccept Then
                    Threading.Thread.Sleep(1)
                End If
            Loop
        Loop
    End Sub
    ''' <summary>
    ''' Walks NumPBlocks ADC blocks from slot PBlockInd, each ADCPBlockChannels slots wide. It
    ''' returns True only when the step stops inside this range, so the caller moves to the next
    ''' step. Per block, the checks run in a fixed order: stop time, sync, frequency sampling,
    ''' registration start, registration sampling, and finally the clock advance.
    ''' </summary>
    Function DAQ_ADCPipeAccept(ByVal PBlockInd As Int32, ByVal NumPBlocks As Int32) As Boolean
        Dim i As Int32
        For i = 0 To NumPBlocks - 1
            ' A stop time falling during a registration is deferred: RegCount 1 makes
            ' DAQ_ADCRegistrationEnd stop the step when that registration completes, and the stop
            ' time is cleared so this check does not repeat.
            If StopStepAt_mks <= GTime_mks Then                   'Is it time to stop step
                If ADCMode = ADCModes.ADC_Registration Then
                    RegCount = 1
                    StopStepAt_mks = Int64.MaxValue
                Else
                    DAQ_StepStop(PBlockInd + i * ADCPBlockChannels)
                    Return True
                End If
            End If

            If StepSync <> SyncModes.Sync_Disabled Then
                ' Reads the sync channel's sample from this block by byte offset; a qualifying
                ' edge and an expired timeout both go through DAQ_SyncStart with this block's slot
                ' index.
                Dim cur As Int16 = Runtime.InteropServices.Marshal.ReadInt16(L1450XP.ADCDataAddr, 2 * (PBlockInd + i * ADCPBlockChannels + SyncChannel))
                If DAQ_SyncTest(cur) Then DAQ_SyncStart(PBlockInd + i * ADCPBlockChannels)
                If SyncTimeoutAt_mks <= GTime_mks Then DAQ_SyncStart(PBlockInd + i * ADCPBlockChannels)
            End If

            If NextFDSample_mks <= GTime_mks Then       'Laser Frequency Processing
                NextFDSample_mks += CStep.Data.FrequencySamplePeriod
                ' The frequency sample period repeats from the previous scheduled time. j is the
                ' block's byte offset, and each channel adds two bytes.
                Dim j As Integer = 2 * (PBlockInd + i * ADCPBlockChannels)
                Dim ii As Int32
                For ii = 0 To LastChannel
                    LC(ii).FD.AcceptSignalCode(Runtime.InteropServices.Marshal.ReadInt16(L1450XP.ADCDataAddr, j + 2 * ii), GTime_mks)
                Next
            End If

            ' After a start here, the next PBlocksToSkip blocks, counting this one, are dropped
            ' before the first point is kept.
            If NextRegTime_mks <= GTime_mks Then DAQ_ADCRegistrationStart() 'Time to start reg

            If ADCMode = ADCModes.ADC_Registration Then
                ' Keeps one block out of every PBlocksToSkip + 1 and copies its ADCPBlockChannels
                ' samples into the result at point NextPBlock.
                If PBlocksSkipped = PBlocksToSkip Then 'Point aquired
                    PBlocksSkipped = 0
                    Runtime.InteropServices.Marshal.Copy(L1450XP.ADCDataAddr + 2 * (PBlockInd + i * ADCPBlockChannels), pCurRes.ADCData, NextPBlock * ADCPBlockChannels, ADCPBlockChannels)
                    NextPBlock += 1
                    pCurRes.NextPoint = NextPBlock

                    ' On the last point, the clock is advanced here and Continue For skips the
                    ' normal advance, so the end sees the time after this block; the slot passed
                    ' is the next block's start.
                    If NextPBlock = ExpRegPoints Then                           'Meets requirement for number of points
                        GTime_mks += ADCPBlockTime_mks

                        If DAQ_ADCRegistrationEnd(PBlockInd + (i + 1) * ADCPBlockChannels) Then Return True
                        Continue For
                    End If
                Else
                    PBlocksSkipped += 1
                End If
            End If
            GTime_mks += ADCPBlockTime_mks                                                 'PBlock carrying 5 ADC values (10 ADC channels)
        Next
        Return False
    End Function
    ''' <summary>
    ''' Switches to registration, schedules the next one and creates the result with the current
    ''' clock and the matching wall-clock date. Cyclic mode repeats after RegPeriod seconds, or
    ''' after RegDuration ms when RegPeriod is 0; other modes set no next time from here.
    ''' </summary>
    Sub DAQ_ADCRegistrationStart()
        Dim SkipRegTime As Int64 = ExpRegPoints * ADCPBlockTime_mks
        ADCMode = ADCModes.ADC_Registration
        If StepReg = RegModes.Reg_Cyclic Then
            NextRegTime_mks += IIf(CStep.Data.RegPeriod, CStep.Data.RegPeriod * 1000000, CStep.Data.RegDuration * 1000)
        Else
            NextRegTime_mks = Int64.MaxValue
        End If

        pCurRes = New Experiment_Result(Experiment_Result.Res_Type.ADC_Results, ExpRegPoints, ADCPBlockChannels, GTime_mks, DateAdd(DateInterval.Second, GTime_mks / 1000000, PipesProcStarted_Date), CStep)
        lbStringWriter.LockedTrace(" -- NEW Reg Started. RESULT N (sync or reg) " & CStr(pCurRes.ResNumber), lbStringWriter.swTraceType.Pipe)
        NextPBlock = 0
        ' RegDuration in µs is divided by the time ExpRegPoints consecutive blocks take, rounded,
        ' minus 1. Example: RegDuration 100, ExpRegPoints 1000 and a 10 µs block give SkipRegTime
        ' 10000 and (100000 + 5000) \ 10000 − 1 = 9, so every 10th block is kept and the points
        ' span about 100 ms. Shorter durations clamp to 0, which keeps every block.
        PBlocksToSkip = (CStep.Data.RegDuration * 1000 + SkipRegTime / 2) \ SkipRegTime - 1
        If PBlocksToSkip <= 0 Then PBlocksToSkip = 0
        PBlocksSkipped = 0
    End Sub
    ''' <summary>
    ''' Copies each channel's current frequency into the result, then chooses between stopping the
    ''' step and returning to free running. A negative RegCount means no limit. Otherwise it counts
    ''' registrations down, and the one that reaches 0 stops the step at StoppedADCPBlock and
    ''' returns True.
    ''' </summary>
    Function DAQ_ADCRegistrationEnd(ByVal StoppedADCPBlock As Integer) As Boolean
        Dim i As Integer
        For i = 0 To LastChannel
            pCurRes.Frequency(i) = LC(i).FD.Frequency
        Next
        If RegCount >= 0 Then                    'Was Irregular RegCount decremented to Zero
            If RegCount = 0 Then MsgBox("Must not Happan - RegCount = 0: Wrong DAQ_ADCRegistrationEnd")
            RegCount -= 1
            If RegCount = 0 Then                 'Process adjusted in DAQ_ADCRegistrationStart
                DAQ_StepStop(StoppedADCPBlock)
                Return True
            End If
        End If
        ADCMode = ADCModes.ADC_Free
        Return False
    End Function

    ''' <summary>
    ''' Fills NumPBlocks DAC pairs from slot PBlockInd: channel 0 goes in the even slot and channel
    ''' 1 in the odd one, each as a 12-bit code, with bit 12 set for channel 1. Cyclic channels take
    ''' their next tick. Sync channels take ticks only while a pulse is active, otherwise CodeOf0.
    ''' With OverWrite False, sync ticks equal to CodeOf0 are not written, and the call returns once
    ''' both sync pulses have ended, leaving the rest of the ring as it was.
    ''' </summary>
    Sub DAQ_DACPipePut(ByVal PBlockInd As Int32, ByVal NumPBlocks As Int32, Optional ByVal SkipDAC0 As Boolean = False, _
    Optional ByVal SkipDAC1 As Boolean = False, Optional ByVal OverWrite As Boolean = True)
        Dim i As Integer
        For i = 0 To NumPBlocks - 1
            Dim cur As Int16
            If Not SkipDAC0 Then
                If StepPulse0 = PulseModes.Pulse_Cyclic Then
                    Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 0), CShort(CStep.PChannel0.NextTik And &HFFF))
                Else
                    If ActSyncPulse0 Then
                        cur = CStep.PChannel0.NextTik
                        If OverWrite OrElse cur <> LC(FirstOutputChannel).Data.CodeOf0 Then Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 0), CShort(cur And &HFFF))
                        ' PInd back at 0 after NextTik ends the active pulse, so later pairs on
                        ' this channel get CodeOf0.
                        If CStep.PChannel0.PInd = 0 Then
                            ActSyncPulse0 = False
                            If Not OverWrite And Not ActSyncPulse1 Then Exit Sub
                        End If
                    Else
                        Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 0), CShort(LC(FirstOutputChannel).Data.CodeOf0 And &HFFF))
                    End If
                End If
            End If
            If Not SkipDAC1 Then
                If StepPulse1 = PulseModes.Pulse_Cyclic Then
                    Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 1), CShort(CStep.PChannel1.NextTik And &HFFF Or &H1000))
                Else
                    If ActSyncPulse1 Then
                        cur = CStep.PChannel1.NextTik
                        If OverWrite OrElse cur <> LC(LastOutputChannel).Data.CodeOf0 Then Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 1), CShort(cur And &HFFF Or &H1000))
                        If CStep.PChannel1.PInd = 0 Then
                            ActSyncPulse1 = False
                            If Not OverWrite And Not ActSyncPulse0 Then Exit Sub
                        End If
                    Else
                        Runtime.InteropServices.Marshal.WriteInt16(L1450XP.DACDataAddr, 2 * (PBlockInd + i * 2 + 1), CShort(LC(LastOutputChannel).Data.CodeOf0 And &HFFF Or &H1000))
                    End If
                End If
            End If
10:     Next
    End Sub

    ''' <summary>
    ''' Detects a crossing of SyncADCLevelCode between the previous and current sync samples, in the
    ''' direction SyncEdge selects; the new sample must be strictly past the level. Example with
    ''' level 500: 480 then 520 is rising, 520 then 480 is falling, and 520 then 500 is no crossing.
    ''' </summary>
    Function DAQ_SyncTest(ByVal Value As Int16) As Boolean
        SyncPrev = SyncCur
        SyncCur = Value
        If CStep.Data.SyncEdge = stEdgeType.Rising Then
            If SyncPrev <= SyncADCLevelCode And SyncADCLevelCode < SyncCur Then Return True
        Else
            If SyncPrev >= SyncADCLevelCode And SyncADCLevelCode > SyncCur Then Return True
        End If
        Return False
    End Function
    Sub DAQ_SyncStart(ByVal SyncAtADCPBlockInd As Int32)
        ' In Reg_Sync mode, registration begins RegDelay ms after this sync via NextRegTime_mks.
        ' Later syncs cannot start registration until delay plus duration have passed, or until
        ' RegPeriod seconds when that is set.
        If GTime_mks >= RegAvailableAT_mks Then
            RegAvailableAT_mks = GTime_mks
            If StepReg = RegModes.Reg_Sync Then
                ADCMode = ADCModes.ADC_SyncDelay
                NextRegTime_mks = GTime_mks + 1000 * CStep.Data.RegDelay
                If CStep.Data.RegPeriod = 0 Then
                    RegAvailableAT_mks = RegAvailableAT_mks + 1000 * CStep.Data.RegDelay + 1000 * CStep.Data.RegDuration
                Else
                    RegAvailableAT_mks = RegAvailableAT_mks + 1000000 * CStep.Data.RegPeriod
                End If
            End If
        End If
        ' Sync-mode pulse channels are rewound, and pulsing is held off until the longer pulse has
        ' played (TotalTiks pairs at DACPBlockTime_mks each). The already-filled DAC data is then
        ' rewritten from the sync point.
        If GTime_mks >= PulsingAvailableAT_mks Then
            PulsingAvailableAT_mks = GTime_mks
            ActSyncPulse0 = StepPulse0 = PulseModes.Pulse_Sync
            If ActSyncPulse0 Then
                CStep.PChannel0.Rewind()
                If PulsingAvailableAT_mks < CStep.PChannel0.TotalTiks * DACPBlockTime_mks + GTime_mks Then
                    PulsingAvailableAT_mks = CStep.PChannel0.TotalTiks * DACPBlockTime_mks + GTime_mks
                End If
            End If
            ActSyncPulse1 = (StepPulse1 = PulseModes.Pulse_Sync)
            If ActSyncPulse1 Then
                CStep.PChannel1.Rewind()
                If PulsingAvailableAT_mks < CStep.PChannel1.TotalTiks * DACPBlockTime_mks + GTime_mks Then
                    PulsingAvailableAT_mks = CStep.PChannel1.TotalTiks * DACPBlockTime_mks + GTime_mks
                End If
            End If
            If ActSyncPulse0 Or ActSyncPulse1 Then
                DAQ_SyncPulseRefresh(SyncAtADCPBlockInd)
            End If
        End If
        ' Stores the interval since the previous sync in ms, with that sync's time and date, only
        ' when SyncRaisedAt_mks is not negative; timeout-triggered calls count as syncs here too.
        If CStep.Data.SyncStorePeriods AndAlso SyncRaisedAt_mks >= 0 Then
            CStep.Add_SyncResult((GTime_mks - SyncRaisedAt_mks) / 1000, SyncRaisedAt_mks, DateAdd(DateInterval.Second, SyncRaisedAt_mks \ 1000000, PipesProcStarted_Date))
        End If

        SyncRaisedAt_mks = GTime_mks
        ' The next timeout is SyncTimeout seconds after this sync, or never when SyncTimeout is 0.
        SyncTimeoutAt_mks = IIf(CStep.Data.SyncTimeout, GTime_mks + 1000000 * CStep.Data.SyncTimeout, Int64.MaxValue)
    End Sub
    ''' <summary>
    ''' Rewrites the sync channels in the DAC ring from the slot matching the sync time up to
    ''' NextDACPBlockInd. The ADC slot becomes a time within the ADC buffer, then a DAC slot via (µs
    ''' + 30000) \ 10, rounded up to an even slot. Example: 12345 µs gives 42345 \ 10 = 4234,
    ''' already even; 4235 would become 4236.
    ''' </summary>
    Sub DAQ_SyncPulseRefresh(ByVal SyncAtADCPBlockInd As Int32)
        Dim SyncAtADCBuf_mks, ReqDACPBlockInd, CurDACPageInd, ReqDACPageInd, DiffPBlocks As Int32

        SyncAtADCBuf_mks = ADCPBlockTime_mks * (SyncAtADCPBlockInd \ ADCPBlockChannels)

        lbStringWriter.LockedTrace("--S1- SyncAtADCPBlockInd=" & CStr(SyncAtADCPBlockInd) & " SyncAtADCBuf_mks=" & CStr(SyncAtADCBuf_mks), lbStringWriter.swTraceType.Pipe)

        ReqDACPBlockInd = (SyncAtADCBuf_mks + 30000) \ 10
        ReqDACPBlockInd = ((ReqDACPBlockInd + 1) \ 2) * 2 Mod DACBufSize
        ReqDACPageInd = (ReqDACPBlockInd \ DACFIFO) * DACFIFO

        CurDACPageInd = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr) Mod DACBufSize
        ' DiffPBlocks is the forward distance from the DAC position's page to the required page,
        ' and equal pages count as a full ring. Above 2000, the start moves forward by CutPBlocks:
        ' DACBufSize − Diff, which is how far the required page lies behind the current one, plus
        ' one DACFIFO.
        DiffPBlocks = IIf(CurDACPageInd < ReqDACPageInd, ReqDACPageInd - CurDACPageInd, DACBufSize - CurDACPageInd + ReqDACPageInd)

        If DiffPBlocks > 2000 Then
            ' Example: current page 3000 and required page 2000 give Diff = DACBufSize − 1000, so
            ' CutPBlocks is 1000 + DACFIFO. Dropped leading idle ticks absorb CutPulses of that,
            ' and MaxSyncPulseShift_ms keeps the largest remainder as (CutPBlocks − CutPulses) ×
            ' 10 / 1000.
            Dim CutPBlocks As Int32 = DACBufSize - DiffPBlocks + DACFIFO
            Dim CutPulses As Int32 = DAQ_CutSyncPulses(CutPBlocks)
            ReqDACPBlockInd += CutPBlocks
            ReqDACPBlockInd = ReqDACPBlockInd Mod DACBufSize
            Dim ShiftShift As Double = (CutPBlocks - CutPulses) * 10 / 1000

            If MaxSyncPulseShift_ms < ShiftShift Then MaxSyncPulseShift_ms = ShiftShift
        End If


        ' Inactive sync channels, including cyclic ones, are skipped so their data stays. A
        ' wrapped range writes to the ring end first, then from 0 only while a pulse is still
        ' active.
        If ReqDACPBlockInd < NextDACPBlockInd Then
            DAQ_DACPipePut(ReqDACPBlockInd, (NextDACPBlockInd - ReqDACPBlockInd) / 2, Not ActSyncPulse0, Not ActSyncPulse1, False)
        Else
            DAQ_DACPipePut(ReqDACPBlockInd, (DACBufSize - ReqDACPBlockInd) / 2, Not ActSyncPulse0, Not ActSyncPulse1, False)
            If ActSyncPulse0 Or ActSyncPulse1 Then DAQ_DACPipePut(0, NextDACPBlockInd / 2, Not ActSyncPulse0, Not ActSyncPulse1, False)
        End If

        lbStringWriter.LockedTrace("--S3- Diff=" & CStr(DiffPBlocks) & _
        " CurDACPageInd=" & CStr(CurDACPageInd) & _
        " RefreshPBlockInd=" & CStr(ReqDACPBlockInd), lbStringWriter.swTraceType.Pipe)

        Return

    End Sub
    ''' <summary>
    ''' Drops leading idle ticks from the active sync pulses and returns the count in slots. The
    ''' count is limited by the shorter leading delay and by half the requested slot shift, and a
    ''' channel whose first value is not CodeOf0 allows no drop. Example: delays 300 and 500 with
    ''' 1000 requested slots give LocSyncPulseShift 500, Shift 300, and 600 returned.
    ''' </summary>
    Private Function DAQ_CutSyncPulses(ByVal DACSyncPulseShift As Int32) As Int32
        Dim d0Delay As Integer = Int32.MaxValue
        Dim d1Delay As Integer = Int32.MaxValue

        Dim LocSyncPulseShift As Integer = DACSyncPulseShift \ 2
        'if current sync pulses step<>0 then locvariable <- pulse delay ELSE locavariable is already set to maxvalue
        If ActSyncPulse0 Then d0Delay = IIf(CStep.PChannel0.VD(0).Value = LC(FirstOutputChannel).Data.CodeOf0, CStep.PChannel0.VD(0).Delay, 0)
        If ActSyncPulse1 Then d1Delay = IIf(CStep.PChannel1.VD(0).Value = LC(LastOutputChannel).Data.CodeOf0, CStep.PChannel1.VD(0).Delay, 0)

        Dim Shift As Int32 = Math.Min(d0Delay, d1Delay)

        'E R R O R: NO STEP SET
        If Shift = Int32.MaxValue Then
            MsgBox("Must not happen: Cutting SyncPulses: both absent")
            Return 0
        End If

        'M A T H S
        If Shift = 0 Then Return 0
        If Shift > LocSyncPulseShift Then Shift = LocSyncPulseShift

        If ActSyncPulse0 Then CStep.PChannel0.SkipFirstZeros(Shift)
        If ActSyncPulse1 Then CStep.PChannel1.SkipFirstZeros(Shift)
        Return Shift * 2
    End Function
    ''' <summary>
    ''' Polls the DAC position until it drops below the last value read, which only happens when it
    ''' wraps to the start of the ring.
    ''' </summary>
    Sub DAQ_1DACBufferSkip()
        Dim a, b As Int32
        a = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)

10:     Do
            b = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
            If b >= a Then
                a = b
            Else
                Return
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Same wait as DAQ_1DACBufferSkip, also watching the ADC position; i counts polls since either
    ''' position last changed.
    ''' </summary>
    Sub DAQ_1DACBufferSkip_Debug()
        Dim a1, b1, a2, b2, i As Int32
        a1 = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.ADCSyncAddr)
        a2 = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
        i = 0
10:     Do
            b1 = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.ADCSyncAddr)
            b2 = Runtime.InteropServices.Marshal.ReadInt32(L1450XP.DACSyncAddr)
            If b1 <> a1 Then
                i = 0
                a1 = b1
            End If
            If b2 <> a2 Then
                i = 0
                If b2 >= a2 Then
                    a2 = b2
                Else
                    Exit Do
                End If
            End If
            i += 1

        Loop
    End Sub

    Sub DAQ_TimeAlignPipes()
    End Sub
End Module
