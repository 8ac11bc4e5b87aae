''' <summary>
''' Implements the program's licence check: it produces a machine-bound serial number, then reads,
''' validates and stores licence keys and tracks how much trial time is left. Keys and the serial
''' are hex strings that carry a trailing checksum and are scrambled by the self-inverse
''' Fun_EncHexString, once with &amp;H55 and, when stored in settings, again with &amp;HAA.
''' HDC_Verify parses the stored key once and caches the result in module fields (KeyData,
''' FirstDate, EndDate, MaxMinutes, VerifiedAt, EnabledMinutes). Each later call only subtracts the
''' minutes that have passed and saves the remaining count. Counters and the first-use date are
''' saved twice, in the VB settings store and in a Windows profile section, each as a constant minus
''' the value, and the most restrictive copy wins on load.
''' </summary>
Module mHDC

Private Const DefSerKey As String = "5C33008D220FF00004"
Private Const EncConst As Integer = &H346BE1
Public Const TimeCheckText As String = "Thank you for using this program!" & vbCrLf & _
                    vbCrLf & "To obtain registered version write to:" & vbCrLf & _
                    vbCrLf & "Email: orders@vendor.example"

Private FirstDate, EndDate, MaxMinutes As Integer
Private VerifiedAt As Date

Private EnabledMinutes As Integer

Private Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Integer

Private Structure typeKeyData
    Public MaxDays As Byte
    Public KeyDate As Integer
    Public KeyWord() As Byte
End Structure

Private Enum typeSK
    skNotValid = -1
    skKeyWord = 0
    skDateFree = 1
    skDateFixed = 2
End Enum

Private KeyData As typeKeyData

Private Const VerAlgNum As Byte = 1
Private Const DefWordBytes As Byte = 4
Private DefWord(DefWordBytes - 1) As Byte
Private Const sLen As Integer = 256
<VBFixedString(sLen)> Private sBuf As String

Private Declare Sub GetSystemInfo Lib "kernel32" (ByRef lpSystemInfo As SYSTEM_INFO)
Private Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS)
Private Structure MEMORYSTATUS
    Public dwLength As Integer
    Public dwMemoryLoad As Integer
    Public dwTotalPhys As Integer
    Public dwAvailPhys As Integer
    Public dwTotalPageFile As Integer
    Public dwAvailPageFile As Integer
    Public dwTotalVirtual As Integer
    Public dwAvailVirtual As Integer
End Structure
Private Structure SYSTEM_INFO
    Public dwOemID As Integer
    Public dwPageSize As Integer
    Public lpMinimumApplicationAddress As Integer
    Public lpMaximumApplicationAddress As Integer
    Public dwActiveProcessorMask As Integer
    Public dwNumberOfProcessors As Integer
    Public dwProcessorType As Integer
    Public dwAllocationGranularity As Integer
    Public dwProcessorLevelRevision As Integer
End Structure

''' <summary>
''' Statics keep the parsed key across calls, so the stored key is read again only on the first call
''' or when ResetStarted is True. A keyword key passes when it matches this machine's hardware word.
''' A date key passes while minutes remain and Now lies in [FirstDate, EndDate). Example: MaxDays 30
''' gives MaxMinutes 43200.
''' </summary>
Public Function HDC_Verify(Optional ByRef ResetStarted As Boolean = False) As Boolean
    Static skStat As typeSK
    Static EnabledDays As Integer
    Static VerifiedEnded As Boolean
    Dim KeyOK As Boolean

    KeyOK = False

    If ResetStarted Then VerifiedEnded = False

    If VerifiedEnded = False Then
        Dim SK As String
        SK = HDC_GetKeyString(DefSerKey)
        ' SK holds the settings-layer-decoded key, and this call removes the remaining &H55 layer
        ' before parsing.
        skStat = HDC_ParseKeyString(Fun_EncHexString(SK, &H55), KeyData)

        If skStat = typeSK.skNotValid Then
            HDC_Verify = False
            Exit Function
        ElseIf (skStat = typeSK.skDateFree) Or (skStat = typeSK.skDateFixed) Then
            MaxMinutes = KeyData.MaxDays * 24 * 60
            If skStat = typeSK.skDateFree Then
                ' load date only for free key
                HDC_LoadFirstDate()
                ' put current date if no FirstDate stored or
                ' FirstDate is happened to appear in future
                If (FirstDate = 0) Or (FirstDate > CLng(Today.ToOADate())) Then
                    FirstDate = CLng(Today.ToOADate())
                    HDC_SaveFirstDate()
                End If
            Else ' registered key
                FirstDate = KeyData.KeyDate
            End If
            EndDate = FirstDate + KeyData.MaxDays
            HDC_LoadEnabledMinutes(EndDate)
        ElseIf skStat = typeSK.skKeyWord Then
        Else
            HDC_Verify = False
            Exit Function
        End If
        VerifiedAt = Now
        VerifiedEnded = True
    End If

    Select Case skStat
        Case typeSK.skNotValid
        Case typeSK.skKeyWord
            KeyOK = HDC_KeyWordFitsDefWord(KeyData.KeyWord)
        Case typeSK.skDateFree, typeSK.skDateFixed
            ' EnabledDays holds minutes elapsed since the last check, not days. A negative gap
            ' from a clock set back is counted as zero.
            EnabledDays = DateDiff(DateInterval.Minute, VerifiedAt, Now)
            If EnabledDays < 0 Then EnabledDays = 0
            EnabledMinutes = EnabledMinutes - EnabledDays
            VerifiedAt = Now
            HDC_SaveEnabledMinutes()
            ' When minutes are used up, KeyOK stays False.
            If EnabledMinutes > 0 Then
            ' to prevent changing 'Windows system date back'
                If (VerifiedAt < Date.FromOADate(FirstDate)) Or (Date.FromOADate(EndDate) <= VerifiedAt) Then
                    HDC_Verify = False
                    Exit Function
                Else
                    KeyOK = True
                End If
            End If
    End Select

    HDC_Verify = KeyOK
End Function

Public Sub HDC_Save()
    HDC_SaveEnabledMinutes()
End Sub

''' <summary>
''' Takes a user-entered serial that still has its &amp;H55 layer. Date-free keys are refused here.
''' A fixed-date key must be dated later than the current key, and today must fall inside its
''' validity window; it then resets the remaining minutes to the key's full period. A keyword key
''' must match this machine. On success the key is stored and HDC_Verify is forced to re-read it.
''' </summary>
Public Function HDC_UpdateKey(ByRef NewKeyC1 As String) As Boolean
    Dim TryKeyData As typeKeyData
    Dim TryskStat As typeSK

    HDC_UpdateKey = False
    If Fun_VerifyHexString(NewKeyC1) = False Then Exit Function
    TryskStat = HDC_ParseKeyString(Fun_EncHexString(NewKeyC1, &H55), TryKeyData)
    If (TryskStat = typeSK.skNotValid) Or (TryskStat = typeSK.skDateFree) Then Exit Function
    If TryskStat = typeSK.skDateFixed Then
        If (TryKeyData.KeyDate <= KeyData.KeyDate) Or (Today < Date.FromOADate(TryKeyData.KeyDate)) Or _
           (Date.FromOADate(TryKeyData.KeyDate + TryKeyData.MaxDays) <= Today) Then
            Exit Function
        Else
            EnabledMinutes = TryKeyData.MaxDays * 24 * 60
            HDC_SaveEnabledMinutes()
        End If
    End If
    If (TryskStat <> typeSK.skKeyWord) OrElse HDC_KeyWordFitsDefWord(TryKeyData.KeyWord) Then
        HDC_SaveKeyString(NewKeyC1)
        HDC_UpdateKey = HDC_Verify(True)
    End If
End Function

''' <summary>
''' Returns the key with the settings layer (&amp;HAA) removed. When the stored value is missing or
''' does not decode into a parseable key, it returns DefSerKeyC1.
''' </summary>
Private Function HDC_GetKeyString(ByRef DefSerKeyC1 As String)
    Dim SerKey As String
    HDC_GetKeyString = DefSerKeyC1
    SerKey = GetSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "Motion Monitor", "MotionData", Fun_EncHexString(DefSerKeyC1, &HAA))
    If HDC_VerifyKeyString(SerKey, 2) Then
        HDC_GetKeyString = Fun_EncHexString(SerKey, &HAA)
    End If
End Function

Private Function HDC_SaveKeyString(ByRef SerKeyC1 As String)
    SaveSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "Motion Monitor", "MotionData", Fun_EncHexString(SerKeyC1, &HAA))
End Function

''' <summary>
''' SKlevel gives how many scramble layers SKL still has: 0 none, 1 the &amp;H55 layer, 2 both the
''' &amp;HAA and &amp;H55 layers. Each layer is removed in turn, and the result is valid when it
''' parses as any key kind.
''' </summary>
Public Function HDC_VerifyKeyString(ByRef SKL As String, ByRef SKlevel As Short) As Boolean
    Dim inS As String
    Dim midS As String
    Dim KeyData As typeKeyData

    HDC_VerifyKeyString = False
    If SKlevel = 0 Then
        inS = SKL
    Else
        If SKlevel = 1 Then
            midS = SKL
        Else
            If Fun_VerifyHexString(SKL) = False Then Exit Function
            midS = Fun_EncHexString(SKL, &HAA)
        End If
        If Fun_VerifyHexString(midS) = False Then Exit Function
        inS = Fun_EncHexString(midS, &H55)
    End If
    If HDC_ParseKeyString(inS, KeyData) <> typeSK.skNotValid Then
        HDC_VerifyKeyString = True
    End If
End Function

''' <summary>
''' Remaining minutes are the smallest of three values: the time left until EndDate (or MaxMinutes
''' if that date has passed) and the two stored counters. Example: 14400 minutes to EndDate and a
''' stored count of 5000 give 5000. Missing stored values default to MaxMinutes.
''' </summary>
Private Sub HDC_LoadEnabledMinutes(ByRef EndDate As Integer)
    Dim minEnabledMinutes As Integer
    EnabledMinutes = DateDiff(DateInterval.Minute, Now, Date.FromOADate(EndDate))
    If EnabledMinutes < 0 Then
        EnabledMinutes = MaxMinutes
    End If

    minEnabledMinutes = EncConst - CInt(Val(GetSetting("Microsoft Visual Basic AddIns", "Source", Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 1), CStr(EncConst - MaxMinutes))))
    If EnabledMinutes > minEnabledMinutes Then EnabledMinutes = minEnabledMinutes

    minEnabledMinutes = &H68D7C2 - CInt(Val(GetINIString("WinPosition", "Left" & Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 2), CStr(&H68D7C2 - MaxMinutes))))
    If EnabledMinutes > minEnabledMinutes Then EnabledMinutes = minEnabledMinutes
End Sub

Private Sub HDC_SaveEnabledMinutes()
    SaveSetting("Microsoft Visual Basic AddIns", "Source", Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 1), CStr(EncConst - EnabledMinutes))
    WriteINIString("WinPosition", "Left" & Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 2), CStr(&H68D7C2 - EnabledMinutes))
End Sub

''' <summary>
''' Takes the later of the two stored first-use dates. When both are missing, the offsets cancel and
''' FirstDate becomes 0, which HDC_Verify replaces with today.
''' </summary>
Private Sub HDC_LoadFirstDate()
    Dim minFirstDate As Integer
    FirstDate = EncConst - CInt(Val(GetSetting("Microsoft Visual Basic AddIns", "Destination", Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 1), CStr(EncConst))))
    minFirstDate = &H68D7C2 - CInt(Val(GetINIString("WinPosition", "Right" & Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 2), CStr(&H68D7C2))))
    If FirstDate < minFirstDate Then FirstDate = minFirstDate
End Sub

Private Sub HDC_SaveFirstDate()
    SaveSetting("Microsoft Visual Basic AddIns", "Destination", Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 1), CStr(EncConst - FirstDate))
    WriteINIString("WinPosition", "Right" & Fun_EncodeStrLossy(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, 2), CStr(&H68D7C2 - FirstDate))
End Sub

''' <summary>
''' Maps each character to one decimal digit, (character code + encPar) mod 10. Example: "A" (65)
''' with encPar 1 gives "6". Different names can therefore produce the same key text.
''' </summary>
Private Function Fun_EncodeStrLossy(ByVal sIn As String, ByVal encPar As Short) As String
    Dim i, sLen As Integer
    Const mapA As Short = Asc("0")
    sLen = Len(sIn)

    Fun_EncodeStrLossy = ""
    For i = 1 To sLen
        Fun_EncodeStrLossy = Fun_EncodeStrLossy + Chr(((Asc(Mid(sIn, i, 1)) + encPar) Mod 10) + mapA)
    Next i
End Function


''' <summary>
''' Reads from the Windows profile through GetProfileString into the shared 256-character buffer,
''' keeping only the returned length. Any error returns DefaultValue.
''' </summary>
Private Function GetINIString(Section As String, KeyName As String, DefaultValue As String) As String
    On Error GoTo GetGlobINIf
    Dim retLen As Integer
    Dim Szs, Szk, Szdef As String
    ' The API takes null-terminated strings, so a terminator is appended to each argument.
    Szs = Trim(Section) & vbNullChar
    Szk = Trim(KeyName) & vbNullChar
    Szdef = Trim(DefaultValue) & vbNullChar
    retLen = GetProfileString(Szs, Szk, Szdef, sBuf, sLen)
    GetINIString = Left(sBuf, retLen)
    Exit Function
GetGlobINIf:
    GetINIString = DefaultValue
End Function

''' <summary>
''' Errors are ignored, so a failed write leaves the previous profile value in place.
''' </summary>
Private Sub WriteINIString(Section As String, KeyName As String, WriteString As String)
    On Error Resume Next
    Dim Szs, Szk, WrStr As String
    Szs = Trim(Section) & vbNullChar
    Szk = Trim(KeyName) & vbNullChar
    WrStr = Trim(WriteString) & vbNullChar
    WriteProfileString(Szs, Szk, WrStr)
End Sub

Public Sub get_def()
    Dim x As Boolean
    MsgBox(HDC_Verify(x))
End Sub
''' <summary>
''' Serial layout before scrambling, in hex: the algorithm number, the word length (4), the four
''' hardware bytes and a checksum of that text. Example: 2 + 2 + 8 = 12 characters, plus 2 for the
''' checksum, gives 14.
''' </summary>
Public Function HDC_GetSerialNumber() As String
    Dim HDefWD As String

    HDC_GetDefinition(DefWord)
    HDefWD = Fun_ByteToHexString(VerAlgNum) & Fun_ByteToHexString(DefWordBytes) & Fun_BArrayToHexString(DefWord)
    HDC_GetSerialNumber = Fun_EncHexString(HDefWD & Fun_ByteToHexString(Fun_CheckSum(HDefWD)), &H55)
End Function

''' <summary>
''' Builds a hardware word from a fixed number, the assembly name, processor revision, processor
''' count and total physical memory. A change in any of these changes the serial and breaks keyword
''' keys.
''' </summary>
Private Sub HDC_GetDefinition(ByRef DefBody() As Byte)
    Dim MemStatus As MEMORYSTATUS
    Dim SysInfo As SYSTEM_INFO
    Dim i As Integer

    GetSystemInfo(SysInfo)
    GlobalMemoryStatus(MemStatus)

    ' The bytes are zeroed first because Fun_SmearString adds to the existing contents.
    For i = 0 To UBound(DefBody)
        DefBody(i) = 0
    Next

    Fun_SmearString(DefBody, CStr(10306467))
    Fun_SmearString(DefBody, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name)
    Fun_SmearString(DefBody, CStr(SysInfo.dwProcessorLevelRevision))
    Fun_SmearString(DefBody, CStr(SysInfo.dwNumberOfProcessors))
    Fun_SmearString(DefBody, CStr(MemStatus.dwTotalPhys))
End Sub

''' <summary>
''' Layout after the checksum is verified: length byte N, N keyword bytes, MaxDays, date high byte,
''' date low byte, checksum. The length test is therefore (N+4)*2 hex characters after the first
''' byte; example N=4 gives 16. Any runtime error leaves skNotValid.
''' </summary>
Private Function HDC_ParseKeyString(ByVal sKey As String, ByRef KeyData As typeKeyData) As typeSK
    On Error GoTo wrongSerKey
    Dim j As Short
    Dim keyLen As Byte
    Dim dayh, dayl As Integer
    HDC_ParseKeyString = typeSK.skNotValid

    If Fun_VerifyCheckSum(sKey) = False Then Exit Function

    keyLen = Fun_HexStringToByte(sKey)
    sKey = Mid(sKey, 3)
    If Len(sKey) <> (keyLen + 1 + 2 + 1) * 2 Then Exit Function

    ReDim KeyData.KeyWord(keyLen - 1)
    For j = 0 To keyLen - 1
        KeyData.KeyWord(j) = Fun_HexStringToByte(sKey)
        sKey = Mid(sKey, 3)
    Next
    KeyData.MaxDays = Fun_HexStringToByte(sKey)
    sKey = Mid(sKey, 3)
    dayh = Fun_HexStringToByte(sKey)
    sKey = Mid(sKey, 3)
    ' KeyDate = high*256 + low, an OLE day number.
    dayl = dayh * sLen + Fun_HexStringToByte(sKey)
    sKey = Mid(sKey, 3)
    KeyData.KeyDate = dayl

    ' MaxDays 0 means a machine-bound keyword key. Otherwise KeyDate 0 means a trial that starts
    ' at first use, and a nonzero KeyDate means a fixed start date.
    If KeyData.MaxDays = 0 Then
        HDC_ParseKeyString = typeSK.skKeyWord
    ElseIf KeyData.KeyDate = 0 Then
        HDC_ParseKeyString = typeSK.skDateFree
    Else
        HDC_ParseKeyString = typeSK.skDateFixed
    End If
    Exit Function
wrongSerKey:
End Function

''' <summary>
''' Each key byte must be the complement of the hardware byte, so each pair sums to 255. Example:
''' hardware 3A needs key C5. A sum above 255 overflows the Byte, and a too-short key raises an
''' index error; both end in the handler and return False.
''' </summary>
Private Function HDC_KeyWordFitsDefWord(ByRef KeyWord() As Byte) As Boolean
    On Error GoTo ifwrongSerial
    Dim wrIdx As Short
    Dim ns As Byte
    HDC_KeyWordFitsDefWord = False

    HDC_GetDefinition(DefWord)
    For wrIdx = 0 To UBound(DefWord)
        ns = KeyWord(wrIdx) + DefWord(wrIdx)
        If ns <> 255 Then
            Exit Function
        End If
    Next
    HDC_KeyWordFitsDefWord = True

    Exit Function
ifwrongSerial:
End Function

''' <summary>
''' Reverses the order of bytes at even positions in the first half with their mirrors, and XORs
''' bytes at odd positions in the first half. The two operations never touch the same byte, so
''' applying the function twice restores the input.
''' </summary>
Public Function Fun_EncHexString(ByRef inS As String, ByRef XORCode As Byte) As String
    Dim i As Short
    Dim buf As Byte
    Dim outBuf() As Byte

    outBuf = Fun_HexStringToBArray(inS)
    For i = 0 To (UBound(outBuf) + 1) \ 2 - 1
        If (i Mod 2) = 0 Then
            buf = outBuf(i)
            outBuf(i) = outBuf(UBound(outBuf) - i)
            outBuf(UBound(outBuf) - i) = buf
        Else
            outBuf(i) = outBuf(i) Xor XORCode
        End If
    Next i

    Fun_EncHexString = Fun_BArrayToHexString(outBuf)
End Function

''' <summary>
''' Sums character codes mod 256. Example: "0104" gives 48+49+48+52 = 197, which is C5.
''' </summary>
Public Function Fun_CheckSum(ByRef s As String) As Byte
    Dim i As Short
    Dim s_cs As Byte

    For i = 1 To Len(s)
        s_cs = (s_cs + (Asc(Mid(s, i, 1)) Mod sLen)) Mod sLen
    Next i

    Fun_CheckSum = s_cs
End Function

''' <summary>
''' Needs valid even-length hex longer than two characters, whose last two characters equal the
''' checksum of the rest.
''' </summary>
Public Function Fun_VerifyCheckSum(ByVal s As String) As Boolean
    Dim s_cs As Byte
    Dim scs_i As Integer
    Dim scs_str As String
    Fun_VerifyCheckSum = False

    If Fun_VerifyHexString(s) = False Then Exit Function
    scs_i = Len(s)

    If scs_i <= 2 Then Exit Function
    s_cs = Fun_CheckSum(Left(s, scs_i - 2))
    scs_str = Right(s, 2)

    If s_cs = Fun_HexStringToByte(scs_str) Then
        Fun_VerifyCheckSum = True
    End If
End Function

''' <summary>
''' Accepts an even number of hex digits in either case. An empty string passes.
''' </summary>
Public Function Fun_VerifyHexString(ByRef s As String) As Boolean
    Dim i As Short
    Dim l As Integer
    Fun_VerifyHexString = False
    l = Len(s)
    If (l Mod 2) = 1 Then Exit Function

    For i = 1 To l
        If (InStr(1, "0123456789ABCDEF", Mid(s, i, 1), vbTextCompare) < 1) Then
            Exit Function
        End If
    Next i

    Fun_VerifyHexString = True
End Function

''' <summary>
''' Adds character codes cyclically into target, wrapping modulo 256. Example: a 4-byte target
''' receives characters 1 and 5 in byte 0.
''' </summary>
Private Sub Fun_SmearString(ByRef target() As Byte, ByVal s As String)
    Dim i As Short
    Dim tgtLen As Short

    tgtLen = UBound(target) + 1
    i = 0
    Do While Len(s) <> 0
        target(i) = (target(i) + Asc(s)) Mod sLen
        s = Mid(s, 2)
        i = (i + 1) Mod tgtLen
    Loop
End Sub

Private Function Fun_BArrayToHexString(ByRef BArray() As Byte) As String
    Dim i As Short

    For i = 0 To UBound(BArray)
        Fun_BArrayToHexString = Fun_BArrayToHexString & Fun_ByteToHexString(BArray(i))
    Next i
End Function

Private Function Fun_HexStringToBArray(ByVal s As String) As Byte()
    Dim j As Short
    Dim outBuf() As Byte

    j = 0
    Do While Len(s) <> 0
        ReDim Preserve outBuf(j)
        outBuf(j) = Fun_HexStringToByte(s)
        s = Mid(s, 3)
        j = j + 1
    Loop
    Fun_HexStringToBArray = outBuf
End Function

Public Function Fun_ByteToHexString(ByVal b As Byte) As String
    Fun_ByteToHexString = Mid("0123456789ABCDEF", (b \ 16) + 1, 1) & _
                          Mid("0123456789ABCDEF", (b Mod 16) + 1, 1)
End Function

''' <summary>
''' Reads only the first two characters. Non-hex or missing characters count as 0.
''' </summary>
Public Function Fun_HexStringToByte(ByRef s As String) As Byte
    Dim num1, num2 As Short

    num1 = InStr(1, "0123456789ABCDEF", Left(s, 1), vbTextCompare) - 1
    If num1 < 0 Then num1 = 0
    num2 = InStr(1, "0123456789ABCDEF", Mid(s, 2, 1), vbTextCompare) - 1
    If num2 < 0 Then num2 = 0

    Fun_HexStringToByte = (num1 * 16 + num2) Mod sLen
End Function

End Module
