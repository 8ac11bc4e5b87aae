Imports System.IO

''' <summary>
''' Round-trips experiments through Experiment_ToFile and Experiment_FromFile, all on the program's
''' thread via Ui.Run. Fill_Experiment builds one experiment with settings, steps and results that
''' the other test classes here also use. Each test saves it, blanks the program, loads it back and
''' checks that every part survived, or checks what a failed or scenario-only load leaves behind.
''' Files go to a shared temp folder and are recreated per test.
''' </summary>
<Collection("Program")>
Public Class FileTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "response-file-tests")

    ''' <summary>
    ''' Makes sure the folder exists and no earlier file of that name remains, so a load can only
    ''' see what this run saved.
    ''' </summary>
    Private Shared Function NewFile(ByVal name As String) As String
        Directory.CreateDirectory(Folder)
        Dim f As String = Path.Combine(Folder, name)
        If File.Exists(f) Then File.Delete(f)
        Return f
    End Function

    ''' <summary>
    ''' Two steps, a renamed channel, an executor and a two-line comment; step 1 holds one
    ''' registration (a ramp on Input-1) and one sync-period result, as a run leaves them.
    ''' </summary>
    Friend Shared Sub Fill_Experiment()
        Experiments.Blank()
        fResponse.txtExecutor.Text = "J. Smith"
        fResponse.txtComment.Text = "first line" & vbCrLf & "second, with a comma"
        LC(1).Name = "Force"
        LC(1).UserUnit = "N"
        ' Refresh_Channels carries the rename into the channels table, which SaveThenOpen checks
        ' after reopening (Tables(1) row 1).
        fResponse.Refresh_Channels()
        ' 6.9 is one of the values offered in the chart scale lists (see
        ' ResultsTests.ChartScales_GrowByTheGoldenRatio).
        ChartScale(2) = 6.9
        ChartDot(2) = True
        Dim st1 As Experiment_Step = Experiments.AddStep(Join(Output1Pulses, "StepType=1", "RegQuantity=3", "RegDuration=20"))
        Experiments.AddStep("StepType=2", "StepDuration=2", "RegPeriod=1", "SyncMode=1", "SyncSource=8", "SyncLevel=0.5", "SyncStorePeriods=True")
        ' StartedAt is 1000, and st1 becomes the owning step, so this becomes st1.pResFirst.
        Dim reg As New Experiment_Result(Experiment_Result.Res_Type.ADC_Results, ExpRegPoints, 10, 1000, #1/2/2026 3:04:05 AM#, st1)
        For k As Integer = 0 To ExpRegPoints - 1
            ' Point k's first value sits at index k*10 and gets code k*8. Point 7 therefore holds
            ' 56, which the reload test converts with CodeToUserUnits(8 * 7).
            reg.ADCData(k * 10) = CShort(k * 8)
        Next
        ' Marking every point as filled lets FillUserData convert all of them to user units.
        reg.NextPoint = ExpRegPoints
        reg.FillUserData()
        ' Two sync periods, 5.25 at shift 2000 and 4.75 at shift 7250. They are chained after the
        ' registration as a Sync_Results entry, and ResultsTests reads them back as "7,250 mks"
        ' and 4.75 ms.
        st1.Add_SyncResult(5.25, 2000, #1/2/2026 3:04:06 AM#)
        st1.Add_SyncResult(4.75, 7250, #1/2/2026 3:04:06 AM#)
        st1.ChangeStatus(stStepStatus.StepDone)
    End Sub

    <Fact>
    Public Sub SaveThenOpen_BringsTheWholeExperimentBack()
        Dim f As String = NewFile("x.csv")
        Dim saved As Date
        Ui.Run(Sub()
                   Fill_Experiment()
                   ' The Tag holds the experiment's date as a Date, so it can be compared after
                   ' reopening.
                   saved = CDate(fResponse.txtDate.Tag)
                   Assert.True(Experiment_ToFile(f))
                   Experiments.Blank()
                   ' A blank experiment has no step array at all. This confirms the data checked
                   ' below can only have come from the file.
                   Assert.Null(ExpSteps)
                   Assert.True(Experiment_FromFile(f))

                   Assert.Equal("J. Smith", fResponse.txtExecutor.Text)
                   Assert.Equal(New String() {"first line", "second, with a comma"}, fResponse.txtComment.Lines)
                   ' The comparison is on ToString, so only the shown precision has to survive the
                   ' file.
                   Assert.Equal(saved.ToString, CDate(fResponse.txtDate.Tag).ToString)
                   ' The experiment takes its name from the file name without extension.
                   Assert.Equal("x", fResponse.txtExperiment.Text)
                   Assert.Equal("Stopped", fResponse.txtStatus.Text)
                   Assert.Equal(Assembly_Name & ": x [Stopped]", fResponse.Text)
                   Assert.Equal("Is Not Changed", fResponse.lblChanged.Text)
                   Assert.Equal("Force", LC(1).Name)
                   Assert.Equal("Force", fResponse.dstExperiment.Tables(1).Rows(1)(1))
                   Assert.Equal("N", LC(1).UserUnit)
                   Assert.Equal(6.9, ChartScale(2))
                   Assert.True(ChartDot(2))

                   Assert.Equal(2, ExpSteps.Length)
                   Assert.Equal(3, ExpSteps(0).Data.RegQuantity)
                   Assert.Equal(2000, ExpSteps(0).Pulse0.Width)
                   Assert.Equal(stStepStatus.StepDone, ExpSteps(0).Data.StepStatus)
                   Assert.Equal(stStepType.Step_Duration_Controlled, ExpSteps(1).Data.StepType)
                   Assert.Equal(0.5, ExpSteps(1).Data.SyncLevel)
                   Assert.Equal(8, ExpSteps(1).Data.SyncSource)
                   ' Column 1 of the steps table shows each step's status text.
                   Assert.Equal(New String() {"Done", "New"}, New String() {CStr(fResponse.dstExperiment.Tables(0).Rows(0)(1)), CStr(fResponse.dstExperiment.Tables(0).Rows(1)(1))})

                   Dim reg As Experiment_Result = ExpSteps(0).pResFirst
                   Assert.Equal(Experiment_Result.Res_Type.ADC_Results, reg.Type)
                   Assert.Equal(1000, reg.StartedAt)
                   Assert.Equal(LC(0).CodeToUserUnits(8 * 7), reg.UserData(0, 7))
                   ' Results of a step form a singly linked list through pNext: the registration
                   ' first, then the sync result, then Nothing.
                   Dim sync As Experiment_Result = reg.pNext
                   Assert.Equal(Experiment_Result.Res_Type.Sync_Results, sync.Type)
                   Assert.Equal(2, sync.NextPoint)
                   Assert.Equal(4.75, sync.SyncPeriods(1))
                   Assert.Null(sync.pNext)
               End Sub)
    End Sub

    <Fact>
    Public Sub Open_RefusesAFileThatIsNotAResponseDataFile()
        Dim f As String = NewFile("not-response.csv")
        ' A file whose "&&&" header row names another file type.
        File.WriteAllText(f, vbCrLf & """&&&"",""Some Other File"",3" & vbCrLf)
        Ui.Run(AddressOf Fill_Experiment)
        Ui.ClearDialogs()
        ' Dismisses the error message box that the refused open shows.
        Ui.Expect(Click("OK"))
        Ui.Run(Sub()
                   Assert.False(Experiment_FromFile(f))
                   ' A failed open leaves a blank experiment, not the one filled before it. This
                   ' shows in the empty steps table and in LC(1) being back at its default name.
                   Assert.Null(ExpSteps)
                   Assert.Equal(0, fResponse.dstExperiment.Tables(0).Rows.Count)
                   Assert.Equal("New", fResponse.txtStatus.Text)
                   Assert.Equal("", fResponse.txtExperiment.Text)
                   Assert.Equal("LC Input-2", LC(1).Name)
               End Sub)
        Assert.StartsWith("Error opening Experiment from file '" & f & "':" & vbCrLf & "Reading file: 'Some Other File' is got but 'Response Data File' is expected.", Ui.Dialogs(0))
    End Sub

    <Fact>
    Public Sub NewOnScenario_KeepsStepsAndChannelsAsNewWithoutAName()
        Dim f As String = NewFile("scenario.csv")
        Ui.Run(Sub()
                   Fill_Experiment()
                   Assert.True(Experiment_ToFile(f))
                   Experiments.Blank()
                   ' Loading the scenario keeps the steps and channels but not the results or the
                   ' experiment name, and names the scenario after the file.
                   Experiment_LoadScenarioOf(f, True)
                   Assert.Equal(New String() {"New", "New"}, Array.ConvertAll(ExpSteps, Function(s) tStepStatus(s.Data.StepStatus)))
                   Assert.Null(ExpSteps(0).pResFirst)
                   Assert.Equal("Force", LC(1).Name)
                   Assert.Equal("", fResponse.txtExperiment.Text)
                   Assert.Equal("scenario", fResponse.txtScenario.Text)
               End Sub)
        ' With no name, Save asks for one.
        Ui.ClearDialogs()
        ' Closing the dialog cancels it, so no file is written.
        Ui.Expect(Sub(d) d.Close())
        Ui.Run(Sub() fResponse.mnuFileSave.PerformClick())
        Assert.Equal(New String() {"Save Experiment As ..."}, Ui.Dialogs.ToArray)
    End Sub

End Class
