''' <summary>
''' Holds one input or output logical channel's settings in a Channel_Data structure and exposes
''' them as text properties for editing. Each setter parses and range-checks its text. On failure it
''' stores a default and raises a VB error (vbObjectError + 513) with a user-facing message, which
''' throws to the caller. Setters that affect scaling call Set_UserRange. It derives the
''' code-to-unit factor, the zero code and the user-unit range, which the conversions, the threshold
''' setter and Get_UserRange depend on.
''' </summary>
Public Class Logical_Channel
    Public Shared Event Changed(ByVal LCIndex As Integer)

    Public Data As Channel_Data
    ''' <summary>
    ''' Each channel has its own detector, and ResetDetector must be called on it before codes are
    ''' fed in.
    ''' </summary>
    Public FD As FrequencyDetector = New FrequencyDetector

    Public Property Type() As String
        Set(ByVal Value As String)
            ' On Error Resume Next turns a parse failure into a nonzero Err.Number instead of an
            ' exception, so the check below falls through to the default-and-raise path. Err.Clear
            ' keeps an earlier error from being mistaken for this one.
            Err.Clear()
            On Error Resume Next

            Dim DecimalValue As Integer = Integer.Parse(Value)
            If Err.Number = 0 Then
                If (DecimalValue = 0) Or (DecimalValue = 1) Then
                    Data.Type = DecimalValue
                    Exit Property
                End If
            End If

            On Error GoTo 0

            ' Reached for unparsable text or any number other than 0 or 1. With trapping off
            ' again, Err.Raise throws out after the default is stored. The scale fields are not
            ' recomputed here.
            Data.Type = 0 ' set default value
            Err.Raise(vbObjectError + 513, , "Type of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                + " is specified." + vbCrLf + "Available values" + " are: 0(Input) or 1(Output).")
        End Set ' >>

        Get
            Return CStr(Data.Type)
        End Get
    End Property

    Public Property Number() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DecimalValue As Integer = Integer.Parse(Value)
            If Err.Number = 0 Then
                ' The allowed range depends on the current Type, so Type should be set before
                ' Number. A Type other than 0 or 1 accepts any parsed integer.
                If Data.Type = 0 Then
                    If (0 <= DecimalValue) And (DecimalValue < InputChannels) Then
                        GoTo ok
                    End If
                ElseIf Data.Type = 1 Then
                    If (0 <= DecimalValue) And (DecimalValue < OutputChannels) Then
                        GoTo ok
                    End If
                Else
                    GoTo ok
                End If
            End If

            ' on error
            On Error GoTo 0
            Data.Number = 0 ' set default value
            Err.Raise(vbObjectError + 513, , IIf(Data.Type = 0, "Input", "Output") _
                + " Logical Channel Number." + vbCrLf + vbCrLf + "'" + Value + "'" + " is specified." _
                + vbCrLf + "Available values" + " are: 0 to " + CStr(IIf(Data.Type = 0, 7, 1)) + ".")
            Exit Property

ok:         ' on ok
            Data.Number = DecimalValue
        End Set ' >>

        Get
            Return CStr(Data.Number)
        End Get
    End Property

    Public Property Name() As String
        Get
            Return Data.Name
        End Get

        Set(ByVal Value As String)
            Dim StringValue As String = Trim(Value)

            ' The trimmed length must be 1 to 32, so "  Pump  " is stored as "Pump". On failure
            ' the generated default, such as "Input Logical Channel Number 1" for input 0, stays
            ' in place, because the raise leaves before the assignment below.
            If StringValue = "" OrElse Len(StringValue) > 32 Then
                Err.Clear() ' ugly feature
                Data.Name = IIf(Data.Type = 0, "Input", "Output") & _
                    " Logical Channel Number " & (Data.Number + 1) ' set default value
                Err.Raise(vbObjectError + 513, , "Logical Channel Name." + vbCrLf + vbCrLf + "'" + Value + "'" _
                    + " is specified." + vbCrLf + "Name can't be empty and its length must be less than 33.")
            End If

            Data.Name = StringValue
        End Set ' >>
    End Property

    Public Property ADCChannelNumber() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DecimalValue As Integer = Integer.Parse(Value)
            If Err.Number = 0 Then
                ' A value of -1 keeps the current ADC channel and returns without changing
                ' anything or raising.
                If DecimalValue = -1 Then Exit Property
                If (DecimalValue >= 0) And (DecimalValue <= 15) Then
                    Data.ADCChannelNumber = DecimalValue
                    Exit Property
                End If
            End If

            On Error GoTo 0
            Data.ADCChannelNumber = 0 ' set default value
            Err.Raise(vbObjectError + 513, , "ADC Channel Number of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                + " is specified." + vbCrLf + "Available values" + " are: 0 to 15.")
        End Set ' >>

        Get
            Return CStr(Data.ADCChannelNumber)
        End Get
    End Property

    Public Property ADCChannelRange() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DecimalValue As Integer = Integer.Parse(Value)
            If Err.Number = 0 Then
                ' A value of -1 keeps the range but still recomputes scaling. The upper bound is
                ' the last index of ADCMaxLevels. A failed value stores 0 and raises before
                ' Set_UserRange runs.
                If DecimalValue = -1 Then GoTo changed
                If (DecimalValue >= 0) And (DecimalValue <= mdlDAQ.ADCMaxLevels.GetUpperBound(0)) Then
                    Data.ADCChannelRange = DecimalValue
                    GoTo changed
                End If
            End If

            On Error GoTo 0
            Data.ADCChannelRange = 0 ' set default value
            Err.Raise(vbObjectError + 513, , "ADC Input Range of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                + " is specified." + vbCrLf + "Available values" + " are: 0 to 3.")

changed:
            Set_UserRange(False)
        End Set ' >>

        Get
            Return CStr(Data.ADCChannelRange)
        End Get
    End Property

    Public Property UserLevelOf0() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DoubleValue As Double = Double.Parse(Value)
            If Err.Number = 0 Then
                ' The allowed magnitude is the current range's full scale for inputs and
                ' DACMaxLevel for outputs, so ADCChannelRange should be set first. Any other Type
                ' rejects every value.
                If (((Data.Type = 0) AndAlso (Math.Abs(DoubleValue) <= mdlDAQ.ADCMaxLevels(Data.ADCChannelRange))) OrElse _
                    ((Data.Type = 1) AndAlso (Math.Abs(DoubleValue) <= DACMaxLevel))) Then
                    Data.UserLevelOf0 = DoubleValue
                    GoTo changed
                End If
            End If

            On Error GoTo 0
            Data.UserLevelOf0 = 0 ' set default value
            Err.Raise(vbObjectError + 513, , "Logical Channel output Level of 0, Volts." + vbCrLf + vbCrLf + "'" + Value + "'" _
                + " is specified." + vbCrLf + "Available values" + " are: ± " & IIf(Data.Type = 0, mdlDAQ.ADCMaxLevels(Data.ADCChannelRange), DACMaxLevel) & " V.")

changed:
            Set_UserRange(False)
        End Set ' >>

        Get
            Return CStr(Data.UserLevelOf0)
        End Get
    End Property

    Public Property UserUnit() As String
        Get
            Return Data.UserUnit
        End Get

        Set(ByVal Value As String)
            Dim StringValue As String = Trim(Value)

            ' The trimmed unit must be 1 to 4 characters. On failure "V" remains.
            If StringValue = "" OrElse Len(StringValue) > 4 Then
                Err.Clear() ' ugly feature
                Data.UserUnit = "V" ' set default value
                Err.Raise(vbObjectError + 513, , "User's Unit of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                    + " is specified." + vbCrLf + "User's Unit cannot be empty" + " and its length must be less than 5.")
            End If

            Data.UserUnit = StringValue
        End Set ' >>
    End Property

    Public Property UnitsPerVolt() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DoubleValue As Double = Double.Parse(Value)
            ' Accepts 0.000001 to 1000000 inclusive. On failure the factor falls back to 1 and
            ' Set_UserRange(True) zeroes the user range. Get_UserRange then shows "Noncomputable",
            ' and the threshold setter rejects every value until valid scaling is set.
            If (Err.Number = 0) AndAlso (0.000001 <= DoubleValue) AndAlso (DoubleValue <= 1000000) Then
                Data.UnitsPerVolt = DoubleValue
                Me.Set_UserRange(False)
            Else
                On Error GoTo 0
                Data.UnitsPerVolt = 1 ' set default value
                Me.Set_UserRange(True)
                Err.Raise(vbObjectError + 513, , "User's UnitsPerVolt of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                    + " is specified." + vbCrLf + "Available values" + " are: 0.000001 to 1 000 000.")
            End If
        End Set ' >>

        Get
            Return CStr(Data.UnitsPerVolt)
        End Get
    End Property

    Public Property ADCChannelThreshold() As String
        Set(ByVal Value As String)
            Err.Clear()
            On Error Resume Next

            Dim DoubleValue As Double = Double.Parse(Value)
            ' The value must lie strictly inside the current user range, so range, offset and
            ' units need to be set first. On failure the raise exits before ADCThresholdCode is
            ' recomputed.
            If (Err.Number = 0) AndAlso (Data.UserLevelMin < DoubleValue) AndAlso (DoubleValue < Data.UserLevelMax) Then
                Data.ADCChannelThreshold = DoubleValue
            Else
                On Error GoTo 0
                Data.ADCChannelThreshold = 0 ' set default value
                Err.Raise(vbObjectError + 513, , "Frequency Detector Threshold of the Logical Channel." + vbCrLf + vbCrLf + "'" + Value + "'" _
                    + " is specified." + vbCrLf + "Available values" + " are: " + CStr(Data.UserLevelMin) + Data.UserUnit + " to " _
                    + CStr(Data.UserLevelMax) + Data.UserUnit + " not including bounds.")
            End If

            ' For outputs, the DAC code from UserUnitsToCode is mapped by DACCode_To_ADCCode using
            ' this channel's ADC range, so ADCThresholdCode is an ADC code for both types.
            If Data.Type = 0 Then
                Data.ADCThresholdCode = Me.UserUnitsToCode(Data.ADCChannelThreshold)
            Else
                Data.ADCThresholdCode = mdlDAQ.DACCode_To_ADCCode(Me.UserUnitsToCode(Data.ADCChannelThreshold), Data.ADCChannelRange)
            End If
        End Set ' >>

        Get
            Return CStr(Data.ADCChannelThreshold)
        End Get
    End Property

    Public ReadOnly Property PhisicalName() As String
        Get
            ' The number is 1-based, so Type 1 with Number 0 gives "Output-1".
            Return IIf(Data.Type = 0, "Input-", "Output-") & (Data.Number + 1)
        End Get
    End Property

    Public ReadOnly Property PhisicalNumber() As String
        Get
            ' Offsets the per-type Number by the first channel index of that type.
            Return CStr(IIf(Data.Type = 0, FirstInputChannel, FirstOutputChannel) + Data.Number) ' in CP
        End Get
    End Property

    ''' <summary>
    ''' Set_UserRange runs last, because it needs the type, range, offset and units assigned above.
    ''' ADCThresholdCode keeps its default until the threshold setter runs.
    ''' </summary>
    Public Sub New(ByVal ChannelType As Integer, ByVal ChannelNumber As Integer)
        Data.Type = ChannelType
        Data.Number = ChannelNumber
        Data.Name = Default_LCName_v11(ChannelType, ChannelNumber)
        Data.UserUnit = "V"
        Data.UnitsPerVolt = 1
        Data.UserLevelOf0 = 0
        Data.ADCChannelRange = 0

        ' Input n reads ADC channel n. Output n is read back on ADC channel 14 + n, so outputs 0
        ' and 1 use channels 14 and 15. Numbers without a colour case keep the structure's default
        ' colour.
        If ChannelType = 0 Then
            Data.ADCChannelNumber = ChannelNumber
            Select Case ChannelNumber
                Case 0
                    Data.ChartColor = Color.FromName("Green")
                Case 1
                    Data.ChartColor = Color.FromName("Blue")
                Case 2
                    Data.ChartColor = Color.FromName("Red")
                Case 3
                    Data.ChartColor = Color.FromName("Brown")
                Case 4
                    Data.ChartColor = Color.FromName("Teal")
                Case 5
                    Data.ChartColor = Color.FromName("SlateBlue")
                Case 6
                    Data.ChartColor = Color.FromName("Tomato")
                Case 7
                    Data.ChartColor = Color.FromName("SaddleBrown")
            End Select
        Else
            Data.ADCChannelNumber = 14 + ChannelNumber
            Select Case ChannelNumber
                Case 0
                    Data.ChartColor = Color.FromName("Magenta")
                Case 1
                    Data.ChartColor = Color.FromName("RoyalBlue")
            End Select
        End If

        Data.ADCChannelThreshold = 0
        Me.Set_UserRange(False)
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' Fills columns 0 to 8 of a display row. The range text comes from the channel form's combo
    ''' box after selecting this channel's range in it, which changes that control's selection.
    ''' </summary>
    Public Sub Fill_DataRow(ByVal r As DataRow)
        r.Item(0) = Me.PhisicalName
        r.Item(1) = Data.Name
        r.Item(2) = CStr(Me.Data.ADCChannelThreshold) + " " + Data.UserUnit
        r.Item(3) = Data.ADCChannelNumber + 1
        Main.fChannel.cmbADCChannelRange.SelectedIndex = Data.ADCChannelRange
        r.Item(4) = Main.fChannel.cmbADCChannelRange.Text
        r.Item(5) = CStr(Me.Data.UserLevelOf0) + " V"
        r.Item(6) = Data.UserUnit
        r.Item(7) = CStr(Me.Data.UnitsPerVolt) + " " + Data.UserUnit + "/V"
        r.Item(8) = Me.Get_UserRange()
    End Sub

    ''' <summary>
    ''' For inputs, take hypothetical values ADCMaxLevels(range) = 10, ADCMaxCode = 2048,
    ''' UnitsPerVolt = 1 and UserLevelOf0 = 5. Then UnitsPerCode is 10/2048 and CodeOf0 is 1024, and
    ''' the range runs from CodeToUserUnits(-2048) = -15 to CodeToUserUnits(2048) = 5.
    ''' </summary>
    Public Sub Set_UserRange(ByVal ResetRange As Boolean)
        If ResetRange Then GoTo reset

        If Data.Type = 0 Then
            ' An offset beyond the current range's full scale leaves no usable range. This can
            ' happen after switching to a smaller range.
            If Math.Abs(Data.UserLevelOf0) > mdlDAQ.ADCMaxLevels(Data.ADCChannelRange) Then GoTo reset
            Data.VoltsPerCode = mdlDAQ.ADCMaxLevels(Data.ADCChannelRange) / ADCMaxCode
            Data.UnitsPerCode = Data.UnitsPerVolt * mdlDAQ.ADCMaxLevels(Data.ADCChannelRange) / ADCMaxCode
            Data.CodeOf0 = Math.Round(Data.UserLevelOf0 * ADCMaxCode / mdlDAQ.ADCMaxLevels(Data.ADCChannelRange))
            Data.UserLevelMin = Me.CodeToUserUnits(-ADCMaxCode)
            Data.UserLevelMax = Me.CodeToUserUnits(ADCMaxCode)
        Else
            ' Outputs use the DAC scale, with CodeOf0 negated compared with the input formula.
            If Math.Abs(Data.UserLevelOf0) > DACMaxLevel Then GoTo reset
            Data.VoltsPerCode = DACMaxLevel / DACMaxCode
            Data.UnitsPerCode = Data.UnitsPerVolt * DACMaxLevel / DACMaxCode
            Data.CodeOf0 = Math.Round(-(Data.UserLevelOf0 * DACMaxCode) / DACMaxLevel)
            Data.UserLevelMin = Me.CodeToUserUnits(-DACMaxCode)
            Data.UserLevelMax = Me.CodeToUserUnits(DACMaxCode)
        End If

        Exit Sub

reset:
        ' Equal bounds mark the range as unusable. Get_UserRange reports "Noncomputable", and no
        ' threshold can fall strictly between them.
        Data.UserLevelMin = 0
        Data.UserLevelMax = 0
    End Sub

    Public Function UserUnitsToCode(ByVal UU As Double) As Short
        ' Inverse of CodeToUserUnits. With UnitsPerCode 10/2048 and CodeOf0 1024, 5 units give
        ' 1024 + 1024 = 2048. Math.Round rounds halves to even.
        Return Math.Round(UU / Data.UnitsPerCode + Data.CodeOf0)
    End Function

    Public Function CodeToUserUnits(ByVal CC As Short) As Double
        ' Rounds the result to 4 decimal places, which also sets the precision of UserLevelMin and
        ' UserLevelMax.
        Return Math.Round((CC - Data.CodeOf0) * Data.UnitsPerCode, 4)
    End Function

    Public Function Get_UserRange() As String
        ' Produces text such as "-15..5 V", appending the unit only when it is not empty.
        If Data.UserLevelMax = Data.UserLevelMin Then Return "Noncomputable"
        Return CStr(Data.UserLevelMin) + ".." _
            + CStr(Data.UserLevelMax) & _
            IIf(Data.UserUnit <> "", " " + CStr(Data.UserUnit), "")
    End Function


    ''' <summary>
    ''' Set_UserRange derives CodeOf0, VoltsPerCode, UnitsPerCode, UserLevelMin and UserLevelMax,
    ''' and the threshold setter derives ADCThresholdCode, so these are not set directly.
    ''' </summary>
    Public Structure Channel_Data
        Dim Type As Integer '      '0=Input, 1=Output, etc.
        Dim Number As Integer '    LCAnalog Number in this LCType.
        Dim Name As String '      LCAnalog Name
        Dim ADCChannelNumber As Short '      APC Channel Number (0 ... 15)
        Dim ADCChannelRange As Short '      ADC Range Number (0 ... MAXADCCHANNELRANGE)
        Dim ADCChannelThreshold As Double '        ADC Channel Threshold in user units
        Dim UserLevelOf0 As Double  '      ADC Channel Level in volts of code 0.
        Dim UserUnit As String
        Dim UnitsPerVolt As Double
        Dim CodeOf0 As Short
        Dim VoltsPerCode As Double
        Dim UnitsPerCode As Double
        Dim UserLevelMin As Double
        Dim UserLevelMax As Double
        Dim ADCThresholdCode As Short
        Dim ChartColor As Color
    End Structure
End Class
