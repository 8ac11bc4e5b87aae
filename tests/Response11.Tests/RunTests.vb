''' <summary>
''' Runs the started program end to end: each test builds an experiment on the program's thread,
''' queues the answers for the modal dialogs that Start brings up, presses the toolbar Start, and
''' then checks the step statuses, the stored registrations and their samples. Results walks a
''' step's linked results from pResFirst through pNext and keeps one type. RisingEdges turns a
''' channel's samples into the indices of upward crossings. The class joins the "Program"
''' collection, so its tests share one running program and run one at a time. Each test clears the
''' dialog log before queuing answers, because answers are used strictly in order. The last two
''' tests call the detection code directly.
''' </summary>
<Collection("Program")>
Public Class RunTests

    ''' <summary>
    ''' Points where the channel's data rises through the level.
    ''' </summary>
    Private Shared Function RisingEdges(ByVal r As Experiment_Result, ByVal ch As Integer, ByVal level As Double) As List(Of Integer)
        ' Collects each k where sample k-1 is below the level and sample k is at or above it, so a
        ' run of samples on the level counts once. The loop starts at 1 because each test looks
        ' one sample back. For example, samples 0, 0.2, 1, 1, 0, 1 at level 0.5 give {2, 5}.
        Dim edges As New List(Of Integer)
        For k As Integer = 1 To r.UserDataPoints - 1
            If r.UserData(ch, k - 1) < level AndAlso level <= r.UserData(ch, k) Then edges.Add(k)
        Next
        Return edges
    End Function

    ''' <summary>
    ''' Keeps the step's results of one type in list order; the list is empty if pResFirst is
    ''' Nothing.
    ''' </summary>
    Private Shared Function Results(ByVal st As Experiment_Step, ByVal type As Experiment_Result.Res_Type) As List(Of Experiment_Result)
        Dim list As New List(Of Experiment_Result)
        Dim r As Experiment_Result = st.pResFirst
        While r IsNot Nothing
            If r.Type = type Then list.Add(r)
            r = r.pNext
        End While
        Return list
    End Function

    <Fact>
    Public Sub Start_RunsTheStepsOnTheBoard()
        Ui.Run(Sub()
                   Experiments.Blank()
                   ' Channel 8 is Output-1 in the ten-row channel table (rows 0–7 are inputs, rows
                   ' 8–9 outputs), so step 2 synchronises on the pulses that both steps drive.
                   Experiments.AddStep(Join(Output1Pulses, "StepType=1", "RegQuantity=3", "RegDuration=20"))
                   Experiments.AddStep(Join(Output1Pulses, "StepType=2", "StepDuration=2", "RegPeriod=1", "SyncMode=1",
                                            "SyncSource=8", "SyncLevel=0.5", "SyncStorePeriods=True"))
               End Sub)
        Ui.ClearDialogs()
        ' The first answer declines saving the changed experiment and the second confirms the
        ' start; the Dialogs check below proves that order.
        Ui.Expect(Click("No"), Click("Yes"))
        Ui.Run(Sub() Experiments.PressToolbar(fResponse.tbbExpStart), 60)
        Assert.Equal(New String() {"Do you want to save changes made to current Experiment?", "Start Experiment?"}, Ui.Dialogs.ToArray)
        Ui.Run(Sub()
                   Assert.Equal(New String() {"Done", "Done"}, Array.ConvertAll(ExpSteps, Function(s) tStepStatus(s.Data.StepStatus)))
                   Assert.Equal("Done", fResponse.txtStatus.Text)

                   ' Step 1 ends after its three registrations, step 2 by its duration with one
                   ' registration a second.
                   Dim regs1 As List(Of Experiment_Result) = Results(ExpSteps(0), Experiment_Result.Res_Type.ADC_Results)
                   Dim regs2 As List(Of Experiment_Result) = Results(ExpSteps(1), Experiment_Result.Res_Type.ADC_Results)
                   Assert.Equal(3, regs1.Count)
                   ' The range lets a 2 s step at one registration a second end on either side of
                   ' a third registration.
                   Assert.InRange(regs2.Count, 2, 3)
                   ' The registration list on the form holds every registration of the run, from
                   ' both steps.
                   Assert.Equal(regs1.Count + regs2.Count, fResponse.cmbReg.Items.Count)

                   ' Output-1 reads back its pulses, between 0 and 1 V.
                   Dim r As Experiment_Result = regs1(0)
                   Assert.Equal(ExpRegPoints, r.UserDataPoints)
                   Assert.InRange(r.Amplitude(8), 0.95, 1.05)
                   ' The sample five points after the first rising edge must already sit on the
                   ' pulse's high level.
                   Assert.InRange(r.UserData(8, RisingEdges(r, 8, 0.5)(0) + 5), 0.95, 1.05)
                   ' 20 ms in 200 points keeps every second 50 mks block: a 5000 mks period is
                   ' 50 points.
                   Dim edges As List(Of Integer) = RisingEdges(r, 8, 0.5)
                   ' 200 points at 50 per period hold four periods, so 3 or 4 edges fall inside,
                   ' depending on where the first pulse starts.
                   Assert.InRange(edges.Count, 3, 4)
                   ' Spacing between two edges may be off by one point, depending on where each
                   ' crossing falls between samples.
                   Assert.InRange(edges(1) - edges(0), 49, 51)

                   ' Synchronisation on Output-1's rising edge stores its 5 ms periods.
                   Dim syncs As List(Of Experiment_Result) = Results(ExpSteps(1), Experiment_Result.Res_Type.Sync_Results)
                   Assert.NotEmpty(syncs)
                   ' NextPoint is the count of stored periods; it must reach at least 100 and stay
                   ' within ExpRegPoints.
                   Assert.InRange(syncs(0).NextPoint, 100, ExpRegPoints)
                   For k As Integer = 0 To syncs(0).NextPoint - 1
                       ' Each stored period lies within 2% of 5 ms.
                       Assert.InRange(syncs(0).SyncPeriods(k), 4.9, 5.1)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub Start_OnTheResultsTab_EndsAUserInputStepThroughItsDialogAndRunsTheNext()
        Ui.Run(Sub()
                   Experiments.Blank()
                   ' Step 1 ends through its dialog (StepType=0, per the test name); step 2 then
                   ' makes one registration.
                   Experiments.AddStep("StepType=0")
                   Experiments.AddStep("RegQuantity=1")
                   fResponse.tabResponse.SelectedTab = fResponse.tbpResults
               End Sub)
        Ui.ClearDialogs()
        ' The user answers after two seconds, while the board goes on registering the step.
        Ui.Expect(Click("No"), Click("Yes"),
                  Sub(f) Threading.Tasks.Task.Delay(2000).ContinueWith(Sub(t) f.BeginInvoke(Fill(Of Form)(Sub(d) Find(Of TextBox)(d).Text = "hello user", "OK"), f)))
        ' A hang on the form's thread fails here, after 60 seconds.
        Ui.Run(Sub() Experiments.PressToolbar(fResponse.tbbExpStart), 60)
        ' Dialogs(2) is the third dialog, after the save and start prompts; its caption carries
        ' this suffix.
        Assert.EndsWith(" - User Input controlled Step Duration Dialog", Ui.Dialogs(2))
        Ui.Run(Sub()
                   Assert.Equal(New String() {"Done", "Done"}, Array.ConvertAll(ExpSteps, Function(s) tStepStatus(s.Data.StepStatus)))
                   ' The text typed in the input box becomes the step's summary in column 2 of the
                   ' experiment table.
                   Assert.Equal("hello user", fResponse.dstExperiment.Tables(0).Rows(0)(2))
                   ' Start becomes available again once the run has ended.
                   Assert.True(fResponse.mnuExpStart.Enabled)
               End Sub, 10)
    End Sub

    <Fact>
    Public Sub Start_RunsAStepStartingWhereTheADCRingEnds()
        ' The first step starts on DAC page 1, just after the ring's wrap. Its registration waits
        ' for the 1 s sync timeout (Input-1 stays at 0) and 233 ms more, so the second step starts
        ' on page 2, whose ADC slot two pages back is the ring's end, 50000.
        Ui.Run(Sub()
                   Experiments.Blank()
                   ' SyncSource=0 is Input-1 in the channel table.
                   Experiments.AddStep("RegQuantity=1", "SyncMode=1", "SyncSource=0", "SyncLevel=0.5", "SyncTimeout=1", "RegSync=True", "RegDelay=233")
                   Experiments.AddStep("RegQuantity=1")
               End Sub)
        Ui.ClearDialogs()
        Ui.Expect(Click("No"), Click("Yes"))
        Ui.Run(Sub() Experiments.PressToolbar(fResponse.tbbExpStart), 60)
        ' The test passes only if both steps reach Done within 10 s.
        Ui.Run(Sub() Assert.Equal(New String() {"Done", "Done"}, Array.ConvertAll(ExpSteps, Function(s) tStepStatus(s.Data.StepStatus))), 10)
    End Sub

    <Fact>
    Public Sub SyncTest_FindsTheEdgeCrossingTheLevel()
        Ui.Run(Sub()
                   CStep = New Experiment_Step(1)
                   ' Level 500, previous code 480; the asserts treat each call's code as the
                   ' previous one for the next call.
                   SyncADCLevelCode = 500
                   SyncCur = 480
                   ' For 480 to 520 the call returns True, since it rises across 500. For 520 to
                   ' 530 it returns False, since both codes are above. For 530 to 400 it returns
                   ' False, since that is a fall.
                   Assert.True(DAQ_SyncTest(520))
                   Assert.False(DAQ_SyncTest(530))
                   Assert.False(DAQ_SyncTest(400))
                   ' From 400, reaching 500 exactly is not yet a crossing; 500 to 501 is.
                   Assert.False(DAQ_SyncTest(500))
                   Assert.True(DAQ_SyncTest(501))
                   ' With SyncEdge "1", the call returns True for 501 to 499, which falls across
                   ' 500, and False for 499 to 600.
                   CStep.SyncEdge = "1"
                   Assert.True(DAQ_SyncTest(499))
                   Assert.False(DAQ_SyncTest(600))
               End Sub)
    End Sub

    <Fact>
    Public Sub FrequencyDetector_AveragesThePeriodsAndResetsAfterTheTimeout()
        Dim fd As New FrequencyDetector
        fd.ResetDetector(100, 4, 0, 0, 50000)
        Dim t As Long = 0
        ' Each cycle raises the code to 200 and drops it to 0 2000 mks later, with edges every
        ' 5000 mks: 1000000 / 5000 = 200 Hz.
        For p As Integer = 1 To 3
            fd.AcceptSignalCode(200, t)
            fd.AcceptSignalCode(0, t + 2000)
            t += 5000
        Next
        Assert.Equal(200.0, fd.Frequency, 6)
        For p As Integer = 1 To 3
            fd.AcceptSignalCode(200, t)
            fd.AcceptSignalCode(0, t + 2000)
            t += 10000
        Next
        ' Edges at 0, 5000, 10000, 15000, 25000 and 35000 mks: the last four periods span 30000.
        Assert.Equal(1000000.0 * 4 / 30000, fd.Frequency, 6)
        ' After 60000 mks with no new edge, the detector reports 0, which is the timeout reset
        ' named by the test.
        fd.AcceptSignalCode(0, t + 60000)
        Assert.Equal(0.0, fd.Frequency)
    End Sub

End Class
