' Stores recorded experiment results and builds output pulse trains. Each Experiment_Result
' appends itself to its step's linked result list when constructed, and FillUserData later turns
' its interleaved raw ADC codes into per-channel user-unit values and peak amplitudes.
' Pulsing_Channel turns one DAC channel's pulse description into a table of value/duration
' entries, and NextTik replays that table one tick at a time, wrapping at the end. PanelDblBuf is
' a Panel that paints with double buffering.
Option Strict Off
Option Explicit On

Public Class Experiment_Result
    Enum Res_Type
        ADC_Results
        Sync_Results
    End Enum
    Public Type As Res_Type = Res_Type.ADC_Results
    Public ADCData() As Short = Nothing
    Public UserData(,) As Double = Nothing  'CH,Point 
    Public UserDataPoints As Integer = 0
    Public SyncPeriods() As Double = Nothing
    Public StartedAt As Long
    Public StartedDate As Date
    Public Amplitude() As Double
    Public Frequency() As Double
    Public NextPoint As Integer = 0
    Public StepNumber As Integer = -1
    Public ResNumber As Integer = -1
    Public MaxPeriod As Double = 0
    Public Duration As Integer = 0
    Public pNext As Experiment_Result = Nothing

    ''' <summary>
    ''' ADC results hold CHs*Points interleaved codes plus per-channel amplitude and frequency. Sync
    ''' results hold Points periods and become the step's pSyncResLast. ResNumber takes the step's
    ''' counter for its type after incrementing, so register and sync results are numbered
    ''' independently.
    ''' </summary>
    Sub New(ByVal NewType As Res_Type, ByVal Points As Integer, ByVal CHs As Integer, ByVal NewStartedAt As Long, ByVal startDate As Date, ByVal St As Experiment_Step)

        StepNumber = St.Data.StepNumber

        Type = NewType

        StartedAt = NewStartedAt
        StartedDate = startDate

        If NewType = Res_Type.ADC_Results Then
            ReDim ADCData(CHs * Points - 1)
            ReDim Amplitude(CHs - 1)
            ReDim Frequency(CHs - 1)

            Duration = St.Data.RegDuration

            St.ResRegNumber += 1
            ResNumber = St.ResRegNumber

        Else
            ReDim SyncPeriods(Points - 1)
            St.pSyncResLast = Me

            Duration = ExpRegPoints

            St.ResSyncNumber += 1
            ResNumber = St.ResSyncNumber

        End If

        ' Appends in creation order: the first result becomes pResFirst, and each later one is
        ' linked from the previous pResLast.
        If St.pResFirst Is Nothing Then
            St.pResFirst = Me
        Else
            St.pResLast.pNext = Me
        End If

        St.pResLast = Me

    End Sub

    ''' <summary>
    ''' Converts the first NextPoint points of every channel up to LastChannel, and records each
    ''' channel's largest absolute value in Amplitude.
    ''' </summary>
    Sub FillUserData()
        Dim Chan As Logical_Channel, k As Integer, c As Integer
        Dim DS As Double

        Dim CHCount As Integer
        CHCount = LastChannel
        Dim MaxPoint As Integer
        MaxPoint = NextPoint - 1
        Dim LPnt As Integer
        LPnt = CHCount + 1
        ' UserData is allocated only on the first call, with ExpRegPoints columns, so later calls
        ' overwrite it in place.
        If UserData Is Nothing Then ReDim UserData(CHCount, ExpRegPoints - 1)

        For c = 0 To CHCount
            Chan = LC(c)
            DS = 0
            If c <= LastInputChannel Then
                For k = 0 To MaxPoint
                    ' Codes are interleaved point by point: with LastChannel = 2 (three channels),
                    ' channel 1 of point 4 is at 4*3+1 = 13.
                    UserData(c, k) = Chan.CodeToUserUnits(ADCData(k * LPnt + c))
                    If DS < Math.Abs(UserData(c, k)) Then DS = Math.Abs(UserData(c, k))
                Next k

            Else
                For k = 0 To MaxPoint
                    ' Channels past LastInputChannel first go through ADCCode_To_DACCode with that
                    ' channel's ADC range, then to user units.
                    UserData(c, k) = Chan.CodeToUserUnits(ADCCode_To_DACCode(ADCData(k * LPnt + c), Chan.Data.ADCChannelRange))
                    If DS < Math.Abs(UserData(c, k)) Then DS = Math.Abs(UserData(c, k))
                Next k
            End If
            ' Stays 0 when NextPoint is 0, because the loops do not run.
            Amplitude(c) = DS
        Next c

        UserDataPoints = MaxPoint + 1

    End Sub

    ''' <summary>
    ''' StepNumber 3 and ResNumber 2 give "3/ 2".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CStr(StepNumber) + "/ " + CStr(ResNumber)
    End Function

End Class

Public Class Pulsing_Channel
    Structure ValueDelay
        Public Value As Short
        Public Delay As Integer
    End Structure
    Dim DACCh As Integer
    Dim LCh As Logical_Channel
    Dim EStep As Experiment_Step
    Dim SPulse As Pulse_Data
    Public TotalTiks As Integer
    Public VD() As ValueDelay
    Public PInd As Integer = 0
    Dim TikCounter As Integer = 0
    Dim LastTik As Short

    ''' <summary>
    ''' Channel 0 uses Pulse0 and any other channel uses Pulse1. VD is sized by NumberOfPoints
    ''' before Fill_Points writes it, so both must agree on the entry count.
    ''' </summary>
    Sub New(ByVal St As Experiment_Step, ByVal Ch As Integer)
        EStep = St
        DACCh = Ch

        SPulse = IIf(DACCh = 0, EStep.Pulse0, EStep.Pulse1)
        LCh = LC(FirstOutputChannel + Ch)

        ReDim VD(NumberOfPoints() - 1)

        Fill_Points()

        ' Sum of all entry durations, plus 1500 when the pulse is synced.
        TotalTiks = IIf(SPulse.Sync, 1500, 0)
        Dim I As Integer
        For I = 0 To UBound(VD) : TotalTiks += VD(I).Delay : Next I

        Rewind()
    End Sub
    ''' <summary>
    ''' Counts the entries Fill_Points will write. Unipolar pulses take one entry, plus one for a
    ''' nonzero gap. Bipolar pulses take two, plus one for a gap. It also counts the optional
    ''' leading delay, the series gap and the trailing sync blank.
    ''' </summary>
    Public Function NumberOfPoints() As Integer
        Dim NP As Integer
        NP = SPulse.SeriesQuantity
        If SPulse.Type = stPulseType.Unipolar Then
            ' A pulse with no gap writes no blank, except a single synced one, whose blank is 20.
            If SPulse.Period <> SPulse.Width OrElse (SPulse.Sync And NP = 1) Then NP = NP * 2
        Else
            If SPulse.Period = SPulse.Width Then
                NP = NP * 2
            Else
                NP = NP * 3
            End If
        End If
        If SPulse.Sync Then
            If SPulse.Delay > MinSyncPulseDelay_ms Then NP += 1
        Else
            If SPulse.SeriesQuantity <> 1 Then
                If SPulse.SeriesPeriod <> 0 Then
                    If SPulse.SeriesPeriod * 1000 <> SPulse.SeriesQuantity * SPulse.Period Then
                        NP += 1
                    End If
                End If
            End If
        End If

        If SPulse.Sync And SPulse.Period = SPulse.Width And SPulse.Type = stPulseType.Bipolar Then NP += 1

        NumberOfPoints = NP
    End Function
    Private Sub Fill_Points()
        PInd = 0
        If SPulse.Sync Then
            If SPulse.Delay > MinSyncPulseDelay_ms Then
                ' The delay beyond MinSyncPulseDelay_ms, scaled by 1000, becomes a leading
                ' zero-valued entry.
                Add_Pulse(0, 0, stPulseType.Unipolar, 1000 * (SPulse.Delay - MinSyncPulseDelay_ms))
            End If
        End If

        Dim PBlnk As Integer = SPulse.Period - SPulse.Width
        If SPulse.SeriesQuantity = 1 Then
            ' When synced, the blank is 20, unless the pulse is bipolar with no gap; that case
            ' gets its trailing 20 below.
            Add_Pulse(SPulse.Amplitude, SPulse.Width, SPulse.Type, IIf(SPulse.Sync And Not (PBlnk = 0 And SPulse.Type = stPulseType.Bipolar), 20, PBlnk))
        Else
            Dim I As Integer, Q As Integer = SPulse.SeriesQuantity
            For I = 1 To Q
                Add_Pulse( _
                    SeriesFunc(I, Q, SPulse.SeriesType, SPulse.Amplitude), _
                    SPulse.Width, _
                    SPulse.Type, _
                    PBlnk)
            Next I
        End If

        If Not SPulse.Sync Then
            If SPulse.SeriesQuantity <> 1 Then
                If SPulse.SeriesPeriod <> 0 Then
                    If 1000 * SPulse.SeriesPeriod <> SPulse.SeriesQuantity * SPulse.Period Then
                        ' Fills out the series period: SeriesPeriod 10, four pulses of Period 2000
                        ' gives a 10000 - 8000 = 2000 gap.
                        Add_Pulse(0, 0, stPulseType.Unipolar, 1000 * SPulse.SeriesPeriod - SPulse.SeriesQuantity * SPulse.Period)
                    End If
                End If
            End If
        End If

        If SPulse.Sync And PBlnk = 0 And SPulse.Type = stPulseType.Bipolar Then Add_Pulse(0, 0, stPulseType.Unipolar, 20)
    End Sub
    ''' <summary>
    ''' Width and Blank are converted to DAC blocks. A bipolar pulse becomes +Value and -Value
    ''' halves, and the blank becomes a zero-valued entry; each written entry advances PInd.
    ''' </summary>
    Private Sub Add_Pulse(ByVal Value As Double, ByVal Width As Integer, _
        ByVal Type As stPulseType, ByVal Blank As Integer)

        If Width <> 0 Then
            ' Integer division rounds down. If DACPBlockTime_mks were 100, a width of 250 would
            ' give 2 blocks, and 50 would give 0, which is raised to 1.
            Width = Width \ DACPBlockTime_mks
            If Width = 0 Then Width = 1
        End If
        If Blank <> 0 Then
            Blank = Blank \ DACPBlockTime_mks
            If Blank = 0 Then Blank = 1
        End If

        If Width <> 0 Then
            If Type = stPulseType.Unipolar Then
                VD(PInd).Value = LCh.UserUnitsToCode(Value) : VD(PInd).Delay = Width : PInd += 1
            Else
                ' Each half lasts Width \ 2 blocks, so an odd block count drops one block.
                VD(PInd).Value = LCh.UserUnitsToCode(Value) : VD(PInd).Delay = Width \ 2
                PInd += 1
                VD(PInd).Value = LCh.UserUnitsToCode(-Value) : VD(PInd).Delay = Width \ 2
                PInd += 1
            End If
        End If
        If Blank > 0 Then
            VD(PInd).Value = LCh.UserUnitsToCode(0) : VD(PInd).Delay = Blank : PInd += 1
        End If
    End Sub
    ''' <summary>
    ''' P runs from 1 to PQnt. With PQnt = 4 and Amplitude 10, Zero_To_Amplitude gives 2.5, 5, 7.5,
    ''' 10 and the rise-and-fall type gives 5, 10, 10, 5. With PQnt = 5 the rise-and-fall type gives
    ''' 3.33, 6.67, 10, 6.67, 3.33.
    ''' </summary>
    Public Shared Function SeriesFunc(ByVal P As Integer, ByVal PQnt As Integer, _
        ByVal SeriesType As stSeriesType, ByVal Amplitude As Double) As Double
        Select Case SeriesType
            Case stSeriesType.All_Equal
                SeriesFunc = Amplitude
            Case stSeriesType.Zero_To_Amplitude
                SeriesFunc = (P * Amplitude) / PQnt
            Case stSeriesType.Zero_To_Amplitude_To_Zero
                Dim Half As Integer
                Half = PQnt \ 2
                If PQnt Mod 2 = 0 Then
                    If P <= Half Then
                        SeriesFunc = P * Amplitude / Half
                    Else
                        SeriesFunc = (PQnt - P + 1) * Amplitude / Half
                    End If
                Else
                    If P <= Half Then
                        SeriesFunc = (P * Amplitude) / (Half + 1)
                    ElseIf P > Half + 1 Then
                        SeriesFunc = (PQnt - P + 1) * Amplitude / (Half + 1)
                    Else
                        SeriesFunc = Amplitude
                    End If
                End If

            Case stSeriesType.Amplitude_To_Zero
                SeriesFunc = ((PQnt - P + 1) * Amplitude) / PQnt
        End Select
    End Function
    Public Sub Rewind()
        PInd = 0
        TikCounter = 0
    End Sub
    ''' <summary>
    ''' TikCounter holds the ticks left in the current entry. When it runs out, the next entry is
    ''' loaded and PInd wraps to 0 past the end. VD = {(A,3),(0,2)} yields A, A, A, 0, 0, A and so
    ''' on.
    ''' </summary>
    Public Function NextTik() As Short
        If TikCounter <= 0 Then
            LastTik = VD(PInd).Value
            TikCounter = VD(PInd).Delay
            PInd += 1
            If PInd > UBound(VD) Then PInd = 0
        End If
        TikCounter -= 1

        NextTik = LastTik
    End Function
    ''' <summary>
    ''' Consumes SkipTiks of entry 0. If entry 0 has a delay of 10 and 4 ticks are skipped, its
    ''' value plays for 6 more ticks. Skipping 10 or more moves the next NextTik straight to entry
    ''' 1.
    ''' </summary>
    Public Sub SkipFirstZeros(ByVal SkipTiks As Integer)
        If SkipTiks >= VD(0).Delay Then
            PInd = 1 : TikCounter = 0
        Else
            LastTik = VD(0).Value : TikCounter = VD(0).Delay - SkipTiks : PInd = 1
        End If
    End Sub


End Class

Public Class PanelDblBuf
    Inherits System.Windows.Forms.Panel


    Public Sub New()
        MyBase.New()
        ' Painting everything in WM_PAINT into a back buffer avoids separate background erases,
        ' which reduces flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or _
            ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()
    End Sub
End Class
