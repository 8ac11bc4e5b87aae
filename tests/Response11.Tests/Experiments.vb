''' <summary>
''' Builds experiments the way the step dialog does: each setting through Experiment_Step's own
''' text property, each step put into the table by mdlStep.Step_InsertNew. Runs on the program's
''' thread.
''' </summary>
Public Module Experiments

    ''' <summary>
    ''' File, New Blank Experiment, with nothing unsaved to ask about.
    ''' </summary>
    Public Sub Blank()
        Experiment_SetChanged(False)
        fResponse.mnuFileNewBlank.PerformClick()
    End Sub

    ''' <summary>
    ''' A step appended at the end with the given settings, as "property=value" pairs, in order.
    ''' </summary>
    Public Function AddStep(ByVal ParamArray settings() As String) As Experiment_Step
        Dim st As New Experiment_Step(999)
        For Each s As String In settings
            Dim p() As String = s.Split("="c)
            If p(0) = "StepDuration" Then
                st.StepDuration(True) = p(1)
            Else
                CallByName(st, p(0), CallType.Let, p(1))
            End If
        Next
        Step_InsertNew(st)
        Return ExpSteps(ExpSteps.GetUpperBound(0))
    End Function

    ''' <summary>
    ''' Output-1 pulsing 1 V pulses of 2000 mks every 5000 mks.
    ''' </summary>
    Public ReadOnly Output1Pulses() As String = {"PulseMode0=1", "PulseType0=0", "PulseWidth0=2000", "PulseAmplitude0=1", "PulsePeriod0=5000"}

    ''' <summary>
    ''' A click on the toolbar's button, as the toolbar raises it.
    ''' </summary>
    Public Sub PressToolbar(ByVal b As ToolBarButton)
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(fResponse.tlbCommands, New Object() {New ToolBarButtonClickEventArgs(b)})
    End Sub

    Public Function Join(ByVal a() As String, ByVal ParamArray b() As String) As String()
        Dim r As New List(Of String)(a)
        r.AddRange(b)
        Return r.ToArray
    End Function

End Module
