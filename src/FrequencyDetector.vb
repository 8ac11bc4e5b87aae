''' <summary>
''' Estimates a signal's frequency in hertz from the microsecond timestamps of its rising edges,
''' where a rising edge is a sample code that reaches ThresholdCode when the previous code was below
''' it. ResetDetector must run first, because it allocates the ring buffer of edge times that
''' AcceptSignalCode fills. A three-state machine moves from empty to collecting to normal: it
''' averages over a growing window, then over the last DetectPeriods periods.
''' </summary>
Public Class FrequencyDetector
    Private Enum fdFrequencyDetectorState As Integer
        fdEmpty
        fdCollecting
        fdNormal
    End Enum

    Public Shared Event FrequencyChanged()

    ''' <summary>
    ''' Equals 11 seconds.
    ''' </summary>
    Public Const FrequencyDetectorCommonTimeout_mks As Long = 11000000 '                             Frequency detector Timeout, mks

    Public ReadOnly Property Frequency() As Double
        Get
            Return fdFrequency
        End Get
    End Property


    Private fdFrequency As Double = Nothing '                       Calculated detector Frequency
    Private DetectPeriods As Integer = Nothing '                       Number of edges to accumulate
    Private ThresholdCode As Short = Nothing '                       Threshold Code for detection
    Private LastSignalCode As Short = Nothing

    Private EdgesTime_mks() As Long '              Time of edges detection, mks
    Private Last_Edge As Integer '                       Index in EdgeTime

    Private LastDetectedEdgeTime_mks As Long '            Time of last edge, mks
    Private Timeout_mks As Long '            Reset timeout, mks

    Private FD_State As fdFrequencyDetectorState = _
        fdFrequencyDetectorState.fdEmpty    ' Reset state machine

    Public Shared Sub RaiseEvent_FrequencyChanged()
        RaiseEvent FrequencyChanged()
    End Sub


    Public Sub ResetDetector( _
        ByVal NewThresholdCode As Short, _
        ByVal NewDetectPeriods As Integer, _
        ByVal NewLastSignalCode As Short, _
        ByVal NewLastSignalTime_mks As Long, _
        ByVal NewTimeout_mks As Long _
    )
        fdFrequency = 0
        ThresholdCode = NewThresholdCode
        DetectPeriods = NewDetectPeriods
        LastSignalCode = NewLastSignalCode
        LastDetectedEdgeTime_mks = NewLastSignalTime_mks
        Timeout_mks = NewTimeout_mks

        ' Holds one slot per period of the window. DetectPeriods must be at least 1, because the
        ' empty state writes slot 0.
        ReDim EdgesTime_mks(DetectPeriods - 1)

        FD_State = fdFrequencyDetectorState.fdEmpty ' reset state machine
        Last_Edge = -1
    End Sub

    Public Sub AcceptSignalCode(ByVal NewSignalCode As Short, ByVal NewSignalTime_mks As Long)

        ' Rising Edge detection...
        If (LastSignalCode < ThresholdCode) AndAlso (ThresholdCode <= NewSignalCode) Then

            If FD_State = fdFrequencyDetectorState.fdNormal Then
                ' The slot about to be overwritten holds the edge DetectPeriods edges back. With
                ' edges every 1000 µs and DetectPeriods = 4, the span is 4000 µs and the result is
                ' 1e6*4/4000 = 1000 Hz.
                Last_Edge = (Last_Edge + 1) Mod DetectPeriods
                Dim LastSignalTime_mks As Long = EdgesTime_mks(Last_Edge)
                EdgesTime_mks(Last_Edge) = NewSignalTime_mks
                fdFrequency = 1000000.0 * DetectPeriods / (EdgesTime_mks(Last_Edge) - LastSignalTime_mks)

            ElseIf FD_State = fdFrequencyDetectorState.fdCollecting Then
                ' While the buffer fills, the span from slot 0 covers Last_Edge periods. The state
                ' becomes normal once the last slot is written.
                Last_Edge += 1
                EdgesTime_mks(Last_Edge) = NewSignalTime_mks
                fdFrequency = 1000000.0 * Last_Edge / (EdgesTime_mks(Last_Edge) - EdgesTime_mks(0))
                If Last_Edge = (DetectPeriods - 1) Then
                    FD_State = fdFrequencyDetectorState.fdNormal
                End If

            Else    ' fdFrequencyDetectorState.fdEmpty
                Last_Edge = 0
                EdgesTime_mks(0) = NewSignalTime_mks
                ' With a one-period window, the ring is already full after the first edge.
                FD_State = IIf(DetectPeriods = 1, fdFrequencyDetectorState.fdNormal, fdFrequencyDetectorState.fdCollecting)

            End If

            LastDetectedEdgeTime_mks = NewSignalTime_mks

        ElseIf LastDetectedEdgeTime_mks + Timeout_mks < NewSignalTime_mks Then
            ' No edge came within Timeout_mks of the last one. The frequency drops to zero and the
            ' timeout restarts from this sample.
            ResetDetector(ThresholdCode, DetectPeriods, NewSignalCode, NewSignalTime_mks, Timeout_mks)

        End If

        LastSignalCode = NewSignalCode

    End Sub
End Class
