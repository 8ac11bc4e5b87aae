' Fills the ring buffers that the DAQ pipes read, using data from a serial device. DAQSerial_Init
' pins two sample arrays and two one-element position holders and publishes their addresses
' through L1450XP, so it must run before anything reads through those addresses. DAQSerial_Open
' resets both positions. After that, each receive event unpacks 9-byte packets into ADCRegDATA at
' the position in RegSyncHolder and then advances it; the pipes loop polls that value as the ADC
' sync position.
Imports System.Runtime.InteropServices

Module mdlDAQSerial
    Public ADCRegDATA(ADCBufSize - 1) As Int16
    Public DACPulseDATA(DACBufSize - 1) As Int16
    Public gchADCRegDATA As GCHandle, gchDACPulseDATA As GCHandle  'handle wich bind DATA array

    ''' <summary>
    ''' Single-element arrays, so each position can be pinned and read or written by address.
    ''' </summary>
    Public RegSyncHolder(0) As Int32 'variables which holds COM synchronisation addresess
    Public gchRegSyncHolder As GCHandle
    Public PulseSyncHolder(0) As Int32
    Public gchPulseSyncHolder As GCHandle

    Public WithEvents COM1 As MSCommLib.MSCommClass

    Private Const COM_PacketBytes As Int32 = 9
    Private COM_ADCPBlock(8) As Byte
    Dim buf As Byte()

    Public Sub DAQSerial_Init()
        L1450XP.ADCUsedSize = ADCBufSize
        gchADCRegDATA = GCHandle.Alloc(ADCRegDATA, GCHandleType.Pinned)
        L1450XP.ADCDataAddr = gchADCRegDATA.AddrOfPinnedObject

        gchRegSyncHolder = GCHandle.Alloc(RegSyncHolder, GCHandleType.Pinned)     'to bind RegSyncHolder varaible
        L1450XP.ADCSyncAddr = gchRegSyncHolder.AddrOfPinnedObject       'Address of Holded varaible

        L1450XP.DACUsedSize = DACBufSize
        gchDACPulseDATA = GCHandle.Alloc(DACPulseDATA, GCHandleType.Pinned)
        L1450XP.DACDataAddr = gchDACPulseDATA.AddrOfPinnedObject

        gchPulseSyncHolder = GCHandle.Alloc(PulseSyncHolder, GCHandleType.Pinned)     'to bind PulseSyncHolder varaible
        L1450XP.DACSyncAddr = gchPulseSyncHolder.AddrOfPinnedObject       'Address of Holded varaible
    End Sub
    ''' <summary>
    ''' Opens port 1 at 115200 baud, 8N1, binary input; OnComm reports a receive once 900 bytes (100
    ''' packets) are waiting. After opening, DTR is raised for 100 ms, pending input is discarded
    ''' and both positions are reset to 0 before DTR drops. Events reach COM1_OnComm only when the
    ''' caller passes COM1 as sp.
    ''' </summary>
    Public Function DAQSerial_Open(ByRef sp As MSCommLib.MSCommClass) As Boolean
        sp = New MSCommLib.MSCommClass
        With sp
            .CommPort = 1
            .InputMode = MSCommLib.InputModeConstants.comInputModeBinary
            .Handshaking = MSCommLib.HandshakeConstants.comNone
            .InBufferSize = 10000
            .InputLen = 900
            .RThreshold = .InputLen
            .RTSEnable = True
            .Settings = "115200,n,8,1"
            .SThreshold = 1
            .PortOpen = True
            If .PortOpen = False Then
                Return False
            Else
                .DTREnable = True
                System.Threading.Thread.Sleep(100)
                buf = .Input
                RegSyncHolder(0) = 0
                PulseSyncHolder(0) = 0
                .DTREnable = False
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Closes the port and clears the caller's reference.
    ''' </summary>
    Public Sub DAQSerial_Close(ByRef sp As MSCommLib.MSCommClass)
        sp.PortOpen = False
        sp = Nothing
    End Sub
    Private Sub COM1_OnComm() Handles COM1.OnComm

        Select Case COM1.CommEvent
            ' Handle each event or error by placing
            ' code below each case statement

            ' Errors
            Case MSCommLib.CommEventConstants.comEventBreak

            Case MSCommLib.CommEventConstants.comEventFrame

            Case MSCommLib.CommEventConstants.comEventOverrun

            Case MSCommLib.CommEventConstants.comEventRxOver

            Case MSCommLib.CommEventConstants.comEventRxParity

            Case MSCommLib.CommEventConstants.comEventTxFull

            Case MSCommLib.CommEventConstants.comEventDCB

                ' Events
            Case MSCommLib.OnCommConstants.comEvCD

            Case MSCommLib.OnCommConstants.comEvCTS

            Case MSCommLib.OnCommConstants.comEvDSR

            Case MSCommLib.OnCommConstants.comEvRing

            Case MSCommLib.OnCommConstants.comEvSend

            Case MSCommLib.OnCommConstants.comEvReceive

                buf = COM1.Input

                Dim BytesWaiting As Int32 = buf.GetUpperBound(0) + 1
                ' 900 bytes give 100 packets, each filling ADCPBlockChannels slots from the
                ' current position.
                Dim COM_FPBlocks As Int32 = CInt(BytesWaiting / COM_PacketBytes)

                Dim RegSyncLocal As Int32 = RegSyncHolder(0)
                Dim i, x As Int32

                For x = 0 To COM_FPBlocks - 1
                    Array.Copy(buf, COM_PacketBytes * x, COM_ADCPBlock, 0, COM_PacketBytes)
                    i = RegSyncLocal + ADCPBlockChannels * x

                    If COM_ADCPBlock(0) <> &HA5 Then
                    End If

                    Dim a, b As Int16
                    b = COM_ADCPBlock(5)
                    a = COM_ADCPBlock(8)

                    ' Each value has 10 bits: the low 8 come from a data byte and the top 2 from a
                    ' bit pair of byte 5 or byte 8. Example: byte 1 = &H34 and byte 5 = &H80 give
                    ' &H234 in slot 4. Slots 6 and 7 hold differences of slots 0 and 1 against
                    ' slot 2.
                    ADCRegDATA(i + 4) = COM_ADCPBlock(1) + ((b And &HC0) << 2)
                    ADCRegDATA(i + 5) = COM_ADCPBlock(2) + ((b And &H30) << 4)
                    ADCRegDATA(i + 2) = COM_ADCPBlock(3) + ((b And &HC) << 6)
                    ADCRegDATA(i + 0) = COM_ADCPBlock(4) + ((b And &H3) << 8)
                    ADCRegDATA(i + 1) = COM_ADCPBlock(6) + ((a And &HC) << 6)
                    ADCRegDATA(i + 3) = COM_ADCPBlock(7) + ((a And &H3) << 8)

                    ADCRegDATA(i + 6) = ADCRegDATA(i + 0) - ADCRegDATA(i + 2)
                    ADCRegDATA(i + 7) = ADCRegDATA(i + 1) - ADCRegDATA(i + 2)
                Next

                ' Builds a two-digit hex dump of the last packet unpacked.
                Dim str As String = "COM_ADCPBlock: "
                Dim ii As Int32
                For ii = COM_ADCPBlock.GetLowerBound(0) To COM_ADCPBlock.GetUpperBound(0)
                    Dim buf0 As String = Format(COM_ADCPBlock(ii), "X")
                    If Len(buf0) = 1 Then buf0 = "0" & buf0
                    str = str + " " + buf0
                Next

                ' The position is published only after every slot of this event is written, and
                ' wraps to 0 once it would reach ADCBufSize.
                If RegSyncLocal + ADCPBlockChannels * COM_FPBlocks >= ADCBufSize Then
                    RegSyncHolder(0) = 0
                Else
                    RegSyncHolder(0) = RegSyncLocal + ADCPBlockChannels * COM_FPBlocks
                End If

            Case MSCommLib.OnCommConstants.comEvEOF

            Case MSCommLib.CommEventConstants.comEventCDTO

            Case MSCommLib.CommEventConstants.comEventCTSTO

            Case MSCommLib.CommEventConstants.comEventDSRTO

        End Select
    End Sub

End Module
