''' <summary>
''' Sets up the program's shared state and starts it. main records the assembly name, calls
''' HDC_Verify, sets the file dialog defaults through Init_Globals and resets the logical channels.
''' It then raises the process to High priority, drops its own thread to Lowest and caps other
''' threads at AboveNormal before showing fResponse modally. The module also holds the channel table
''' and the experiment settings that the forms share.
''' </summary>
Public Module Main

    Public Const MaxStep As Integer = 999

    Public Const InputChannels As Integer = 8
    Public Const OutputChannels As Integer = 2
    Public Const LastChannel As Integer = 9

    ''' <summary>
    ''' Holds LastChannel + 1 = 10 entries, indices 0 to 9: the 8 inputs at 0 to 7, then the 2
    ''' outputs.
    ''' </summary>
    Public LC(LastChannel) As Logical_Channel

    Public Const FirstInputChannel As Integer = 0
    Public Const LastInputChannel As Integer = 7
    ''' <summary>
    ''' Evaluates to 8, so outputs run from 8 to LastChannel (9).
    ''' </summary>
    Public Const FirstOutputChannel As Integer = LastInputChannel + 1
    Public Const LastOutputChannel As Integer = LastChannel

    Public ExpSteps() As Experiment_Step

    Public ExpSyncSampling As Integer = 50
    Public ExpRegPoints As Integer = 200
    Public ExpADCFrequency As Integer = 200
    Public ExpIsChanged As Boolean = False

    Public Const ExpExt As String = "csv"
    Public Const pExpExt As String = "." & ExpExt
    Public Assembly_Name As String

    Private LogFile As System.IO.Stream
    Private LogFileListener As TextWriterTraceListener

    Public fResponse As New frmResponse
    Public fChannel As New frmLogicalChannel
    Public fStep As New frmStep

    Public Sub main()

        Assembly_Name = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

        lbStringWriter.Current_ProcThreads_Write("Main Start", lbStringWriter.swTraceType.Global)

        Dim i As Integer

        Dim tmpBool As Boolean = False
        If Not HDC_Verify(tmpBool) Then
        End If

        Init_Globals()

        Set_Default_LogicalChannels()

        Dim tmpThreads As ProcessThreadCollection

        ' The process class goes to High with boost off, while this thread drops to Lowest.
        Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.High
        Process.GetCurrentProcess.PriorityBoostEnabled = False
        System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Lowest

        tmpThreads = Process.GetCurrentProcess.Threads

        ' Any process thread already at Highest is lowered one step to AboveNormal. Under Mono the
        ' collection's items are Nothing.
        For i = 0 To tmpThreads.Count - 1
            If tmpThreads.Item(i) IsNot Nothing AndAlso tmpThreads.Item(i).PriorityLevel = ThreadPriorityLevel.Highest Then
                tmpThreads.Item(i).PriorityLevel = ThreadPriorityLevel.AboveNormal
            End If
        Next

        lbStringWriter.Current_ProcThreads_Write("Main After Priority Changes", lbStringWriter.swTraceType.Global)

        ' ShowDialog blocks, so main returns only once fResponse closes.
        fResponse.ShowDialog()

    End Sub

    Public Sub Init_Globals()
        fResponse.dlgOpenFile.DefaultExt = ExpExt
        fResponse.dlgOpenFile.Filter = "Experiment Files (*.csv)|*.csv"

        fResponse.dlgSaveFile.DefaultExt = fResponse.dlgOpenFile.DefaultExt
        fResponse.dlgSaveFile.Filter = fResponse.dlgOpenFile.Filter

    End Sub

End Module
