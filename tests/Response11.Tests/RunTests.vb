<Collection("Program")>
Public Class RunTests

    <Fact>
    Public Sub Start_RunsTheStepsOnTheBoard()
        Ui.Run(Sub()
                   Experiments.Blank()
                   Experiments.AddStep(Join(Output1Pulses, "StepType=1", "RegMode=1", "RegQuantity=3", "RegDuration=20"))
               End Sub)
        Ui.ClearDialogs()
        Ui.Expect(Click("No"), Click("Yes"))
        Ui.Run(Sub() fResponse.mnuExpStart.PerformClick(), 60)
        Ui.Run(Sub()
                   Assert.Equal(stStepStatus.StepDone, ExpSteps(0).Data.StepStatus)
                   Assert.Equal("Done", fResponse.txtStatus.Text)
                   Assert.Equal(3, ExpSteps(0).ResRegNumber)
                   Dim r As Experiment_Result = ExpSteps(0).pResFirst
                   Assert.Equal(ExpRegPoints, r.NextPoint)
                   r.FillUserData()
                   Assert.InRange(r.Amplitude(8), 0.9, 1.1)
               End Sub)
        Assert.Equal(New String() {"Do you want to save changes made to current Experiment?", "Start Experiment?"}, Ui.Dialogs.ToArray)
    End Sub

End Class
