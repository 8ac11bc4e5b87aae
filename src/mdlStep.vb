Public Module mdlStep

#Region "Types"

    Public Enum stStepStatus
        StepError
        StepNew
        StepReady
        StepExecuting
        StepDone
    End Enum

    Public Enum stStepType
        User_Input_Controlled
        Registration_Quantity_Controlled
        Step_Duration_Controlled
    End Enum

    Public Enum stMode
        Disabled
        Following_Parameters
        Same_as_Previous_Step
    End Enum

    Public Enum stEdgeType
        Rising
        Falling
    End Enum

    Public Enum stPulseType
        Unipolar
        Bipolar
    End Enum

    Public Enum stSeriesType
        All_Equal
        Zero_To_Amplitude
        Zero_To_Amplitude_To_Zero
        Amplitude_To_Zero
    End Enum

    Public Structure Pulse_Data
        'Simple pulse or at series
        Dim Mode As stMode            'Москва/Амино-Кислота; "FollowingParameters", "Same as Previous Step"
        Dim Width As Integer          'ms
        Dim Amplitude As Double      'mv
        Dim Period As Integer         'ms, not including Width and Delay; unused == 1
        Dim Type As stPulseType        ' "Unipolar", "Bipolar"
        'Pulse_Series
        Dim SeriesQuantity As Integer ' 0 not allowed    (here to Amplitude)
        Dim SeriesPeriod As Integer   'ms, not including Width and Delay; unused == 1
        Dim SeriesType As stSeriesType     'Москва; "AllEqual", "0->Amplitude", "0->Amplitude->0"
        Dim Sync As Boolean          'Москва; True, False
        Dim Delay As Integer         'ms; Москва; unused == 0
    End Structure

    Public Structure Step_Data
        Dim StepStatus As stStepStatus      'Москва/Амино-Кислота; "Error", "New", "Ready", "Executing", "Done"
        Dim StepNumber As Integer           'Москва/Амино-Кислота   1..
        Dim StepType As stStepType          'Москва; "User Input Controlled", "Registration Quantity Controlled", "Step Duration Controlled"
        Dim StepDuration As Integer         'ms   (Счетчик_Таймера + 1) * 50;  <= 1 hour, Амино-Кислота only
        Dim StepText As String

        'Registration
        Dim RegMode As stMode                'Москва/Амино-Кислота; "Disabled", "Following Parameters", "Same as Previous Step"
        Dim RegQuantity As Integer           'Счетчик_Импульсов; starting from 1     (Amino Acide - smaller
        Dim RegDuration As Integer           'ms; (Таймер_Импульсов + 1) * 50; unused == 0; expl: Period = Duration / Quantity;     (Amino Acide - smaller
        Dim RegPeriod As Integer             'ms; >= 0, for pulse serie
        Dim RegSync As Boolean              'True, False
        Dim RegDelay As Integer             'ms; вспомогательный параметр, многоимпульсной серии

        'Sinhronization
        Dim SyncMode As stMode               'Москва/Амино-Кислота; "Disabled", "Following Parameters", "Same as Previous Step"
        Dim SyncSource As Integer            'Москва/Амино-Кислота; 0 - 15
        Dim SyncLevel As Double              'Москва/Амино-Кислота; in mV (s.Module)
        Dim SyncEdge As stEdgeType           'Москва/Амино-Кислота; "Rising", "Falling"
        Dim SyncStorePeriods As Boolean     'Москва/Амино-Кислота; "On", "Off"
        Dim SyncTimeout As Integer          'Москва/Амино-Кислота; client must set it; 50 - ?

        'Amino Acide additional parameters
        Dim FrequencySamplePeriod As Integer    'not measured <= 0..100 ms, 50 - def.
        Dim FrequencyPeriods As Integer         'in frequency sampling periods =4..20; 6 - def.

    End Structure

    ''' <summary>
    ''' The entries follow the order of the matching enum members.
    ''' </summary>
    Public tStepStatus() As String = New String() {"Error", "New", "Ready", "Executing", "Done"}
    Public tStepType() As String = New String() {"User Input Controlled", "Registration Quantity Controlled", "Step Duration Controlled"}
    Public tMode() As String = New String() {"Disabled", "Following Parameters"} '3-d string for the Motion step is assigned
    Public tEdgeType() As String = New String() {"Rising", "Falling"}

    Public tPulseType() As String = New String() {"Unipolar", "Bipolar"}
    Public tSeriesType() As String = New String() {"All Equal", "0->Amplitude", "0->Amplitude->0", "Amplitude->0"}

#End Region

#Region "Step Editing"

    Public Function Edit_NewStep(ByVal AtTheEnd As Boolean, Optional ByVal IsManualStep As Boolean = False) As Boolean
        If IsManualStep = True Then AtTheEnd = True
        Step_FillNew(AtTheEnd, IsManualStep)
        ' fStep is one shared form, so the button text and read-only state are restored once the
        ' dialog closes.
        fStep.btnOK.Text = CStr(IIf(IsManualStep, "Execute", "OK"))
        fStep.txtStepNumber.ReadOnly = IsManualStep
        fStep.ShowDialog(fResponse)
        fStep.btnOK.Text = "OK"
        fStep.txtStepNumber.ReadOnly = False
        If fStep.Is_Changed = True Then
            mdlExperiment.Experiment_SetChanged(True)
            Step_InsertNew(fStep.ExpStep)
            fResponse.dgrSteps.CurrentRowIndex = fStep.ExpStep.Data.StepNumber - 1
        End If
        Return fStep.Is_Changed
    End Function

    Public Sub Edit_SelectedStep()
        Dim StepInd As Integer = fResponse.dgrSteps.CurrentRowIndex
        fStep.ExpStep.Parameters = ExpSteps(StepInd)
        fStep.ShowDialog(fResponse)
        If fStep.Is_Changed = True Then
            mdlExperiment.Experiment_SetChanged(True)
            Step_UpdateEdited(StepInd, fStep.ExpStep)
            fResponse.dgrSteps.CurrentRowIndex = fStep.ExpStep.Data.StepNumber - 1
        End If
    End Sub

    Public Sub Delete_SelectedStep()
        Dim StepInd As Integer = fResponse.dgrSteps.CurrentRowIndex
        If StepInd < 0 OrElse ExpSteps Is Nothing Then Return
        ' The status is read before the shift overwrites this slot.
        Dim DeletedStepStatus As stStepStatus = ExpSteps(StepInd).Data.StepStatus
        '*** delete step
        Dim indTo As Integer = ExpSteps.GetUpperBound(0) 'index of the last step
        ' Later steps move down one slot and are renumbered, which overwrites the deleted entry;
        ' the last slot and the last grid row then become spare. When the last step is deleted, f
        ' exceeds l and nothing moves.
        Shift_Steps(StepInd + 1, indTo, -1)
        ExpSteps(indTo) = Nothing
        fResponse.dstExperiment.Tables(0).Rows(indTo).Delete()
        '*** redim steps
        If indTo = 0 Then
            ' Deleting the only step leaves ExpSteps as Nothing, not an empty array, which the
            ' other routines test for.
            ExpSteps = Nothing
        Else
            ReDim Preserve ExpSteps(indTo - 1)
            '*** set current step
            If StepInd = indTo Then StepInd -= 1
            fResponse.dgrSteps.CurrentRowIndex = StepInd
            fResponse.dgrSteps.Select(StepInd)
        End If
        '*** reload charts if necessary
        If DeletedStepStatus = stStepStatus.StepDone Then
            mdlCharts.Charts_LoadExperiment()
        End If
        mdlExperiment.Experiment_SetChanged(True)
        mdlExperiment.Experiment_UpdateStatus()
    End Sub

    Public Sub Step_FillNew(ByVal AtTheEnd As Boolean, ByVal AsManual As Boolean)
        Dim CurInd As Integer = fResponse.dgrSteps.CurrentRowIndex, LastInd As Integer = -1
        Dim FirstToExec As Integer = Step_FirstToExecute()

        If ExpSteps IsNot Nothing Then LastInd = ExpSteps.GetUpperBound(0)

        ' The new step starts as a copy of the selected step's parameters, or of defaults when no
        ' row is selected (under Mono an empty grid reports row 0).
        If CurInd = -1 OrElse ExpSteps Is Nothing Then fStep.ExpStep.Parameters = New Experiment_Step(1) Else fStep.ExpStep.Parameters = ExpSteps(CurInd)

        ' When every step is Done, the first free position is right after the last step.
        If FirstToExec = -1 Then FirstToExec = LastInd + 1 'all steps have been done

        ' A new step never goes before the first step not yet Done. Example: five steps, steps 1-3
        ' Done, row 2 selected gives CurInd 3 and step number 4.
        If AsManual = True Then CurInd = FirstToExec Else If AtTheEnd = True Then CurInd = LastInd + 1 Else If CurInd < FirstToExec Then CurInd = FirstToExec

        fStep.ExpStep.Data.StepNumber = CurInd + 1
        fStep.ExpStep.Data.StepStatus = stStepStatus.StepNew
    End Sub

    Public Sub Step_InsertNew(ByVal EStep As Experiment_Step)
        Dim LastInd As Integer = -1, tempInd As Integer
        Dim FirstToExec As Integer = Step_FirstToExecute()
        If ExpSteps IsNot Nothing Then LastInd = ExpSteps.GetUpperBound(0)

        If FirstToExec = -1 Then FirstToExec = LastInd + 1 'all steps have been done

        ' The array and the table grow by one first, so that the shift below has a free slot at
        ' LastInd + 1.
        ReDim Preserve ExpSteps(LastInd + 1)
        Dim NewRow As DataRow = fResponse.dstExperiment.Tables(0).NewRow
        ' Under Mono the grid loses its rows and current cell when an empty table gets its first
        ' row, so the first one is added while the grid is unbound.
        If LastInd = -1 Then fResponse.dgrSteps.DataSource = Nothing
        fResponse.dstExperiment.Tables(0).Rows.Add(NewRow)
        If LastInd = -1 Then fResponse.dgrSteps.DataSource = fResponse.tblSteps
        tempInd = EStep.Data.StepNumber - 1

        If tempInd < FirstToExec Then tempInd = FirstToExec : EStep.Data.StepNumber = tempInd + 1 'may be?
        ' The index is kept within FirstToExec..LastInd + 1, and a step moved there is renumbered
        ' to match; unless it is appended, the steps from tempInd onward move up one.
        If tempInd >= LastInd + 1 Then tempInd = LastInd + 1 : EStep.Data.StepNumber = tempInd + 1 Else Shift_Steps(tempInd, LastInd, 1)

        '*** fill cells
        ExpSteps(tempInd) = New Experiment_Step(0)
        ExpSteps(tempInd).Parameters = EStep
        ExpSteps(tempInd).Fill_DataRow(fResponse.dstExperiment.Tables(0).Rows(tempInd))
        ExpSteps(tempInd).Data.StepStatus = stStepStatus.StepError  'to force the status changed
        ExpSteps(tempInd).ChangeStatus(stStepStatus.StepNew)

    End Sub

    Public Sub Step_UpdateEdited(ByVal OldInd As Integer, ByVal EStep As Experiment_Step)
        Dim FirstToExec As Integer = Step_FirstToExecute
        Dim LastInd As Integer = ExpSteps.GetUpperBound(0)
        Dim NewInd As Integer = EStep.Data.StepNumber - 1

        ' Unlike insertion, the array does not grow here, so the last existing index is the upper
        ' limit.
        If FirstToExec = -1 Then FirstToExec = LastInd

        If NewInd < FirstToExec Then NewInd = FirstToExec : EStep.Data.StepNumber = NewInd + 1
        If NewInd > LastInd Then NewInd = LastInd : EStep.Data.StepNumber = NewInd + 1

        '*** shift
        Dim EXS As Experiment_Step = ExpSteps(OldInd)
        If OldInd < NewInd Then Shift_Steps(OldInd + 1, NewInd, -1) Else If NewInd < OldInd Then Shift_Steps(NewInd, OldInd - 1, 1)

        '*** fill cells
        ExpSteps(NewInd) = EXS
        ExpSteps(NewInd).Parameters = EStep
        ExpSteps(NewInd).Fill_DataRow(fResponse.dstExperiment.Tables(0).Rows(NewInd))
        ExpSteps(NewInd).Data.StepStatus = stStepStatus.StepError  'to force the status changed
        ' Any edited step, whatever its earlier status, returns to New.
        ExpSteps(NewInd).ChangeStatus(stStepStatus.StepNew)
    End Sub

#End Region

#Region "Steps"

    ''' <summary>
    ''' Returns the index of the first step that is not Done, or -1 when all steps are Done or there
    ''' are none.
    ''' </summary>
    Public Function Step_FirstToExecute() As Integer
        Dim i As Integer
        If ExpSteps IsNot Nothing Then
            For i = 0 To ExpSteps.GetUpperBound(0)
                If ExpSteps(i).Data.StepStatus <> stStepStatus.StepDone Then Return i
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' n = 1 moves f..l up one slot; any other n moves them down one. Each moved step is renumbered
    ''' and its grid row refilled. The target slot, l + 1 or f - 1, must exist.
    ''' </summary>
    Public Sub Shift_Steps(ByVal f As Integer, ByVal l As Integer, ByVal n As Integer)
        Dim i As Integer
        If n = 1 Then
            ' Copying runs from the top down so that no entry is overwritten before it is copied.
            For i = l To f Step -1
                ExpSteps(i + 1) = ExpSteps(i)
                ExpSteps(i + 1).Data.StepNumber = i + 2
                ExpSteps(i + 1).Fill_DataRow(fResponse.dstExperiment.Tables(0).Rows(i + 1))
            Next
        Else
            For i = f To l
                ExpSteps(i - 1) = ExpSteps(i)
                ExpSteps(i - 1).Data.StepNumber = i
                ExpSteps(i - 1).Fill_DataRow(fResponse.dstExperiment.Tables(0).Rows(i - 1))
            Next
        End If
    End Sub

    Public Sub Step_Select(ByVal ind As Integer)
        ' The old row is unselected first so that only one row stays highlighted.
        If fResponse.dgrSteps.CurrentRowIndex >= 0 Then fResponse.dgrSteps.UnSelect(fResponse.dgrSteps.CurrentRowIndex)
        fResponse.dgrSteps.CurrentRowIndex = ind
        fResponse.dgrSteps.Select(ind)
    End Sub

#End Region

End Module
