' Holds the settings of one experiment step and exposes each one as a String property. The
' settings cover general data, registration, synchronization, the frequency detector and two pulse
' outputs. Each setter parses and range-checks its input; on failure it usually stores a fallback
' and then raises error vbObjectError + 513. Several setters check against other fields of the
' same step, so callers must assign those fields first. ChangeStatus moves the step between
' statuses and writes the status text into row StepNumber - 1 of the experiment table, whose
' columns Fill_DataRow fills. Add_SyncResult appends measured synchronization periods into
' fixed-size result blocks.
Imports Microsoft.VisualBasic.Strings

Public Class Experiment_Step
    ''' <summary>
    ''' General, registration, synchronization and frequency-detector settings; every property in
    ''' the first four regions reads or writes a member of this field.
    ''' </summary>
    Public Data As Step_Data
    ''' <summary>
    ''' Settings for output channel 0; the *0 properties and OutputChannel_String(0) read them.
    ''' </summary>
    Public Pulse0 As Pulse_Data
    ''' <summary>
    ''' Settings for output channel 1; the *1 properties and OutputChannel_String(1) read them.
    ''' </summary>
    Public Pulse1 As Pulse_Data

    ''' <summary>
    ''' Per-run pulsing objects; ChangeStatus sets both to Nothing when a Done step is returned to
    ''' New.
    ''' </summary>
    Public PChannel0, PChannel1 As Pulsing_Channel
    ''' <summary>
    ''' References into the step's result chain (first block, last block, last sync block);
    ''' ChangeStatus clears all three on a Done-to-New reset, and Add_SyncResult reads pSyncResLast
    ''' to decide whether it can append to the current block.
    ''' </summary>
    Public pResFirst, pResLast, pSyncResLast As Experiment_Result
    ''' <summary>
    ''' Result counters that ChangeStatus sets back to zero along with the result references.
    ''' </summary>
    Public ResRegNumber, ResSyncNumber As Integer


    ''' <summary>
    ''' Builds a step in status StepNew with the given number and default settings: pulses disabled,
    ''' synchronization disabled, and registration using the following parameters.
    ''' </summary>
    Public Sub New(ByVal NewStepNumber As Integer)
        Me.Data.StepStatus = stStepStatus.StepNew
        Me.Data.StepNumber = NewStepNumber
        Me.Data.StepDuration = 0


        Me.Data.StepType = stStepType.Registration_Quantity_Controlled
        Me.Data.StepText = ""

        Me.Data.RegMode = stMode.Following_Parameters
        Me.Data.RegQuantity = 10
        ' Default registration duration in ms. It is the same minimum that the RegDuration setter
        ' computes, so a fresh step passes that setter's check unchanged.
        Me.Data.RegDuration = CInt(ExpRegPoints * ADCPBlockTime_mks / 1000)
        Me.Data.RegPeriod = 0
        Me.Data.RegSync = False
        Me.Data.RegDelay = 0

        Me.Data.SyncMode = stMode.Disabled
        Me.Data.SyncSource = 0
        Me.Data.SyncLevel = 0.0#
        Me.Data.SyncEdge = stEdgeType.Rising
        Me.Data.SyncStorePeriods = False
        Me.Data.SyncTimeout = 10

        Me.Data.FrequencySamplePeriod = 1000
        Me.Data.FrequencyPeriods = 10

        Me.Pulse0.Mode = stMode.Disabled
        Me.Pulse0.Width = 1000
        Me.Pulse0.Amplitude = 1.0#
        Me.Pulse0.Period = 2000
        Me.Pulse0.Type = stPulseType.Unipolar
        Me.Pulse0.SeriesQuantity = 1
        Me.Pulse0.SeriesPeriod = 0
        Me.Pulse0.SeriesType = stSeriesType.All_Equal
        Me.Pulse0.Sync = False
        Me.Pulse0.Delay = 0


        Me.Pulse1.Mode = stMode.Disabled
        Me.Pulse1.Width = 1000
        Me.Pulse1.Amplitude = 1.0#
        Me.Pulse1.Period = 2000
        Me.Pulse1.Type = stPulseType.Unipolar
        Me.Pulse1.SeriesQuantity = 1
        Me.Pulse1.SeriesPeriod = 0
        Me.Pulse1.SeriesType = stSeriesType.All_Equal
        Me.Pulse1.Sync = False
        Me.Pulse1.Delay = 0
    End Sub

    ''' <summary>
    ''' Sets the step's status. The return value tells the caller whether anything was applied.
    ''' Every call ends by selecting the step's row, whether or not the status changed.
    ''' </summary>
    Public Function ChangeStatus(ByVal NewStatus As stStepStatus) As Boolean
        lbStringWriter.LockedTrace(">>>ChangeStatus: " & Me.Data.StepNumber, lbStringWriter.swTraceType.Experiment)
        With Me
            ' True when the status really changes. Executing and Done always count as a change,
            ' even when the step is already in that status, so repeating them still rewrites the
            ' table cell and calls Experiment_UpdateStatus. Or evaluates both sides, so every
            ' comparison is made.
            ChangeStatus = NewStatus <> .Data.StepStatus Or _
                           NewStatus = stStepStatus.StepExecuting Or NewStatus = stStepStatus.StepDone

            ' Going from Done back to New drops the previous run's results, pulsing channels and
            ' counters. The test reads the old status, so it must come before the assignment
            ' below.
            If (NewStatus = stStepStatus.StepNew) And (.Data.StepStatus = stStepStatus.StepDone) Then
                .pResLast = Nothing
                .pResFirst = Nothing
                .pSyncResLast = Nothing
                .PChannel0 = Nothing
                .PChannel1 = Nothing
                .ResRegNumber = 0
                .ResSyncNumber = 0
            End If

            If ChangeStatus Then
                ' Row index StepNumber - 1 shows that step numbers are 1-based and row order
                ' follows step order; column 1 is the same status column that Fill_DataRow fills.
                fResponse.dstExperiment.Tables(0).Rows(.Data.StepNumber - 1).Item(1) = tStepStatus(NewStatus)

                ' New to Ready and New to Error do not mark the experiment as changed; every other
                ' applied transition does. The test uses the old status, which is still in place
                ' here.
                If Not (.Data.StepStatus = stStepStatus.StepNew And (NewStatus = stStepStatus.StepReady Or _
                                                                      NewStatus = stStepStatus.StepError)) Then
                    Experiment_SetChanged(True)
                End If

                ' Assigned only after the two checks above, because both compare against the
                ' previous status.
                .Data.StepStatus = NewStatus

                Experiment_UpdateStatus()
            End If

            ' Runs even when ChangeStatus is False, so the step's row is selected on every call.
            Step_Select(.Data.StepNumber - 1)
        End With
        lbStringWriter.LockedTrace("<<<ChangeStatus: " & Me.Data.StepNumber, lbStringWriter.swTraceType.Experiment)
    End Function

#Region "General Step Parameters"

    ''' <summary>
    ''' The getter returns the display text from tStepStatus. The setter takes the numeric enum
    ''' value as a string, so the getter's text only goes back in if it parses as an integer.
    ''' </summary>
    Property StepStatus() As String
        Get
            StepStatus = tStepStatus(Me.Data.StepStatus)
        End Get
        Set(ByVal Status As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            ' Integer.Parse throws on text that is not an integer or is out of Int32 range. On
            ' Error Resume Next turns that into a nonzero Err.Number and leaves temp at 0.
            On Error Resume Next
            temp = Integer.Parse(Status)
            ErrNumber = Err.Number
            ' Normal error handling is restored before the range check, so the Err.Raise below
            ' reaches the caller instead of being swallowed by Resume Next. Every setter in this
            ' class follows this pattern.
            On Error GoTo 0
            ' Accepts 0 through the numeric value of StepDone. For example, "-1" and "abc" both
            ' fail here, the first on range and the second on parsing.
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stStepStatus.StepDone) Then
                Me.Data.StepStatus = CType(temp, stStepStatus)
            Else
                ' The fallback is stored before raising, so the field holds a valid value even if
                ' the caller resumes after the error.
                Me.Data.StepStatus = stStepStatus.StepNew
                ' vbObjectError + 513 is the error number every setter here raises. The message
                ' quotes the rejected text and lists the allowed values through
                ' CommonFunc.ArrayToList.
                Err.Raise(vbObjectError + 513, , _
                         "Status of the Step." & vbNewLine & vbNewLine & _
                         "'" & Status & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tStepStatus) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Step number as a string; the setter accepts 1 through MaxStep and falls back to 1.
    ''' </summary>
    Property StepNumber() As String
        Get
            StepNumber = CStr(Me.Data.StepNumber)
        End Get
        Set(ByVal number As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(number)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= MaxStep) Then
                Me.Data.StepNumber = temp
            Else
                Me.Data.StepNumber = 1 ' Set step number to 1 if the new value is out of range
                Err.Raise(vbObjectError + 513, , _
                          "Number of the Step." & vbNewLine & vbNewLine & _
                          "'" & number & "' is specified." & vbNewLine & _
                          "Available values are: 1 to " & CStr(MaxStep) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Step type as display text from tStepType; the setter takes the numeric enum value.
    ''' </summary>
    Property StepType() As String
        Get
            StepType = tStepType(Me.Data.StepType)
        End Get
        Set(ByVal NewTypeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewTypeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' Valid values run from 0 through the value of Step_Duration_Controlled; anything else
            ' falls back to User_Input_Controlled.
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stStepType.Step_Duration_Controlled) Then
                Me.Data.StepType = CType(temp, stStepType)
            Else
                Me.Data.StepType = stStepType.User_Input_Controlled
                Err.Raise(vbObjectError + 513, , _
                         "Type of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewTypeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tStepType) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' CheckBlank decides whether an empty or zero duration is allowed. Both accepted forms store
    ''' seconds as an integer from 1 to 9999999, or 0 when the duration is left blank.
    ''' </summary>
    Property StepDuration(ByVal CheckBlank As Boolean) As String
        Get
            StepDuration = CStr(Me.Data.StepDuration)
        End Get
        Set(ByVal Duration As String)
            Dim temp, ErrNumber As Integer
            With Me.Data
                Duration = Trim(Duration)
                ' With CheckBlank False, "" or "0" (after trimming) quietly stores 0. With
                ' CheckBlank True they go on to the parse: "" fails to parse, and "0" parses but
                ' fails the 1 lower bound, so both store 0 and raise an error.
                If Duration = "" OrElse Duration = "0" Then
                    If Not CheckBlank Then
                        .StepDuration = 0
                        Exit Property
                    End If
                End If
                Err.Clear()
                On Error Resume Next
                temp = Integer.Parse(Duration)
                ErrNumber = Err.Number
                On Error GoTo 0
                ' Only a positive value up to 9999999 is stored as given; anything else becomes 0
                ' with an error.
                If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 9999999) Then
                    .StepDuration = temp
                Else
                    .StepDuration = 0
                    Err.Raise(vbObjectError + 513, , _
                             "Duration of the Step." & vbNewLine & vbNewLine & _
                             "'" & Duration & "' is specified." & vbNewLine & _
                             "Available values are: 1 to 9999999 seconds.")
                End If
            End With
        End Set
    End Property

    ''' <summary>
    ''' Free text shown for user-input-controlled steps; leading and trailing spaces are trimmed
    ''' before storing.
    ''' </summary>
    Property StepText() As String
        Get
            StepText = Me.Data.StepText
        End Get
        Set(ByVal TextString As String)
            Dim AccurateText As String
            With Me.Data
                AccurateText = Trim(TextString)
                ' Text longer than 80 characters is still stored, cut to its first 80 characters,
                ' and then the error is raised. The caller gets both the shortened text and the
                ' error.
                If Len(AccurateText) > 80 Then
                    Err.Clear()
                    .StepText = Left(AccurateText, 80)
                    Err.Raise(vbObjectError + 513, , _
                             "User's Text of the Step." & vbNewLine & vbNewLine & _
                             "'" & TextString & "' is specified." & vbNewLine & _
                             "User's Text length must not exceed 80 characters.")
                Else
                    .StepText = AccurateText
                End If
            End With
        End Set
    End Property


#End Region

#Region "Registration Parameters"

    ''' <summary>
    ''' Registration mode. The setter accepts values up to Following_Parameters only, a narrower
    ''' range than the pulse-mode setters allow.
    ''' </summary>
    Property RegMode() As String
        Get
            RegMode = tMode(Me.Data.RegMode)
        End Get
        Set(ByVal Mode As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Mode)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' A failed parse or an out-of-range number sets the mode to Disabled, which also
            ' relaxes the checks in RegDuration and RegPeriod.
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stMode.Following_Parameters) Then
                Me.Data.RegMode = CType(temp, stMode)
            Else
                Me.Data.RegMode = stMode.Disabled
                Err.Raise(vbObjectError + 513, , _
                         "Registration Mode of the Step." & vbNewLine & vbNewLine & _
                         "'" & Mode & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tMode) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Number of registrations, from 1 to 999; used by Type_String for quantity-controlled steps.
    ''' </summary>
    Property RegQuantity() As String
        Get
            RegQuantity = CStr(Me.Data.RegQuantity)
        End Get
        Set(ByVal Quantity As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Quantity)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 999) Then
                Me.Data.RegQuantity = temp
            Else
                Me.Data.RegQuantity = 1
                Err.Raise(vbObjectError + 513, , _
                         "Registrations Quantity of the Step." & vbNewLine & vbNewLine & _
                         "'" & Quantity & "' is specified." & vbNewLine & _
                         "Available values are: 1 to 999.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Registration duration in ms. It must be a multiple of the minimum, which is ExpRegPoints
    ''' times ADCPBlockTime_mks divided by 1000 (microseconds to milliseconds).
    ''' </summary>
    Property RegDuration() As String
        Get
            RegDuration = CStr(Me.Data.RegDuration)
        End Get
        Set(ByVal Duration As String)
            Dim ErrNumber, RegMinDuration As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Integer = Integer.Parse(Duration)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' Recomputed on every call from the same constants the constructor uses.
            RegMinDuration = CInt(ExpRegPoints * ADCPBlockTime_mks / 1000)
            If (ErrNumber = 0) Then
                ' OrElse binds looser than AndAlso, so a Disabled mode accepts any parsed integer,
                ' and otherwise all three range checks must pass. For example, with a minimum of
                ' 100, 200 and 9900 are accepted, while 250 (not a multiple) and 50 (below the
                ' minimum) are not.
                If (Me.Data.RegMode = stMode.Disabled) OrElse (RegMinDuration <= temp) AndAlso (temp <= 9999) AndAlso (temp Mod RegMinDuration = 0) Then
                    Me.Data.RegDuration = temp
                    Exit Property 'Normal Exit
                End If
            End If

            ' Reached on a parse failure or a failed range check; the minimum duration is stored
            ' before raising.
            Me.Data.RegDuration = RegMinDuration
            Err.Raise(vbObjectError + 513, , _
                     "Registration Duration of the Step." & vbNewLine & vbNewLine & _
                     "'" & Duration & "' is specified." & vbNewLine & _
                     "Available values are: " & CStr(RegMinDuration) & _
                     " to " & CStr(10000 - RegMinDuration) & " ms. Also it must be divisible by " & CStr(RegMinDuration) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Registration period in seconds, where 0 means continuous registration. It is checked against
    ''' RegDuration, RegSync and RegDelay, so set those (and RegMode) before this property.
    ''' </summary>
    Property RegPeriod() As String
        Get
            RegPeriod = CStr(Me.Data.RegPeriod)
        End Get
        Set(ByVal Period As String)
            Dim ErrNumber As Integer
            Dim temp As Integer = 0
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Period)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) Then
                ' RegDuration (ms), plus RegDelay only when RegSync is True, must fit within the
                ' period converted to ms. For example, duration 200 with sync delay 50 needs 250
                ' <= temp * 1000, so 1 second passes. A 0 period or a Disabled mode skips the
                ' check.
                If (temp = 0) OrElse (Me.Data.RegMode = stMode.Disabled) OrElse (Me.Data.RegDuration + IIf(Me.Data.RegSync, Me.Data.RegDelay, 0) <= temp * 1000) AndAlso (temp <= 9999) Then
                    Me.Data.RegPeriod = temp
                    Exit Property 'Normal Exit
                End If
            End If

            ' Any rejected value falls back to 0, continuous registration.
            Me.Data.RegPeriod = 0
            Err.Raise(vbObjectError + 513, , _
                     "Registration Period of the Step." & vbNewLine & vbNewLine & _
                     "'" & Period & "' is specified." & vbNewLine & _
                     "Available values are: 0 (continuous Registration) or 1 to 9999 seconds." & vbNewLine & _
                     "Also Registration Period must be greater than or equal to Registration Duration " & vbNewLine & _
                     "plus Registration Start Delay in Synchronous Registration mode.")
        End Set
    End Property

    ''' <summary>
    ''' Synchronous-registration flag. Boolean.Parse accepts "True" or "False" without regard to
    ''' case; any other text stores False and raises.
    ''' </summary>
    Property RegSync() As String
        Get
            RegSync = CStr(Me.Data.RegSync)
        End Get
        Set(ByVal SyncMode As String)
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Boolean = Boolean.Parse(SyncMode)
            ErrNumber = Err.Number
            On Error GoTo 0

            If ErrNumber <> 0 Then
                Me.Data.RegSync = False
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Registration of the Step." & vbNewLine & vbNewLine & _
                         "'" & SyncMode & "' is specified." & vbNewLine & _
                         "Available values are: True or False.")
            Else
                Me.Data.RegSync = temp
            End If
        End Set
    End Property

    ''' <summary>
    ''' Start delay in ms for synchronous registration, from 0 to 999. RegPeriod adds it to the
    ''' duration when RegSync is True.
    ''' </summary>
    Property RegDelay() As String
        Get
            RegDelay = CStr(Me.Data.RegDelay)
        End Get
        Set(ByVal Delay As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Delay)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= 999) Then
                Me.Data.RegDelay = temp
            Else
                Me.Data.RegDelay = 0
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Registration Start Delay of the Step." & vbNewLine & vbNewLine & _
                         "'" & Delay & "' is specified." & vbNewLine & _
                         "Available values are: 0 to 999 ms.")
            End If
        End Set
    End Property

#End Region

#Region "Synchronization Parameters"

    ''' <summary>
    ''' Synchronization mode. Same range and fallback as RegMode. SyncLevel reads it, so set it
    ''' before the level.
    ''' </summary>
    Property SyncMode() As String
        Get
            SyncMode = tMode(Me.Data.SyncMode)
        End Get
        Set(ByVal Mode As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Mode)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stMode.Following_Parameters) Then
                Me.Data.SyncMode = CType(temp, stMode)
            Else
                Me.Data.SyncMode = stMode.Disabled
                Err.Raise(vbObjectError + 513, , _
                         "Synchronization Mode of the Step." & vbNewLine & vbNewLine & _
                         "'" & Mode & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tMode) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Logical channel used as the trigger source, from 0 to LastChannel. SyncLevel and
    ''' Synchronization_String index LC with it.
    ''' </summary>
    Property SyncSource() As String
        Get
            SyncSource = CStr(Me.Data.SyncSource)
        End Get
        Set(ByVal Source As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Source)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= LastChannel) Then
                Me.Data.SyncSource = temp
            Else
                Me.Data.SyncSource = 0
                Err.Raise(vbObjectError + 513, , _
                         "Synchronization Source of the Step." & vbNewLine & vbNewLine & _
                         "'" & Source & "' is specified." & vbNewLine & _
                         "Not valid Logical Channel number.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trigger level in the source channel's user units; only Following_Parameters mode checks it
    ''' against that channel.
    ''' </summary>
    Property SyncLevel() As String
        Get
            SyncLevel = CStr(Me.Data.SyncLevel)
        End Get
        Set(ByVal Level As String)
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Double = Double.Parse(Level)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) Then
                ' In any other mode the parsed number is stored unchecked, since the level is not
                ' used to trigger.
                If (Me.Data.SyncMode <> stMode.Following_Parameters) Then
                    Me.Data.SyncLevel = temp
                    Exit Property 'Normal Exit
                ElseIf (LC(Me.Data.SyncSource).Data.UserLevelMin < temp) AndAlso (temp < LC(Me.Data.SyncSource).Data.UserLevelMax) Then
                    Me.Data.SyncLevel = temp
                    Exit Property 'Normal Exit
                End If
            End If

            ' A failed parse or an out-of-bounds level stores 0.0. The message quotes the limits
            ' of the current SyncSource channel.
            Me.Data.SyncLevel = 0.0#
            Err.Raise(vbObjectError + 513, , _
                     "Synchronization Level of the Step." & vbNewLine & vbNewLine & _
                     "'" & Level & "' is specified." & vbNewLine & _
                     "Available values are: " & CStr(LC(Me.Data.SyncSource).Data.UserLevelMin) & _
                     " to " & CStr(LC(Me.Data.SyncSource).Data.UserLevelMax) & " (but not including bounds).")
        End Set
    End Property

    ''' <summary>
    ''' Trigger edge. Only the Rising and Falling values are accepted; any other number, or text
    ''' that does not parse, falls back to Rising.
    ''' </summary>
    Property SyncEdge() As String
        Get
            SyncEdge = tEdgeType(Me.Data.SyncEdge)
        End Get
        Set(ByVal Edge As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Edge)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) Then
                If (temp = stEdgeType.Rising) OrElse (temp = stEdgeType.Falling) Then
                    Me.Data.SyncEdge = CType(temp, stEdgeType)
                    Exit Property 'Normal Exit
                End If
            End If

            Me.Data.SyncEdge = stEdgeType.Rising
            Err.Raise(vbObjectError + 513, , _
                     "Synchronization Edge of the Step." & vbNewLine & vbNewLine & _
                     "'" & Edge & "' is specified." & vbNewLine & _
                     "Available values are: " & CommonFunc.ArrayToList(tEdgeType) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Flag that adds ". Store Synchronization Periods" to the summary text; Boolean.Parse rules as
    ''' in RegSync.
    ''' </summary>
    Property SyncStorePeriods() As String
        Get
            SyncStorePeriods = CStr(Me.Data.SyncStorePeriods)
        End Get
        Set(ByVal Store As String)
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Boolean = Boolean.Parse(Store)
            ErrNumber = Err.Number
            On Error GoTo 0

            If ErrNumber <> 0 Then
                Me.Data.SyncStorePeriods = False
                Err.Raise(vbObjectError + 513, , _
                         "Store Synchronization Periods Mode of the Step." & vbNewLine & vbNewLine & _
                         "'" & Store & "' is specified." & vbNewLine & _
                         "Available values are: True or False.")
            Else
                Me.Data.SyncStorePeriods = temp
            End If
        End Set
    End Property

    ''' <summary>
    ''' Timeout in seconds, from 0 to 99, where 0 leaves it out of the summary text. Unlike most
    ''' setters, the fallback here is 0.
    ''' </summary>
    Property SyncTimeout() As String
        Get
            SyncTimeout = CStr(Me.Data.SyncTimeout)
        End Get
        Set(ByVal Timeout As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Timeout)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= 99) Then
                Me.Data.SyncTimeout = temp
            Else
                Me.Data.SyncTimeout = 0
                Err.Raise(vbObjectError + 513, , _
                         "Synchronization Timeout of the Step." & vbNewLine & vbNewLine & _
                         "'" & Timeout & "' is specified." & vbNewLine & _
                         "Available values are: 0 (disabled) or 1 to 99 seconds")
            End If
        End Set
    End Property

#End Region

#Region "Frequency Detector Parameters"

    ''' <summary>
    ''' Sampling period of the frequency detector, in microseconds.
    ''' </summary>
    Property FrequencySamplePeriod() As String
        Get
            FrequencySamplePeriod = CStr(Me.Data.FrequencySamplePeriod)
        End Get
        Set(ByVal Period As String)
            Dim temp, ErrNumber As Integer
            With Me.Data
                Err.Clear()
                On Error Resume Next
                temp = Integer.Parse(Period)
                ErrNumber = Err.Number
                On Error GoTo 0
                ' Must lie between ADCPBlockTime_mks and 9999 and be a whole multiple of
                ' ADCPBlockTime_mks. For example, with a block time of 50, 1000 passes and 1025
                ' fails.
                If (ErrNumber = 0) AndAlso (ADCPBlockTime_mks <= temp) AndAlso (temp <= 9999) AndAlso (temp Mod ADCPBlockTime_mks = 0) Then
                    .FrequencySamplePeriod = temp
                Else
                    ' The fallback 1000 is also the constructor default; whether it meets the
                    ' multiple rule depends on ADCPBlockTime_mks.
                    .FrequencySamplePeriod = 1000
                    Err.Raise(vbObjectError + 513, , _
                             "Threshold Sampling Period of the Frequency Detector." & vbNewLine & vbNewLine & _
                             "'" & Period & "' is specified." & vbNewLine & _
                             "Available values are: " & CStr(ADCPBlockTime_mks) & " to " & CStr(9950) & " mks." & vbNewLine & _
                             "Also it must be divisible by " & CStr(ADCPBlockTime_mks) & ".")
                End If
            End With
        End Set
    End Property

    ''' <summary>
    ''' Number of most recent detected periods the detector counts, from 1 to 999; the fallback 10
    ''' matches the constructor default.
    ''' </summary>
    Property FrequencyPeriods() As String
        Get
            FrequencyPeriods = CStr(Me.Data.FrequencyPeriods)
        End Get
        Set(ByVal Count As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Count)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 999) Then
                Me.Data.FrequencyPeriods = temp
            Else
                Me.Data.FrequencyPeriods = 10
                Err.Raise(vbObjectError + 513, , _
                         "Last Detected Periods to Count of the Frequency Detector." & vbNewLine & vbNewLine & _
                         "'" & Count & "' is specified." & vbNewLine & _
                         "Available values are: 1 to 999.")
            End If
        End Set
    End Property

#End Region

#Region "Pulse Parameters"

#Region "Output Channel 0"

    ''' <summary>
    ''' Pulse mode for output 0. Unlike RegMode and SyncMode, it also accepts values up to
    ''' Same_as_Previous_Step.
    ''' </summary>
    Property PulseMode0() As String
        Get
            PulseMode0 = tMode(Me.Pulse0.Mode)
        End Get
        Set(ByVal NewModeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewModeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stMode.Same_as_Previous_Step) Then
                Me.Pulse0.Mode = CType(temp, stMode)
            Else
                Me.Pulse0.Mode = stMode.Disabled
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Mode of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewModeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tMode) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulse width in microseconds. It depends on the pulse type, so set PulseType0 first; changing
    ''' the type later does not recheck a width already stored.
    ''' </summary>
    Property PulseWidth0() As String
        Get
            PulseWidth0 = CStr(Me.Pulse0.Width)
        End Get
        Set(ByVal Width As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Width)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' Accepts 20 to 999980 in steps of 20; a Bipolar pulse also needs a multiple of 40.
            ' For example, 1020 passes for Unipolar, but for Bipolar 1020 Mod 40 = 20, so it is
            ' rejected.
            If (ErrNumber = 0) AndAlso (20 <= temp) AndAlso (temp <= 999980) AndAlso (temp Mod 20 = 0) Then
                If Me.Pulse0.Type <> stPulseType.Bipolar OrElse (temp Mod 40 = 0) Then
                    Me.Pulse0.Width = temp
                    Exit Property
                End If
            End If

            ' The fallback is the smallest width allowed for the current type: 40 for Bipolar, 20
            ' otherwise.
            Me.Pulse0.Width = CInt(IIf(Me.Pulse0.Type = stPulseType.Bipolar, 40, 20))
            Err.Raise(vbObjectError + 513, , _
                     "Pulse Width of the Step." & vbNewLine & vbNewLine & _
                     "'" & Width & "' is specified." & vbNewLine & _
                     "Available values are: " & CStr(20) & " to " & CStr(999980) & " mks." & vbNewLine & _
                     "Also Width of Unipolar Pulse must be divisible by " & CStr(20) & " and " & vbNewLine & _
                     "Width of Bipolar Pulse must be divisible by " & CStr(40) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Amplitude for output 0, limited by the user level range of LC(FirstOutputChannel).
    ''' </summary>
    Property PulseAmplitude0() As String
        Get
            PulseAmplitude0 = CStr(Me.Pulse0.Amplitude)
        End Get
        Set(ByVal Amplitude As String)
            Dim temp, minA, maxA, maxBiA As Double
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Double.Parse(Amplitude)
            ErrNumber = Err.Number
            On Error GoTo 0
            minA = LC(FirstOutputChannel).Data.UserLevelMin
            maxA = LC(FirstOutputChannel).Data.UserLevelMax
            ' A Bipolar pulse swings both ways, so its magnitude is limited by the nearer of the
            ' two limits. For example, with minA -10 and maxA 5, maxBiA = Min(10, 5) = 5.
            maxBiA = Math.Min(-minA, maxA)
            If (ErrNumber = 0) Then
                ' A Disabled output accepts any parsed number. Otherwise Bipolar checks the
                ' magnitude against maxBiA and Unipolar checks minA to maxA inclusive; with no
                ' match, nothing is stored.
                If (Me.Pulse0.Mode = stMode.Disabled) OrElse _
                   (Me.Pulse0.Type = stPulseType.Bipolar AndAlso Math.Abs(temp) <= maxBiA) OrElse _
                   (Me.Pulse0.Type = stPulseType.Unipolar AndAlso minA <= temp AndAlso temp <= maxA) Then
                    Me.Pulse0.Amplitude = temp
                    Exit Property 'Normal Exit
                End If
            End If

            ' This setter stores no fallback, so on rejection Amplitude keeps its previous value
            ' and only the error reaches the caller.
            Err.Raise(vbObjectError + 513, , _
                     "Pulse Amplitude of the Step." & vbNewLine & vbNewLine & _
                     "'" & Amplitude & "' is specified. Available values are:" & vbNewLine & _
                     "For Unipolar Pulse: " & CStr(minA) & " to " & CStr(maxA) & "." & vbNewLine & _
                     "For Bipolar Pulse: -" & CStr(maxBiA) & " to " & CStr(maxBiA) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Frequency view of PulsePeriod0. The getter derives Hz from the period in microseconds, and
    ''' the setter turns a frequency into a period.
    ''' </summary>
    Property PulseFreq0() As String
        Get
            ' Double division of 1.0E+06 by the period. For example, the default period 2000 gives
            ' 500 before DoubleToFixLenString formats it.
            PulseFreq0 = DoubleToFixLenString(1.0E+06 / Me.Pulse0.Period)
        End Get
        Set(ByVal Freq As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Freq)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 1000000) Then
                ' Goes through the PulsePeriod0 setter rather than the field, so the period's
                ' width, type and multiple-of-20 rules and its error message apply to the derived
                ' value.
                PulsePeriod0 = CStr((1000000 \ temp + 10) \ 20 * 20)
            Else
                ' A frequency outside 1 to 1000000, or text that does not parse, stores the
                ' largest period, 9999980, before raising.
                Me.Pulse0.Period = 9999980
                Err.Raise(vbObjectError + 513, , _
                         "v1.0 Pulse Frequency of the Step." & vbNewLine & vbNewLine & _
                         "Wrong '" & Freq & "' value is specified.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulse period in microseconds. Its lower bound depends on Width and Type, so set those before
    ''' it.
    ''' </summary>
    Property PulsePeriod0() As String
        Get
            PulsePeriod0 = CStr(Me.Pulse0.Period)
        End Get
        Set(ByVal Period As String)
            Dim ErrNumber, minP As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Integer = Integer.Parse(Period)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' The minimum period is the width, plus a 20 µs gap for Unipolar pulses. For example,
            ' width 1000 gives 1020 for Unipolar and 1000 for Bipolar.
            minP = CInt(Me.Pulse0.Width + IIf(Me.Pulse0.Type = stPulseType.Unipolar, 20, 0))
            ' Must also be at most 9999980 and a multiple of 20; on failure the maximum period is
            ' stored.
            If (ErrNumber = 0) AndAlso (minP <= temp) AndAlso (temp <= 9999980) AndAlso (temp Mod 20 = 0) Then
                Me.Pulse0.Period = temp
            Else
                Me.Pulse0.Period = 9999980
                Err.Raise(vbObjectError + 513, , _
                          "Pulse Period of the Step." & vbNewLine & vbNewLine & _
                          "'" & Period & "' is specified." & vbNewLine & _
                          "For this Type and Width of Pulse available values are: " & CStr(minP) & " to " & CStr(9999980) & " mks." & vbNewLine & _
                          "Also it must be divisible by " & CStr(20) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulse type for output 0, from 0 to the value of Bipolar. Width, period and amplitude checks
    ''' read it, so set it before them.
    ''' </summary>
    Property PulseType0() As String
        Get
            PulseType0 = tPulseType(Me.Pulse0.Type)
        End Get
        Set(ByVal NewTypeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewTypeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stPulseType.Bipolar) Then
                Me.Pulse0.Type = CType(temp, stPulseType)
            Else
                Me.Pulse0.Type = stPulseType.Unipolar
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Type of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewTypeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tPulseType) & ".")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Number of pulses per series, from 1 to 9999. A value of 1 disables the series-period check
    ''' and drops the series text from the summary.
    ''' </summary>
    Property PulseSeriesQuantity0() As String
        Get
            PulseSeriesQuantity0 = CStr(Me.Pulse0.SeriesQuantity)
        End Get
        Set(ByVal Quantity As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Quantity)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 9999) Then
                Me.Pulse0.SeriesQuantity = temp
            Else
                Me.Pulse0.SeriesQuantity = 1
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Quantity in Series of the Step." & vbNewLine & vbNewLine & _
                         "'" & Quantity & "' is specified." & vbNewLine & _
                         "Available values are: 1 to 9999.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Time in ms from one series start to the next, where 0 means continuous series pulsing. The
    ''' check reads Mode, SeriesQuantity, Sync and Period, so set those first.
    ''' </summary>
    Property PulseSeriesPeriod0() As String
        Get
            PulseSeriesPeriod0 = CStr(Me.Pulse0.SeriesPeriod)
        End Get
        Set(ByVal Period As String)
            Dim ErrNumber, minP As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Integer = Integer.Parse(Period)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' Duration of one series in ms, rounded to the nearest ms. For example, Period 2000 µs
            ' times 10 pulses gives (20000 + 500) \ 1000 = 20. CLng keeps the product in Long; the
            ' largest case, 9999980 * 9999, would overflow Integer before the division.
            minP = (CLng(Me.Pulse0.Period) * Me.Pulse0.SeriesQuantity + 500) \ 1000
            ' The range check applies only to an enabled, non-synchronous output with more than
            ' one pulse and a nonzero period. In every other case any parsed integer is stored.
            If (ErrNumber = 0) AndAlso _
               ((Me.Pulse0.Mode = stMode.Disabled) OrElse (Me.Pulse0.SeriesQuantity = 1) OrElse (Me.Pulse0.Sync) OrElse (temp = 0) OrElse _
                ((minP <= temp) AndAlso (temp <= 99999))) Then
                Me.Pulse0.SeriesPeriod = temp
            Else
                Me.Pulse0.SeriesPeriod = 0
                Err.Raise(vbObjectError + 513, , _
                         "Period of Pulse Series of the Step." & vbNewLine & vbNewLine & _
                         "'" & Period & "' is specified." & vbNewLine & _
                         "Available values are: 0 (continuous series pulsing) or " & CStr(minP) & " to 99999 ms.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' How pulses within a series vary, from 0 to the value of Amplitude_To_Zero; falls back to
    ''' All_Equal.
    ''' </summary>
    Property PulseSeriesType0() As String
        Get
            PulseSeriesType0 = tSeriesType(Me.Pulse0.SeriesType)
        End Get
        Set(ByVal NewTypeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewTypeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stSeriesType.Amplitude_To_Zero) Then
                Me.Pulse0.SeriesType = CType(temp, stSeriesType)
            Else
                Me.Pulse0.SeriesType = stSeriesType.All_Equal
                Err.Raise(vbObjectError + 513, , _
                         "Pulse SeriesType of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewTypeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tSeriesType) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Synchronous-pulsing flag for output 0. PulseDelay0 and PulseSeriesPeriod0 read it, so set it
    ''' first.
    ''' </summary>
    Property PulseSync0() As String
        Get
            PulseSync0 = CStr(Me.Pulse0.Sync)
        End Get
        Set(ByVal SyncMode As String)
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Boolean = Boolean.Parse(SyncMode)
            ErrNumber = Err.Number
            On Error GoTo 0

            If ErrNumber <> 0 Then
                Me.Pulse0.Sync = False
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Pulsing of the Step." & vbNewLine & vbNewLine & _
                         "'" & SyncMode & "' is specified." & vbNewLine & _
                         "Available values are: True or False.")
            Else
                Me.Pulse0.Sync = temp
            End If
        End Set
    End Property

    ''' <summary>
    ''' Start delay in ms for output 0, at most 999.
    ''' </summary>
    Property PulseDelay0() As String
        Get
            PulseDelay0 = CStr(Me.Pulse0.Delay)
        End Get
        Set(ByVal Delay As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Delay)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' The lower bound is MinSyncPulseDelay_ms when Sync is set and 0 otherwise. IIf
            ' returns Object, so the comparison is made late-bound.
            If (ErrNumber = 0) AndAlso _
               ((IIf(Me.Pulse0.Sync, MinSyncPulseDelay_ms, 0) <= temp) AndAlso (temp <= 999)) Then
                Me.Pulse0.Delay = temp
            Else
                ' The fallback is MinSyncPulseDelay_ms whether or not Sync is set.
                Me.Pulse0.Delay = MinSyncPulseDelay_ms
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Pulsing Start Delay of the Step." & vbNewLine & vbNewLine & _
                         "'" & Delay & "' is specified." & vbNewLine & _
                         "Available values are: " & IIf(Me.Pulse0.Sync, MinSyncPulseDelay_ms, 0) & " to 999 ms.")
            End If
        End Set
    End Property

#End Region

#Region "Output Channel 1"

    ''' <summary>
    ''' Output 1 properties mirror the output 0 ones field for field, reading Pulse1 instead of
    ''' Pulse0.
    ''' </summary>
    Property PulseMode1() As String
        Get
            PulseMode1 = tMode(Me.Pulse1.Mode)
        End Get
        Set(ByVal NewModeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewModeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stMode.Same_as_Previous_Step) Then
                Me.Pulse1.Mode = CType(temp, stMode)
            Else
                Me.Pulse1.Mode = stMode.Disabled
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Mode of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewModeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tMode) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same width rules as PulseWidth0: 20 to 999980 in steps of 20, steps of 40 for Bipolar, set
    ''' after PulseType1.
    ''' </summary>
    Property PulseWidth1() As String
        Get
            PulseWidth1 = CStr(Me.Pulse1.Width)
        End Get
        Set(ByVal Width As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Width)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (20 <= temp) AndAlso (temp <= 999980) AndAlso (temp Mod 20 = 0) Then
                If Me.Pulse1.Type <> stPulseType.Bipolar OrElse (temp Mod 40 = 0) Then
                    Me.Pulse1.Width = temp
                    Exit Property
                End If
            End If

            Me.Pulse1.Width = CInt(IIf(Me.Pulse1.Type = stPulseType.Bipolar, 40, 20))
            Err.Raise(vbObjectError + 513, , _
                     "Pulse Width of the Step." & vbNewLine & vbNewLine & _
                     "'" & Width & "' is specified." & vbNewLine & _
                     "Available values are: " & CStr(20) & " to " & CStr(999980) & " mks." & vbNewLine & _
                     "Also Width of Unipolar Pulse must be divisible by " & CStr(20) & " and " & vbNewLine & _
                     "Width of Bipolar Pulse must be divisible by " & CStr(40) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Amplitude for output 1. Limits come from LC(LastOutputChannel) rather than
    ''' FirstOutputChannel.
    ''' </summary>
    Property PulseAmplitude1() As String
        Get
            PulseAmplitude1 = CStr(Me.Pulse1.Amplitude)
        End Get
        Set(ByVal Amplitude As String)
            Dim temp, minA, maxA, maxBiA As Double
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Double.Parse(Amplitude)
            ErrNumber = Err.Number
            On Error GoTo 0
            minA = LC(LastOutputChannel).Data.UserLevelMin
            maxA = LC(LastOutputChannel).Data.UserLevelMax
            ' Bipolar magnitude limit, as in PulseAmplitude0: the smaller of -minA and maxA.
            maxBiA = Math.Min(-minA, maxA)
            If (ErrNumber = 0) Then
                If (Me.Pulse1.Mode = stMode.Disabled) OrElse _
                   (Me.Pulse1.Type = stPulseType.Bipolar AndAlso Math.Abs(temp) <= maxBiA) OrElse _
                   (Me.Pulse1.Type = stPulseType.Unipolar AndAlso minA <= temp AndAlso temp <= maxA) Then
                    Me.Pulse1.Amplitude = temp
                    Exit Property 'Normal Exit
                End If
            End If

            ' No fallback is stored; a rejected amplitude leaves Pulse1.Amplitude unchanged.
            Err.Raise(vbObjectError + 513, , _
                     "Pulse Amplitude of the Step." & vbNewLine & vbNewLine & _
                     "'" & Amplitude & "' is specified. Available values are:" & vbNewLine & _
                     "For Unipolar Pulse: " & CStr(minA) & " to " & CStr(maxA) & "." & vbNewLine & _
                     "For Bipolar Pulse: -" & CStr(maxBiA) & " to " & CStr(maxBiA) & ".")
        End Set
    End Property

    ''' <summary>
    ''' Frequency view of PulsePeriod1; the getter divides 1.0E+06 by the period in microseconds.
    ''' </summary>
    Property PulseFreq1() As String
        Get
            PulseFreq1 = DoubleToFixLenString(1.0E+06 / Me.Pulse1.Period)
        End Get
        Set(ByVal Freq As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Freq)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 1000000) Then
                ' Routed through the PulsePeriod1 setter, so the period's validation and error
                ' apply.
                PulsePeriod1 = CStr((1000000 \ temp + 10) \ 20 * 20)
            Else
                Me.Pulse1.Period = 9999980
                Err.Raise(vbObjectError + 513, , _
                         "v1.0 Pulse Frequency of the Step." & vbNewLine & vbNewLine & _
                         "Wrong '" & Freq & "' value is specified.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulse period in microseconds for output 1, with the same width-plus-gap minimum as output 0.
    ''' </summary>
    Property PulsePeriod1() As String
        Get
            PulsePeriod1 = CStr(Me.Pulse1.Period)
        End Get
        Set(ByVal Period As String)
            Dim ErrNumber, minP As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Integer = Integer.Parse(Period)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' Width plus 20 for Unipolar, width alone for Bipolar.
            minP = CInt(Me.Pulse1.Width + IIf(Me.Pulse1.Type = stPulseType.Unipolar, 20, 0))
            If (ErrNumber = 0) AndAlso (minP <= temp) AndAlso (temp <= 9999980) AndAlso (temp Mod 20 = 0) Then
                Me.Pulse1.Period = temp
            Else
                Me.Pulse1.Period = 9999980
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Period of the Step." & vbNewLine & vbNewLine & _
                         "'" & Period & "' is specified." & vbNewLine & _
                         "For this Type and Width of Pulse available values are: " & CStr(minP) & " to " & CStr(9999980) & " mks." & vbNewLine & _
                         "Also it must be divisible by " & CStr(20) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulse type for output 1; set before width, period and amplitude.
    ''' </summary>
    Property PulseType1() As String
        Get
            PulseType1 = tPulseType(Me.Pulse1.Type)
        End Get
        Set(ByVal NewTypeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewTypeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stPulseType.Bipolar) Then
                Me.Pulse1.Type = CType(temp, stPulseType)
            Else
                Me.Pulse1.Type = stPulseType.Unipolar
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Type of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewTypeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tPulseType) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pulses per series for output 1, from 1 to 9999.
    ''' </summary>
    Property PulseSeriesQuantity1() As String
        Get
            PulseSeriesQuantity1 = CStr(Me.Pulse1.SeriesQuantity)
        End Get
        Set(ByVal Quantity As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Quantity)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (1 <= temp) AndAlso (temp <= 9999) Then
                Me.Pulse1.SeriesQuantity = temp
            Else
                Me.Pulse1.SeriesQuantity = 1
                Err.Raise(vbObjectError + 513, , _
                         "Pulse Quantity in Series of the Step." & vbNewLine & vbNewLine & _
                         "'" & Quantity & "' is specified." & vbNewLine & _
                         "Available values are: 1 to 9999.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Series period in ms for output 1, where 0 means continuous; it depends on Mode,
    ''' SeriesQuantity, Sync and Period.
    ''' </summary>
    Property PulseSeriesPeriod1() As String
        Get
            PulseSeriesPeriod1 = CStr(Me.Pulse1.SeriesPeriod)
        End Get
        Set(ByVal Period As String)
            Dim ErrNumber, minP As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Integer = Integer.Parse(Period)
            ErrNumber = Err.Number
            On Error GoTo 0
            ' One series' length in ms, rounded, computed in Long as for output 0.
            minP = (CLng(Me.Pulse1.Period) * Me.Pulse1.SeriesQuantity + 500) \ 1000
            If (ErrNumber = 0) AndAlso _
               ((Me.Pulse1.Mode = stMode.Disabled) OrElse (Me.Pulse1.SeriesQuantity = 1) OrElse (Me.Pulse1.Sync) OrElse (temp = 0) OrElse _
                ((minP <= temp) AndAlso (temp <= 99999))) Then
                Me.Pulse1.SeriesPeriod = temp
            Else
                Me.Pulse1.SeriesPeriod = 0
                Err.Raise(vbObjectError + 513, , _
                         "Period of Pulse Series of the Step." & vbNewLine & vbNewLine & _
                         "'" & Period & "' is specified." & vbNewLine & _
                         "Available values are: 0 (continuous series pulsing) or " & CStr(minP) & " to 99999 ms.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Series variation for output 1, falling back to All_Equal.
    ''' </summary>
    Property PulseSeriesType1() As String
        Get
            PulseSeriesType1 = tSeriesType(Me.Pulse1.SeriesType)
        End Get
        Set(ByVal NewTypeString As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(NewTypeString)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso (0 <= temp) AndAlso (temp <= stSeriesType.Amplitude_To_Zero) Then
                Me.Pulse1.SeriesType = CType(temp, stSeriesType)
            Else
                Me.Pulse1.SeriesType = stSeriesType.All_Equal
                Err.Raise(vbObjectError + 513, , _
                         "Pulse SeriesType of the Step." & vbNewLine & vbNewLine & _
                         "'" & NewTypeString & "' is specified." & vbNewLine & _
                         "Available values are: " & CommonFunc.ArrayToList(tSeriesType) & ".")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Synchronous-pulsing flag for output 1; PulseDelay1 and PulseSeriesPeriod1 read it.
    ''' </summary>
    Property PulseSync1() As String
        Get
            PulseSync1 = CStr(Me.Pulse1.Sync)
        End Get
        Set(ByVal SyncMode As String)
            Dim ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            Dim temp As Boolean = Boolean.Parse(SyncMode)
            ErrNumber = Err.Number
            On Error GoTo 0

            If ErrNumber <> 0 Then
                Me.Pulse1.Sync = False
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Pulsing of the Step." & vbNewLine & vbNewLine & _
                         "'" & SyncMode & "' is specified." & vbNewLine & _
                         "Available values are: True or False.")
            Else
                Me.Pulse1.Sync = temp
            End If
        End Set
    End Property

    ''' <summary>
    ''' Start delay in ms for output 1, at least MinSyncPulseDelay_ms while Sync is set.
    ''' </summary>
    Property PulseDelay1() As String
        Get
            PulseDelay1 = CStr(Me.Pulse1.Delay)
        End Get
        Set(ByVal Delay As String)
            Dim temp, ErrNumber As Integer
            Err.Clear()
            On Error Resume Next
            temp = Integer.Parse(Delay)
            ErrNumber = Err.Number
            On Error GoTo 0
            If (ErrNumber = 0) AndAlso _
               ((IIf(Me.Pulse1.Sync, MinSyncPulseDelay_ms, 0) <= temp) AndAlso (temp <= 999)) Then
                Me.Pulse1.Delay = temp
            Else
                Me.Pulse1.Delay = MinSyncPulseDelay_ms
                Err.Raise(vbObjectError + 513, , _
                         "Synchronous Pulsing Start Delay of the Step." & vbNewLine & vbNewLine & _
                         "'" & Delay & "' is specified." & vbNewLine & _
                         "Available values are: " & IIf(Me.Pulse1.Sync, MinSyncPulseDelay_ms, 0) & " to 999 ms.")
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Step Summary Text Functions"

    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds. For example, 3725 gives "1 h. 2 min. 5 sec."
    ''' and 45 gives "45 sec.".
    ''' </summary>
    Shared Function Get_StepTime(ByVal sec As Integer) As String
        Dim Res As String = ""
        If sec >= 3600 Then
            Res &= CStr(sec \ 3600) & " h. "
            sec = sec Mod 3600
        End If
        ' Once hours are written, minutes are always written too. For example, 3605 gives "1 h. 0
        ' min. 5 sec.".
        If Res <> "" OrElse sec >= 60 Then
            Res &= CStr(sec \ 60) & " min. "
            sec = sec Mod 60
        End If
        Get_StepTime = Res & CStr(sec) & " sec."
    End Function

    ''' <summary>
    ''' String overload that Type_String uses with stored durations; it parses the text first.
    ''' </summary>
    Shared Function Get_StepTime(ByVal tsec As String) As String
        Dim sec As Integer
        On Error Resume Next
        sec = Integer.Parse(tsec)
        ' A value that does not parse, or a zero, returns "Noncomputable"; the numeric overload
        ' never sees 0 from here.
        If (Err.Number <> 0) OrElse (sec = 0) Then
            Return "Noncomputable"
        End If
        Return Get_StepTime(sec)
    End Function

    ''' <summary>
    ''' Fills one experiment-table row: number, status text, then the type, registration,
    ''' synchronization, output 0, output 1 and frequency-detector summaries. Column 1 matches the
    ''' cell ChangeStatus updates.
    ''' </summary>
    Public Sub Fill_DataRow(ByVal r As System.Data.DataRow)
        With Me.Data
            r.Item(0) = .StepNumber
            r.Item(1) = tStepStatus(.StepStatus)
            r.Item(2) = Type_String()
            r.Item(3) = Registration_String()
            r.Item(4) = Synchronization_String()
            r.Item(5) = OutputChannel_String(0)
            r.Item(6) = OutputChannel_String(1)
            r.Item(7) = FrequencyDetection_String()
        End With
    End Sub

    ''' <summary>
    ''' One-line summary of what ends the step. For a StepType outside the three cases, the function
    ''' returns Nothing.
    ''' </summary>
    Public Function Type_String() As String
        With Me.Data
            Select Case .StepType
                Case stStepType.User_Input_Controlled
                    ' A user-input step shows its own text when there is any, and the type name
                    ' when the text is empty.
                    Return IIf(.StepText <> "", .StepText, tStepType(.StepType))
                Case stStepType.Registration_Quantity_Controlled
                    ' IIf evaluates both branches. With StepDuration 0, Get_StepTime still runs
                    ' and returns "Noncomputable", which is discarded. For example, quantity 1
                    ' with sync and no duration gives "1 synchronous registration".
                    Return .RegQuantity & IIf(.RegSync, " synchronous", "") & _
                           IIf(.RegQuantity = 1, " registration", " registrations") & _
                           IIf(.StepDuration = 0, "", " [" & Get_StepTime(CStr(.StepDuration)) & "]")
                Case stStepType.Step_Duration_Controlled
                    Return "Execute " & Get_StepTime(CStr(.StepDuration))
            End Select
        End With
    End Function

    ''' <summary>
    ''' Summary of the registration settings. For Disabled or Same_as_Previous_Step it returns only
    ''' the mode name.
    ''' </summary>
    Public Function Registration_String() As String
        With Me.Data
            Select Case .RegMode
                Case stMode.Disabled, stMode.Same_as_Previous_Step
                    Return tMode(.RegMode)
                Case stMode.Following_Parameters
                    Registration_String = "Duration " & .RegDuration & " ms"
                    ' With sync on, the delay is shown. For example, duration 200, sync, delay 50
                    ' and period 0 gives "Duration 200 ms, synchronous, 50 ms delayed".
                    If .RegSync Then Registration_String &= ", synchronous, " & .RegDelay & " ms delayed"
                    ' A nonzero period adds ", every N sec."; with period 0, the word continuous
                    ' appears only for non-synchronous registration.
                    If .RegPeriod <> 0 Then
                        Registration_String &= ", every " & .RegPeriod & " sec."
                    ElseIf Not .RegSync Then
                        Registration_String &= ", continuous Registration"
                    End If
            End Select
        End With
    End Function

    ''' <summary>
    ''' Summary of the trigger settings, taking the channel name and unit from LC(SyncSource).
    ''' </summary>
    Public Function Synchronization_String() As String
        With Me.Data
            Select Case .SyncMode
                Case stMode.Disabled, stMode.Same_as_Previous_Step
                    Return tMode(.SyncMode)
                Case stMode.Following_Parameters
                    Synchronization_String = "On " & tEdgeType(.SyncEdge) & " edge of " & LC(.SyncSource).Name & _
                                             " at " & .SyncLevel & " " & LC(.SyncSource).UserUnit
                    If .SyncStorePeriods Then Synchronization_String &= ". Store Synchronization Periods"
                    ' A zero timeout is left out of the text, matching the setter's 0-disabled
                    ' rule.
                    If .SyncTimeout <> 0 Then Synchronization_String &= ". Timeout " & .SyncTimeout & " sec."
            End Select
        End With
    End Function

    ''' <summary>
    ''' Frequency-detector summary built from the stored sample period and period count.
    ''' </summary>
    Public Function FrequencyDetection_String() As String
        With Me.Data
            Return "Samples every " & .FrequencySamplePeriod & "mks, uses " & .FrequencyPeriods & " periods"
        End With
    End Function

    ''' <summary>
    ''' Summary of one output. An lch of 0 selects Pulse0, and any other value selects Pulse1; the
    ''' unit comes from LC(FirstOutputChannel + lch).
    ''' </summary>
    Public Function OutputChannel_String(ByVal lch As Integer) As String
        ' IIf returns Object, so the chosen Pulse_Data is converted back with CType before its
        ' members are read.
        With CType(IIf(lch = 0, Me.Pulse0, Me.Pulse1), Pulse_Data)
            Select Case .Mode
                Case stMode.Disabled, stMode.Same_as_Previous_Step
                    Return tMode(.Mode)
                Case stMode.Following_Parameters
                    ' The prefix is chosen as follows. Sync gives the delay text. Otherwise a
                    ' multi-pulse series gives either "Every N ms" or "Continuous". A single
                    ' non-synchronous pulse has no prefix.
                    If .Sync Then
                        OutputChannel_String = "Synchronous " & .Delay & " ms delayed "
                    ElseIf .SeriesQuantity <> 1 Then
                        OutputChannel_String = IIf(.SeriesPeriod <> 0, "Every " & .SeriesPeriod & " ms ", "Continuous ")
                    End If
                    If .SeriesQuantity <> 1 Then OutputChannel_String &= "'" & tSeriesType(.SeriesType) & "' series of " & _
                                                                         .SeriesQuantity & " pulses "
                    ' The frequency is left out only for a single synchronous pulse. IIf evaluates
                    ' both PulseFreq0 and PulseFreq1, and uses the one for lch.
                    If Not .Sync OrElse .SeriesQuantity <> 1 Then OutputChannel_String &= "At " & _
                                                                                          IIf(lch = 0, PulseFreq0, PulseFreq1) & _
                                                                                          " Hz "
                    ' Always ends with type, width and amplitude. For example, the defaults with
                    ' mode enabled give "At <freq> Hz '<type>' 1000 mks each, 1 <unit>".
                    OutputChannel_String &= "'" & tPulseType(.Type) & "' " & .Width & " mks each, " & _
                                            .Amplitude & " " & LC(FirstOutputChannel + lch).UserUnit
            End Select
        End With
    End Function

#End Region

    ''' <summary>
    ''' Copies another step's Data, Pulse0 and Pulse1 into this one. It leaves the result
    ''' references, pulsing channels and counters as they are, so the target's run state is
    ''' untouched.
    ''' </summary>
    Public WriteOnly Property Parameters() As Experiment_Step
        Set(ByVal value As Experiment_Step)
            With Me
                .Data = value.Data
                .Pulse0 = value.Pulse0
                .Pulse1 = value.Pulse1
            End With
        End Set
    End Property

    ''' <summary>
    ''' Records one synchronization period in the current sync result block, and updates that
    ''' block's and the overall maximum.
    ''' </summary>
    Public Sub Add_SyncResult(ByVal SyncPeriod As Double, ByVal StartedAt As Long, ByVal StartedDate As Date)
        Dim pRes As Experiment_Result

        ' A new block is started when there is no current sync block or the current one has filled
        ' all ExpRegPoints slots; Me is passed so the block refers to this step.
        If (pSyncResLast Is Nothing) OrElse (pSyncResLast.NextPoint = ExpRegPoints) Then
            pRes = New Experiment_Result(Experiment_Result.Res_Type.Sync_Results, ExpRegPoints, _
                                         ADCPBlockChannels, StartedAt, StartedDate, Me)
        Else
            pRes = pSyncResLast
        End If

        ' NextPoint is the next free slot, so it stays below ExpRegPoints while a block is being
        ' filled.
        pRes.SyncPeriods(pRes.NextPoint) = SyncPeriod

        ' The first point sets MaxPeriod to its signed value; later points compare and store
        ' absolute values. For example, periods 3, -7 and 5 leave MaxPeriod at 7.
        If pRes.NextPoint = 0 Then
            pRes.MaxPeriod = SyncPeriod
        ElseIf pRes.MaxPeriod < Math.Abs(SyncPeriod) Then
            pRes.MaxPeriod = Math.Abs(SyncPeriod)
        End If

        ' ChannelMaxValue(LC_Max - 1) keeps the largest MaxPeriod seen over all blocks.
        If ChannelMaxValue(LC_Max - 1) < pRes.MaxPeriod Then
            ChannelMaxValue(LC_Max - 1) = pRes.MaxPeriod
        End If

        ' Advancing NextPoint after storing is what later makes the block count as full at
        ' ExpRegPoints.
        pRes.NextPoint += 1
    End Sub

End Class
