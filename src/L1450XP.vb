Imports System.Runtime.InteropServices

''' <summary>
''' Declarations for the LCompXP driver. Every structure is sequential with Pack 1, so field order,
''' types and array sizes must match the driver's layout exactly. Reordering or resizing a field
''' shifts every byte after it.
''' </summary>
Public Module L1450XP
    '////// Structures for API functions ///////////////////////////                               

    '////////   Slot parameters   //////////
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Structure SLOT_PAR 'Slot

        ''' <summary>
        ''' Filled by API_GetSlotParam. It holds twenty Int32 fields, 80 bytes in all.
        ''' </summary>
        Public Base As Int32
        Public BaseL As Int32
        Public Base1 As Int32
        Public BaseL1 As Int32

        Public Mem As Int32
        Public MemL As Int32
        Public Mem1 As Int32
        Public MemL1 As Int32

        Public Irq As Int32

        Public BoardType As Int32
        Public DSPType As Int32
        Public Dma As Int32
        Public DmaDac As Int32

        Public DTA_REG As Int32 ' DATA REGISTER              LDEV+3
        Public IDMA_REG As Int32 ' INTERRUPT & DMA CHANNEL CONTROL REGISTER LDEV+2
        Public CMD_REG As Int32 ' COMMAND REGISTER            LDEV+5
        Public IRQ_RST As Int32 ' INTERRUPT CLEAR REGISTER         LDEV+6
        Public DTA_ARRAY As Int32 ' DATA BUFFER                LDEV+0
        Public RDY_REG As Int32 ' DATA READY REGISTER           LDEV+6
        Public CFG_REG As Int32 ' CONFIG BYTES               LDEV+7

    End Structure

    ''' <summary>
    ''' With Pack 1 there is no alignment padding, so dRate follows the five Int16 fields directly
    ''' at byte offset 10.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Structure ADC_PAR 'ADC

        Public s_Type As Int16 'ADC type L783-0,1,2,3,4,16 or L791-1,3 or L1450

        ' Parameters for conversion
        Public FIFO As Int16          'Size of internal FIFO ADC buufer (kb)
        Public IRQStep As Int16       'Pages
        Public Pages As Int16         'Pages for buffer division 256 points
        Public AutoInit As Int16      'Autoinitialization

        Public dRate As Double        'ADC sampling frequency
        Public dKadr As Double        'Kadr sampling frequency
        Public dScale As Double       'Scale sampling frequency

        Public Rate As Int16          'Input sampling frequency       Set by driver
        Public Kadr As Int16          'Frame sampling frequency       Set by driver
        Public Scale As Int16         'Scale measurements frequency   Set by driver
        Public FPDelay As Int16       'Delay in input scans           Set by driver

        ' Parameters for synchronous start and stop acquisition
        Public SynchroType As Int16
        Public SynchroSensitivity As Int16
        Public SynchroMode As Int16
        Public AdChannel As Int16
        Public AdPorog As Int16

        '  Input channels' array
        Public NCh As Int16            'Length of input channels' array
        ''' <summary>
        ''' Always 128 elements are marshalled. NCh tells how many of them are used.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> Public Chn() As Int16

        Public IrqEna As Int16 ' flag of software interrupt enable
        Public AdcEna As Int16 ' flag of ADC enable

        ''' <summary>
        ''' The argument is ignored. A structure cannot declare a parameterless constructor, so this
        ''' one exists to size Chn to the 128 elements SizeConst requires. A default ADC_PAR leaves
        ''' Chn as Nothing.
        ''' </summary>
        Public Sub New(ByVal non As Int32)

            ReDim Chn(128 - 1)
        End Sub

    End Structure

    ''' <summary>
    ''' This structure has no arrays, so its default value needs no constructor. dRate sits at byte
    ''' offset 10 and Rate at offset 18.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Structure DAC_PAR 'DAC

        Public s_Type As Int16 'ADC type L783-0,1,2,3,4,16 or L791-1,3 or L1450

        ' Parameters for conversion
        Public FIFO As Int16          'Means DAC 1450 number
        Public IRQStep As Int16       'Pages
        Public Pages As Int16         'Pages for buffer division 256 points
        Public AutoInit As Int16      'Autoinitialization

        Public dRate As Double        'DAC sampling frequency
        Public Rate As Int16          'Input sampling frequency       Set by driver

        Public IrqEna As Int16 ' flag of software interrupt enable
        Public DacEna As Int16 ' flag of DAC enable
        Public DacNumber As Int16 ' number of used DAC

    End Structure

    ' Flash Support
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Structure PLATA_DESCR_1450

        ' 1 Primary information
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=9)> Public SerNum As String
        ''' <summary>
        ''' ByValTStr fields hold at most SizeConst - 1 characters plus a terminator, so BrdName
        ''' keeps 6 characters and SerNum 8.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=7)> Public BrdName As String
        Public Rev As Byte
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=5)> Public DspType As String
        Public IsDacPresent As Byte
        Public IsExtMemPresent As Byte
        Public Quartz As Int32

        ''' <summary>
        ''' With the default Ansi character set each string character takes one byte. The structure
        ''' is 128 bytes: 28 up to and including Quartz, then 12 reserved, 16 ADC, 8 DAC and 64
        ''' custom.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)> Public Reserv1() As Int16 ' Reserved zone 36 


        ' 2 Calibration coefficients - Correct  coefficients
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Public KoefADC() As Int16 ' Address 48-63

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> Public KoefDAC() As Int16 ' Address 64-71

        ' 3 Custom information  - free place
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Public Custom() As Int16 ' Address 80-143

        ''' <summary>
        ''' Sizes all four arrays to their SizeConst lengths. The string fields stay Nothing.
        ''' </summary>
        Public Sub New(ByVal non As Int32)

            ReDim Reserv1(6 - 1)
            ReDim KoefADC(8 - 1)
            ReDim KoefDAC(4 - 1)
            ReDim Custom(32 - 1)

        End Sub

    End Structure

    ''' <summary>
    ''' Byte layout: dRate at offset 8, NCh at 18, Chn at 20, Data at 276 and Mode at 532, for 536
    ''' bytes in all.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> Structure ASYNC_PAR

        Public s_Type As Int16 ' L783, E440, L791 or E140
        Public FIFO As Int16           ' ADC FIFO length     - SET BY DRIVER
        Public IRQStep As Int16        ' data readiness step - SET BY DRIVER
        Public Pages As Int16          ' Buffer size in 256-point pages
        Public dRate As Double         ' ADC frequency   - SET BY DRIVER
        Public Rate As Int16
        Public NCh As Int16            'Length of input channels' array
        '  Input channels' array
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> Public Chn() As Int16
        '  Arrays of input/output data
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> Public Data() As Int16
        ''' <summary>
        ''' Example from the bits below: timed A/D on the 2500 mV range is b1 plus b6, which gives 2
        ''' + 64 = 66.
        ''' </summary>
        Public Mode As Int32           ' Mode
        ' mode is the sum of
        ' b0 - A/D, B/O or D/I transfer flag ( 0 - A/D, 1 - B/O or D/I)
        ' b2,b1 - input range (b2:b1)
        ' 00=10000 mV, 01=2500 mV, 10=625 mV, 11=156 mV
        ' b3 - digit output range
        ' 0=16384 processed codes, 1=65536 processed codes
        ' b4 - operation level - 0=DAC level, 4096 processed codes
        ' b6 - rate - 0=untimed, 1=timed
        ' b7 - PLA on/off - 0=off, 1=on
        ' b8 - L791 PLA level - 0=16 bit, 1=32 bit
        ' b9 - E440/L780S channel switch operation method (normal, extended, etc)
        ' 0=reserved, 1 - AdChn[] contains delay

        Public Sub New(ByVal non As Int32)

            ReDim Chn(128 - 1)
            ' Both arrays need exactly 128 elements to match SizeConst.
            ReDim Data(128 - 1)

        End Sub

    End Structure

    ' Response 1.1 
    Public L1450Device As IntPtr
    ' L1450 Asynchronous parameters
    Public slPar As SLOT_PAR
    ''' <summary>
    ''' These shared copies are built with the constructors that size their arrays. DAC_PAR has no
    ''' arrays, so its default value serves.
    ''' </summary>
    Public ADCPar As ADC_PAR = New ADC_PAR(0)
    Public DACPar As DAC_PAR
    Public ASyncPar As ASYNC_PAR = New ASYNC_PAR(0)
    Public pd1450 As PLATA_DESCR_1450 = New PLATA_DESCR_1450(0)


    ''' <summary>
    ''' These match the ByRef size and address outputs of the API_SetParametersStream declarations.
    ''' </summary>
    Public ADCUsedSize As Int32
    Public ADCDataAddr As IntPtr
    Public ADCSyncAddr As IntPtr
    Public DACUsedSize As Int32
    Public DACDataAddr As IntPtr
    Public DACSyncAddr As IntPtr

    '//////// Coefficients names /////////////////////////////////

    Public Const L_SCALE_L1450 As Short = -29440
    Public Const L_ZERO_L1450 As Short = -29436
    Public Const L_CORRECTION_ENABLE_L1450 As Short = -29344


    '/// Subroutines for accurate access //////////////////////////////////
    '//////////////////////////////////////////////////////
    '///  Device manage functions library   
    <DllImport("LCompXP.dll", CallingConvention:=CallingConvention.Cdecl)> Public Function CreateInstance(ByVal Slot As Int32) As IntPtr
    End Function
    ''' <summary>
    ''' Only CreateInstance is declared Cdecl, and the others use the default platform convention.
    ''' Each declaration must keep the convention its export uses.
    ''' </summary>
    <DllImport("LCompXP.dll")> Public Function API_QueryInterface(ByVal LDevPtr As IntPtr, ByRef iid As String, ByRef ppv As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll", EntryPoint:="API_AddRef")> Public Function API_AddRef(ByVal LDevPtr As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_Release(ByVal LDevPtr As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_OpenLDevice(ByVal QueriedInst As IntPtr) As IntPtr
    End Function
    <DllImport("LCompXP.dll")> Public Function API_CloseLDevice(ByVal QueriedInst As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_SendCommand(ByVal QueriedInst As IntPtr, ByVal Cmd As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_PlataTest(ByVal QueriedInst As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_GetSlotParam(ByVal QueriedInst As IntPtr, ByRef slPar As SLOT_PAR) As Int32
    End Function
    ''' <summary>
    ''' Returns IntPtr.Zero when CreateInstance yields no instance or the query returns nonzero.
    ''' Otherwise it returns the pointer produced by the query.
    ''' </summary>
    Public Function Get_L1450Device(ByVal Slot As Int32) As IntPtr

        Dim result As Int32
        Dim tmpDevPtr As IntPtr

        tmpDevPtr = L1450XP.CreateInstance(Slot)

        If tmpDevPtr.Equals(IntPtr.Zero) Then Return IntPtr.Zero

        ' The function name is the implicit return variable, so the queried pointer is written
        ' straight into the result.
        result = L1450XP.API_QueryInterface(tmpDevPtr, "", Get_L1450Device)

        If result <> 0 Then L1450XP.API_Release(tmpDevPtr) : Return IntPtr.Zero

        ' The temporary instance is released once the query has produced the returned pointer.
        L1450XP.API_Release(tmpDevPtr)

    End Function

    '//////////////////////////////////////////////////////
    '///   Set parameters
    <DllImport("LCompXP.dll", EntryPoint:="API_SetParametersStream")> Public Function API_SetParametersStreamADC(ByVal QueriedInst As IntPtr, ByRef sp As ADC_PAR, ByRef ADCUsedSize As Int32, ByRef ADCDataAddr As IntPtr, ByRef ADCSyncAddr As IntPtr, ByVal StreamId As Int32) As Int32
    End Function
    ''' <summary>
    ''' This uses the same native entry point as the ADC declaration, typed for DAC_PAR. StreamId
    ''' selects the stream it applies to.
    ''' </summary>
    <DllImport("LCompXP.dll", EntryPoint:="API_SetParametersStream")> Public Function API_SetParametersStreamDAC(ByVal QueriedInst As IntPtr, ByRef sp As DAC_PAR, ByRef ADCUsedSize As Int32, ByRef ADCDataAddr As IntPtr, ByRef ADCSyncAddr As IntPtr, ByVal StreamId As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_RequestBufferStream(ByVal QueriedInst As IntPtr, ByRef Size As Int32, ByVal StreamId As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll", EntryPoint:="API_FillDAQparameters")> Public Function API_FillADCparameters(ByVal QueriedInst As IntPtr, ByRef sp As ADC_PAR) As Int32
    End Function
    ''' <summary>
    ''' One native function has two declarations here, so each structure type can be passed by
    ''' reference.
    ''' </summary>
    <DllImport("LCompXP.dll", EntryPoint:="API_FillDAQparameters")> Public Function API_FillDACparameters(ByVal QueriedInst As IntPtr, ByRef sp As DAC_PAR) As Int32
    End Function

    <DllImport("LCompXP.dll")> Public Function API_InitStartLDevice(ByVal QueriedInst As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_StartLDevice(ByVal QueriedInst As IntPtr) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_StopLDevice(ByVal QueriedInst As IntPtr) As Int32
    End Function


    ' Subroutine for Slot program 
    <DllImport("LCompXP.dll")> Public Function API_LoadBios(ByVal QueriedInst As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal FileName As String) As Int32
    End Function

    ' Subroutine for Start the DAC
    ' <<Effects>> Use the format as "Call API_IoAsync (LDev1, ASyncPar)"
    <DllImport("LCompXP.dll")> Public Function API_IoAsync(ByVal QueriedInst As IntPtr, ByRef sp As ASYNC_PAR) As Int32
    End Function

    'Flash support
    <DllImport("LCompXP.dll")> Public Function API_ReadPlataDescr(ByVal QueriedInst As IntPtr, ByRef pd As PLATA_DESCR_1450) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_WritePlataDescr(ByVal QueriedInst As IntPtr, ByRef pd As PLATA_DESCR_1450, ByVal Ena As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_ReadFlashWord(ByVal QueriedInst As IntPtr, ByVal FlashAddress As Int16, ByRef Data As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_WriteFlashWord(ByVal QueriedInst As IntPtr, ByVal FlashAddress As Int16, ByVal Data As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_EnableFlashWrite(ByVal QueriedInst As IntPtr, ByVal Flag As Int16) As Int32
    End Function
    ' Subroutine for Enable correction
    <DllImport("LCompXP.dll")> Public Function API_EnableCorrection(ByVal QueriedInst As IntPtr, ByVal Ena As Int16) As Int32
    End Function

    ' Subroutines for accurate access
    <DllImport("LCompXP.dll")> Public Function API_GetParameter(ByVal QueriedInst As IntPtr, ByVal Name As Int32, ByRef Param As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_SetParameter(ByVal QueriedInst As IntPtr, ByVal Name As Int32, ByRef Param As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_SetLDeviceEvent(ByVal QueriedInst As IntPtr, ByVal hEvent As IntPtr, ByVal EventId As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_inbyte(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Byte, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_inword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int16, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_indword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int32, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outbyte(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Byte, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int16, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outdword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int32, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_inmbyte(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Byte, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_inmword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int16, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_inmdword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int32, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outmbyte(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Byte, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outmword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int16, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_outmdword(ByVal QueriedInst As IntPtr, ByVal offset As Int32, ByRef Data As Int32, ByVal len As Int32, ByVal key As Int32) As Int32
    End Function

    ' Subroutine for data-memory and program-memory access
    <DllImport("LCompXP.dll")> Public Function API_GetWord_DM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByRef Data As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_PutWord_DM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Data As Int16) As Int32
    End Function
    ''' <summary>
    ''' Program-memory words travel as Int32 and data-memory words as Int16.
    ''' </summary>
    <DllImport("LCompXP.dll")> Public Function API_PutWord_PM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Data As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_GetWord_PM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByRef Data As Int32) As Int32
    End Function
    ''' <summary>
    ''' Count words pass through the address of Data. The caller passes the first element of a
    ''' buffer holding at least Count items.
    ''' </summary>
    <DllImport("LCompXP.dll")> Public Function API_GetArray_DM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Count As Int32, ByRef Data As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_PutArray_DM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Count As Int32, ByRef Data As Int16) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_PutArray_PM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Count As Int32, ByRef Data As Int32) As Int32
    End Function
    <DllImport("LCompXP.dll")> Public Function API_GetArray_PM(ByVal QueriedInst As IntPtr, ByVal Addr As Int16, ByVal Count As Int32, ByRef Data As Int32) As Int32
    End Function

End Module
