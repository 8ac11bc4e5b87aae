''' <summary>
''' Exercises the step table through the Step menu and the step dialog, and checks the summaries
''' that steps write into the experiment table. Each menu action opens a modal frmStep, and its
''' answer is queued beforehand with StepDialog. StepDialog fills controls by name through SetFields
''' and presses OK. SelectStep sets the grid's current row, which Insert, Edit and Delete act on.
''' Column reads one column of Tables(0) as strings so a whole column can be compared at once. Table
''' reads go through Ui.Run or Ui.Eval, so they happen on the program's thread.
''' </summary>
<Collection("Program")>
Public Class StepTests

    ''' <summary>
    ''' An answer for the step dialog: each "property=value" goes into the field of that property
    ''' (a list takes the index), then OK.
    ''' </summary>
    Private Shared Function StepDialog(ByVal ParamArray fields() As String) As Action(Of Form)
        Return Fill(Of frmStep)(Sub(f) SetFields(f, fields), "OK")
    End Function

    Private Shared Sub SetFields(ByVal f As frmStep, ByVal fields() As String)
        For Each s As String In fields
            Dim p() As String = s.Split("="c)
            ' Searches child controls at any depth and takes the first match; a name with no
            ' control fails on the index.
            Dim c As Control = f.Controls.Find(p(0), True)(0)
            ' Combo boxes take the value as an index: "StepType=2" selects the third entry. Other
            ' controls get the text.
            If TypeOf c Is ComboBox Then CType(c, ComboBox).SelectedIndex = CInt(p(1)) Else c.Text = p(1)
        Next
    End Sub

    Private Shared Sub SelectStep(ByVal row As Integer)
        fResponse.dgrSteps.CurrentRowIndex = row
    End Sub

    Private Shared Function Column(ByVal col As Integer) As String()
        Dim r As New List(Of String)
        For Each row As DataRow In fResponse.dstExperiment.Tables(0).Rows
            r.Add(CStr(row(col)))
        Next
        Return r.ToArray
    End Function

    <Fact>
    Public Sub StepMenu_AddsInsertsEditsAndDeletesSteps()
        Ui.Run(AddressOf Experiments.Blank)
        Ui.ClearDialogs()
        ' There are three answers for three New clicks, used in that order: a user-text step, a
        ' counted step and a timed step.
        Ui.Expect(StepDialog("StepType=0", "StepText=wait"), StepDialog("StepType=1", "RegQuantity=3"),
                  StepDialog("StepType=2", "StepDuration=2"))
        Ui.Run(Sub()
                   For i As Integer = 1 To 3
                       fResponse.mnuMStepNew.PerformClick()
                   Next
               End Sub)
        ' Column 2 is each step's summary.
        Assert.Equal(New String() {"wait", "3 registrations", "Execute 2 sec."}, Ui.Eval(Function() Column(2)))

        Ui.Expect(StepDialog("RegQuantity=5"))
        Ui.Run(Sub()
                   SelectStep(1)
                   ' With row 1 current, Insert puts the new step second and renumbers the rest,
                   ' so column 0 runs 1 to 4.
                   fResponse.mnuMStepInsert.PerformClick()
               End Sub)
        Assert.Equal(New String() {"1", "2", "3", "4"}, Ui.Eval(Function() Column(0)))
        Assert.Equal(New String() {"wait", "5 registrations", "3 registrations", "Execute 2 sec."}, Ui.Eval(Function() Column(2)))

        ' Row 2 is now the 3-registration step; editing makes it 7 registrations with synchronous
        ' registration.
        Ui.Expect(StepDialog("RegQuantity=7", "RegSync=1"))
        Ui.Run(Sub()
                   SelectStep(2)
                   fResponse.mnuMStepEdit.PerformClick()
               End Sub)
        ' Answers the delete confirmation for step 1, the user-text step.
        Ui.Expect(Click("Yes"))
        Ui.Run(Sub()
                   SelectStep(0)
                   fResponse.mnuMStepDelete.PerformClick()
               End Sub)

        Ui.Run(Sub()
                   Assert.Equal(New String() {"1", "2", "3"}, Column(0))
                   Assert.Equal(New String() {"New", "New", "New"}, Column(1))
                   Assert.Equal(New String() {"5 registrations", "7 registrations", "Execute 2 sec."}, Column(2))
                   ' Column 3 describes registration of the first remaining step, the former step
                   ' 2.
                   Assert.Equal("Duration 10 ms, continuous Registration", Column(3)(0))
                   ' StepNumber is renumbered after the delete, as column 0 is.
                   Assert.Equal(New Integer() {1, 2, 3}, Array.ConvertAll(ExpSteps, Function(s) s.Data.StepNumber))
                   Assert.Equal("Is Changed", fResponse.lblChanged.Text)
               End Sub)
        Assert.Equal("Are you sure you want to delete Step number 1 ?", Ui.Dialogs.Last)
        ' No dialog came without a queued answer.
        Assert.DoesNotContain(Ui.Dialogs, Function(d) d.StartsWith("UNEXPECTED"))
    End Sub

    <Fact>
    Public Sub StepDialog_RefusedValueKeepsTheDialogOpenAndCancelChangesNothing()
        Dim stillOpen As Boolean
        Ui.Run(Sub()
                   Experiments.Blank()
                   Experiments.AddStep("RegQuantity=4")
                   SelectStep(0)
               End Sub)
        Ui.ClearDialogs()
        ' The answer enters RegQuantity 0 and presses OK. The refusal message box opens inside
        ' that click and takes the queued Click("OK"), so Dialogs(1) is its text. Once it closes,
        ' the dialog stays open with focus on RegQuantity, and Cancel then closes it.
        Ui.Expect(Sub(f)
                      SetFields(CType(f, frmStep), {"StepText=changed", "RegQuantity=0"})
                      Ui.Press(CType(f, frmStep).btnOK)
                      stillOpen = f.Visible AndAlso f.ActiveControl Is f.Controls.Find("RegQuantity", True)(0)
                      Ui.Press(CType(f, frmStep).btnCancel)
                  End Sub, Click("OK"))
        Ui.Run(Sub() fResponse.mnuMStepEdit.PerformClick())
        Assert.True(stillOpen)
        Assert.Equal("Registrations Quantity of the Step." & vbCrLf & vbCrLf & "'0' is specified." & vbCrLf & "Available values are: 1 to 999.", Ui.Dialogs(1))
        Ui.Run(Sub()
                   ' Cancel leaves the step as it was: 4 registrations, an empty text, and no
                   ' change flag on the dialog.
                   Assert.Equal(4, ExpSteps(0).Data.RegQuantity)
                   Assert.Equal("", ExpSteps(0).Data.StepText)
                   Assert.False(fStep.Is_Changed)
               End Sub)
    End Sub

    <Fact>
    Public Sub NewStep_NeverGoesBeforeTheFirstStepNotDone()
        Ui.Run(Sub()
                   Experiments.Blank()
                   For i As Integer = 1 To 3
                       Experiments.AddStep("RegQuantity=" & i)
                   Next
                   ' With steps 1 and 2 Done, step 3 is the first step not Done.
                   ExpSteps(0).Data.StepStatus = stStepStatus.StepDone
                   ExpSteps(1).Data.StepStatus = stStepStatus.StepDone
                   SelectStep(0)
               End Sub)
        Ui.ClearDialogs()
        Ui.Expect(StepDialog("RegQuantity=9"))
        ' Row 0 is current, yet the new step lands third: quantities become 1, 2, 9, 3.
        Ui.Run(Sub() fResponse.mnuMStepInsert.PerformClick())
        Ui.Run(Sub()
                   Assert.Equal(New Integer() {1, 2, 9, 3}, Array.ConvertAll(ExpSteps, Function(s) s.Data.RegQuantity))
                   Assert.Equal(New String() {"1", "2", "3", "4"}, Column(0))
                   Assert.Equal(3, ExpSteps(2).Data.StepNumber)
               End Sub)
        ' A number typed before the first step not Done is moved there too.
        Ui.Expect(StepDialog("StepNumber=1", "RegQuantity=8"))
        Ui.Run(Sub() fResponse.mnuMStepInsert.PerformClick())
        Ui.Run(Sub()
                   Assert.Equal(New Integer() {1, 2, 8, 9, 3}, Array.ConvertAll(ExpSteps, Function(s) s.Data.RegQuantity))
                   Assert.Equal(New String() {"1", "2", "3", "4", "5"}, Column(0))
                   Assert.Equal(3, ExpSteps(2).Data.StepNumber)
               End Sub)
    End Sub

    <Fact>
    Public Sub NewStep_RefusedWhenTheTableHoldsTheMaximum()
        Ui.Run(Sub()
                   Experiments.Blank()
                   Dim tbl As DataTable = fResponse.dstExperiment.Tables(0)
                   ' Rows are added directly, without steps, so the table reaches MaxStep and New
                   ' is refused at once.
                   For i As Integer = 1 To MaxStep
                       tbl.Rows.Add(tbl.NewRow())
                   Next
               End Sub)
        Ui.ClearDialogs()
        Ui.Expect(Click("OK"))
        Ui.Run(Sub() fResponse.mnuMStepNew.PerformClick())
        ' Empties the table again so later tests and the final exit see no leftover rows.
        Ui.Run(Sub() fResponse.dstExperiment.Tables(0).Rows.Clear())
        Assert.Equal(New String() {"It is not possible to add new Step." & vbCrLf & vbCrLf & "Maximum number of Steps is 999."}, Ui.Dialogs.ToArray)
    End Sub

    <Fact>
    Public Sub PulseSeriesPeriod_OfASeriesLongerThanItsRangeIsContinuousOnly()
        Ui.Run(Sub()
                   Experiments.Blank()
                   For Each ch As String In {"0", "1"}
                       ' 5000 pulses of 1 s last 5000000 ms, beyond the 99999 ms a series period
                       ' may have.
                       Dim st As Experiment_Step = Experiments.AddStep("PulseMode" & ch & "=1", "PulsePeriod" & ch & "=1000000",
                                                                       "PulseSeriesQuantity" & ch & "=5000", "PulseSeriesPeriod" & ch & "=0")
                       ' The setter runs late-bound, so its error arrives wrapped; the loop
                       ' unwraps it to the innermost exception.
                       Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() CallByName(st, "PulseSeriesPeriod" & ch, CallType.Let, "99999"))
                       While ex.InnerException IsNot Nothing
                           ex = ex.InnerException
                       End While
                       ' The message bounds the range by the series length: 5000 pulses × 1 s =
                       ' 5000000 ms.
                       Assert.EndsWith("or 5000000 to 99999 ms.", ex.Message)
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub FillDataRow_WritesEachSummary()
        Ui.Run(Sub()
                   Experiments.Blank()
                   ' StepDuration 3725 s is 3600 + 120 + 5, shown below as 1 h. 2 min. 5 sec.
                   Dim st As Experiment_Step = Experiments.AddStep(Join(Output1Pulses, "StepType=2", "StepDuration=3725",
                       "RegSync=True", "RegDelay=5", "RegPeriod=2", "SyncMode=1", "SyncSource=8", "SyncLevel=0.5",
                       "SyncStorePeriods=True", "PulseSeriesQuantity0=3", "PulseSeriesPeriod0=20", "PulseSeriesType0=1"))
                   Dim row As DataRow = fResponse.dstExperiment.Tables(0).Rows(0)
                   Assert.Equal("Execute 1 h. 2 min. 5 sec.", row(2))
                   Assert.Equal("Duration 10 ms, synchronous, 5 ms delayed, every 2 sec.", row(3))
                   Assert.Equal("On Rising edge of LC Output-1 at 0.5 V. Store Synchronization Periods. Timeout 10 sec.", row(4))
                   ' Shows the Output-1 pulses from Output1Pulses, plus the series settings given
                   ' here: every 20 ms, 3 pulses, type 1.
                   Assert.Equal("Every 20 ms '0->Amplitude' series of 3 pulses At 200 Hz 'Unipolar' 2000 mks each, 1 V", row(5))
                   Assert.Equal("Disabled", row(6))
                   Assert.Equal("Samples every 1000mks, uses 10 periods", row(7))
               End Sub)
    End Sub

End Class
