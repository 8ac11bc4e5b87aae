' Stand-in for the MSComm ActiveX control (MSCommLib.MSCommClass) that mdlDAQSerial.vb uses. It
' keeps only the members that module calls and hands the port on to System.IO.Ports.SerialPort.
Imports System.IO.Ports

Namespace Global.MSCommLib

    Public Enum InputModeConstants
        comInputModeText = 0
        comInputModeBinary = 1
    End Enum

    Public Enum HandshakeConstants
        comNone = 0
    End Enum

    Public Enum OnCommConstants
        comEvSend = 1
        comEvReceive = 2
        comEvCTS = 3
        comEvDSR = 4
        comEvCD = 5
        comEvRing = 6
        comEvEOF = 7
    End Enum

    Public Enum CommEventConstants
        comEventBreak = 1001
        comEventCTSTO = 1002
        comEventDSRTO = 1003
        comEventFrame = 1004
        comEventOverrun = 1006
        comEventCDTO = 1007
        comEventRxOver = 1008
        comEventRxParity = 1009
        comEventTxFull = 1010
        comEventDCB = 1011
    End Enum

    Public Class MSCommClass
        Private WithEvents Port As New SerialPort
        Private mInputLen As Integer = 0

        ''' <summary>
        ''' Raised with CommEvent set, on the port's own thread.
        ''' </summary>
        Public Event OnComm()
        Public CommEvent As Short
        Public InputMode As InputModeConstants = InputModeConstants.comInputModeText
        ''' <summary>
        ''' Kept for the callers; SerialPort has no threshold for the send event.
        ''' </summary>
        Public SThreshold As Integer

        Public WriteOnly Property CommPort() As Short
            Set(ByVal Value As Short)
                Port.PortName = "COM" & Value
            End Set
        End Property

        ''' <summary>
        ''' "baud,parity,data bits,stop bits", e.g. "115200,n,8,1".
        ''' </summary>
        Public WriteOnly Property Settings() As String
            Set(ByVal Value As String)
                Dim f() As String = Split(Value, ",")
                Port.BaudRate = CInt(f(0))
                Select Case LCase(f(1))
                    Case "e" : Port.Parity = Parity.Even
                    Case "o" : Port.Parity = Parity.Odd
                    Case "m" : Port.Parity = Parity.Mark
                    Case "s" : Port.Parity = Parity.Space
                    Case Else : Port.Parity = Parity.None
                End Select
                Port.DataBits = CInt(f(2))
                Port.StopBits = CType(CInt(Val(f(3))), StopBits)
            End Set
        End Property

        Public WriteOnly Property Handshaking() As HandshakeConstants
            Set(ByVal Value As HandshakeConstants)
                Port.Handshake = CType(Value, Handshake)
            End Set
        End Property

        Public WriteOnly Property InBufferSize() As Integer
            Set(ByVal Value As Integer)
                Port.ReadBufferSize = Value
            End Set
        End Property

        ''' <summary>
        ''' Bytes that one read of Input takes at most; 0 takes all that is waiting.
        ''' </summary>
        Public Property InputLen() As Integer
            Get
                Return mInputLen
            End Get
            Set(ByVal Value As Integer)
                mInputLen = Value
            End Set
        End Property

        ''' <summary>
        ''' Bytes waiting that raise OnComm with comEvReceive.
        ''' </summary>
        Public WriteOnly Property RThreshold() As Integer
            Set(ByVal Value As Integer)
                ' Because of Math.Max a threshold of 0 still raises comEvReceive, once for each
                ' byte received. MSComm treats RThreshold 0 as turning the receive event off.
                Port.ReceivedBytesThreshold = Math.Max(1, Value)
            End Set
        End Property

        Public WriteOnly Property RTSEnable() As Boolean
            Set(ByVal Value As Boolean)
                Port.RtsEnable = Value
            End Set
        End Property

        Public WriteOnly Property DTREnable() As Boolean
            Set(ByVal Value As Boolean)
                Port.DtrEnable = Value
            End Set
        End Property

        Public Property PortOpen() As Boolean
            Get
                Return Port.IsOpen
            End Get
            Set(ByVal Value As Boolean)
                If Value And Not Port.IsOpen Then Port.Open()
                If Not Value And Port.IsOpen Then Port.Close()
            End Set
        End Property

        ''' <summary>
        ''' Takes the bytes waiting, at most InputLen of them: a Byte array in binary mode, a String
        ''' in text mode.
        ''' </summary>
        Public ReadOnly Property Input() As Object
            Get
                Dim n As Integer = Port.BytesToRead
                If mInputLen > 0 AndAlso n > mInputLen Then n = mInputLen
                Dim buf(n - 1) As Byte
                If n > 0 Then n = Port.Read(buf, 0, n)
                If n < buf.Length Then ReDim Preserve buf(n - 1)
                If InputMode = InputModeConstants.comInputModeBinary Then Return buf
                Return System.Text.Encoding.Default.GetString(buf)
            End Get
        End Property

        Private Sub Port_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles Port.DataReceived
            CommEvent = CShort(IIf(e.EventType = SerialData.Eof, OnCommConstants.comEvEOF, OnCommConstants.comEvReceive))
            RaiseEvent OnComm()
        End Sub

        Private Sub Port_PinChanged(ByVal sender As Object, ByVal e As SerialPinChangedEventArgs) Handles Port.PinChanged
            Select Case e.EventType
                Case SerialPinChange.CtsChanged : CommEvent = OnCommConstants.comEvCTS
                Case SerialPinChange.DsrChanged : CommEvent = OnCommConstants.comEvDSR
                Case SerialPinChange.CDChanged : CommEvent = OnCommConstants.comEvCD
                Case SerialPinChange.Ring : CommEvent = OnCommConstants.comEvRing
                Case Else : CommEvent = CommEventConstants.comEventBreak
            End Select
            RaiseEvent OnComm()
        End Sub

        Private Sub Port_ErrorReceived(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs) Handles Port.ErrorReceived
            Select Case e.EventType
                Case SerialError.Frame : CommEvent = CommEventConstants.comEventFrame
                Case SerialError.Overrun : CommEvent = CommEventConstants.comEventOverrun
                Case SerialError.RXOver : CommEvent = CommEventConstants.comEventRxOver
                Case SerialError.RXParity : CommEvent = CommEventConstants.comEventRxParity
                Case Else : CommEvent = CommEventConstants.comEventTxFull
            End Select
            RaiseEvent OnComm()
        End Sub
    End Class

End Namespace
