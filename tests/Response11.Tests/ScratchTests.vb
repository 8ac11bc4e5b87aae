<Collection("Program")>
Public Class ScratchTests
    <Fact>
    Public Sub Scratch()
        Ui.Run(Sub() Experiments.Blank())
        Ui.ClearDialogs()
        ' offline
        Ui.Expect(Click("OK"))
        Ui.Run(Sub()
                   fResponse.mnuFileDAQOffLine.PerformClick()
                   Console.WriteLine("offline checked " & fResponse.mnuFileDAQOffLine.Checked)
                   fResponse.mnuExpStart.PerformClick()
                   fResponse.mnuFileDAQOffLine.PerformClick()
               End Sub)
        Console.WriteLine("1 dialogs: " & String.Join("|", Ui.Dialogs))
        ' manual step
        Ui.ClearDialogs()
        Ui.Expect(Fill(Of frmStep)(Sub(f) Console.WriteLine("btn=" & f.btnOK.Text & " ro=" & f.txtStepNumber.ReadOnly), "Execute"))
        Ui.Run(Sub() fResponse.mnuExpManualStep.PerformClick(), 60)
        Ui.Run(Sub() Console.WriteLine("manual: " & ExpSteps.Length & " " & ExpSteps(0).StepStatus & " regs=" & ExpSteps(0).ResRegNumber & " btn=" & fStep.btnOK.Text))
        Console.WriteLine("2 dialogs: " & String.Join("|", Ui.Dialogs))
        ' user input step
        Ui.ClearDialogs()
        Ui.Run(Sub() Experiments.AddStep("StepType=0", "RegMode=0"))
        Ui.Expect(Click("No"), Click("Yes"), Sub(f)
                                                 Find(Of TextBox)(f).Text = "typed"
                                                 Ui.Press(CType(f.AcceptButton, Button))
                                             End Sub)
        Ui.Run(Sub() fResponse.mnuExpStart.PerformClick(), 60)
        Ui.Run(Sub() Console.WriteLine("input: " & ExpSteps(1).StepStatus & " text=" & ExpSteps(1).Data.StepText & " row=" & CStr(fResponse.dstExperiment.Tables(0).Rows(1)(2))))
        Console.WriteLine("3 dialogs: " & String.Join("|", Ui.Dialogs))
        ' stop
        Ui.ClearDialogs()
        Ui.Run(Sub() Experiments.AddStep("StepType=2", "StepDuration=30"))
        Ui.Expect(Click("No"), Click("Yes"))
        Dim th As New Threading.Thread(Sub() Ui.Run(Sub() fResponse.mnuExpStart.PerformClick(), 60))
        th.Start()
        Threading.Thread.Sleep(3000)
        Ui.Expect(Click("Yes"))
        Dim t0 = Now
        Ui.Run(Sub() fResponse.mnuExpStop.PerformClick())
        th.Join()
        Ui.Run(Sub() Console.WriteLine("stop: after " & (Now - t0).TotalSeconds & " " & ExpSteps(2).StepStatus & " exp=" & fResponse.txtStatus.Text))
        Console.WriteLine("4 dialogs: " & String.Join("|", Ui.Dialogs))
        ' reset
        Ui.ClearDialogs()
        Ui.Expect(Click("Yes"), Click("No"))
        Ui.Run(Sub() fResponse.mnuExpReset.PerformClick())
        Ui.Run(Sub() Console.WriteLine("reset: " & String.Join(",", Array.ConvertAll(ExpSteps, Function(s) s.StepStatus)) & " res=" & (ExpSteps(0).pResFirst Is Nothing) & " cmb=" & fResponse.cmbReg.Items.Count & " exp=" & fResponse.txtStatus.Text))
        Console.WriteLine("5 dialogs: " & String.Join("|", Ui.Dialogs))
    End Sub
End Class
