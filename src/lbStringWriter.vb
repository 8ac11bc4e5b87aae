''' <summary>
''' Collects Debug output in memory and shows it line by line in a ListBox. The module constructor
''' points a TextWriterTraceListener at a StringWriter and adds it to Debug.Listeners, so
''' LockedTrace and any other Debug writes append to one StringBuilder. Populate later copies each
''' completed line from that buffer into TargetListBox and records in CharNext where it stopped.
''' Mouse clicks on the list drive refreshing, clearing and on-demand thread dumps.
''' </summary>
Public Module lbStringWriter

#Const USE_StringWriter_Version = 0
#If USE_StringWriter_Version = 0 Then

    ''' <summary>
    ''' Declared WithEvents so that TargetListBox_MouseDown is wired to its clicks.
    ''' </summary>
    Public WithEvents TargetListBox As New ListBox

    ''' <summary>
    ''' Single-bit values, so kinds can be combined with Or and tested with And in LockedTrace.
    ''' </summary>
    Public Enum swTraceType
        [Global] = 1 << 0
        Pipe = 1 << 1
        Graphics = 1 << 2
        Experiment = 1 << 3
        ShowInLoop = 1 << 4
    End Enum
    ''' <summary>
    ''' With this mask at zero, (Trace_Mask And Show_Trace_Mask) is always zero, so LockedTrace
    ''' writes only calls whose mask is exactly Global.
    ''' </summary>
    Public Const Show_Trace_Mask As swTraceType = 0

    Public twTraceListener As New TextWriterTraceListener

    Private sw As New IO.StringWriter

    ''' <summary>
    ''' Offset in the StringBuilder of the first character not yet shown; Populate advances it only
    ''' past complete lines.
    ''' </summary>
    Private CharNext As Integer = 0

    Private CoreNewLine() As Char

    ''' <summary>
    ''' Module constructor: runs once before the module is first used.
    ''' </summary>
    Sub New()

        With TargetListBox
            .BorderStyle = BorderStyle.Fixed3D
            .HorizontalScrollbar = True
            .IntegralHeight = False
            .Items.Clear()
        End With

        sw.GetStringBuilder.EnsureCapacity(200000)
        twTraceListener.Writer = sw

        Debug.Listeners.Add(twTraceListener)

        ' Caches the writer's newline as chars so Populate can match it one character at a time.
        ReDim CoreNewLine(sw.NewLine.Length - 1)
        For i As Integer = 0 To CoreNewLine.GetUpperBound(0)
            CoreNewLine(i) = sw.NewLine.Chars(i)
        Next i

    End Sub

    Public Sub Populate()

        Dim sb As System.Text.StringBuilder = sw.GetStringBuilder

        If CharNext = sb.Length Then  'this means sb has not changed
            Exit Sub
        End If

        ' An empty list gives -1 = -1, so the first lines added also get the last item selected.
        Dim BottomIndex As Boolean = TargetListBox.SelectedIndex = TargetListBox.Items.Count - 1

        TargetListBox.BeginUpdate()

        For i As Integer = CharNext To sb.Length - 1
            'we want ListBox two allow deletion of only full strings
            'so this Sub will be called when a new string is written
            'and we terminate populating the ListBox at last full string

            If sb.Chars(i) = CoreNewLine(0) Then

                Dim j As Integer = 1
                ' Stops at a mismatch or at the buffer end, so a newline that is only partly
                ' written is not taken as a line end and is rescanned next call.
                Do While Not j = CoreNewLine.Length AndAlso i + j <> sb.Length
                    If sb.Chars(i + j) <> CoreNewLine(j) Then
                        Exit Do
                    End If
                    j = j + 1
                Loop

                ' E.g. with CR LF and buffer "ab" CR LF "cd", CharNext 0: the match at i=2 adds
                ' "ab" and sets CharNext to 4; "cd" waits for its newline.
                If j = CoreNewLine.Length Then
                    TargetListBox.Items.Add(sb.ToString(CharNext, i - CharNext))
                    CharNext = i + CoreNewLine.Length
                    ' Skips the rest of the newline; Next adds the last 1.
                    i += CoreNewLine.Length - 1
                End If
            End If
        Next

        If BottomIndex Then
            TargetListBox.SelectedIndex = TargetListBox.Items.Count - 1
        End If

        TargetListBox.EndUpdate()

End Sub

    Public Sub LockedTrace(ByVal str As String, Optional ByVal Trace_Mask As swTraceType = swTraceType.Global)
        ' Global lines are always written; the other kinds only when Show_Trace_Mask holds them.
        If Trace_Mask = swTraceType.Global OrElse (Trace_Mask And Show_Trace_Mask) <> 0 Then
            SyncLock sw
                twTraceListener.WriteLine(str)
            End SyncLock
        End If
        ' The Integer conversion rounds: a difference of 400 gives 0 and no sleep, 1500 gives 2
        ' and a 10 ms sleep, 600 gives 1 and Sleep(0).
        If SessionIsActive AndAlso System.Threading.Thread.CurrentThread.Priority < System.Threading.ThreadPriority.Highest Then
            ' Any error in the read or sleep is ignored and the method returns normally.
            On Error Resume Next
            Dim PipeDevAvail As Integer = (Runtime.InteropServices.Marshal.ReadInt32(L1450XP.ADCSyncAddr) - NextADCPBlockInd) / 1000
            If PipeDevAvail Then
                System.Threading.Thread.CurrentThread.Sleep(IIf(PipeDevAvail >= 2, 10, 0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dumps one header line with the thread count, then one line per OS thread with hex ID, state,
    ''' wait reason when waiting and priorities unless terminated or unknown.
    ''' </summary>
    Public Sub Current_ProcThreads_Write(ByVal str As String, Optional ByVal Trace_Mask As swTraceType = swTraceType.Global)
        Dim pts As ProcessThreadCollection = Diagnostics.Process.GetCurrentProcess.Threads
        Dim strthrd As String

        LockedTrace("--- Process Threads Collection (" & pts.Count & "): " & str, Trace_Mask)

        For i As Integer = 0 To pts.Count - 1
            On Error Resume Next
            strthrd = i & ". ID=" & pts.Item(i).Id.toString("X") & " ThreadState=" & pts.Item(i).ThreadState.ToString
            If pts.Item(i).ThreadState = Diagnostics.ThreadState.Wait Then
                strthrd &= " WaitReason=" & pts.Item(i).WaitReason.ToString
            End If
            If Not pts.Item(i).ThreadState = Diagnostics.ThreadState.Terminated And Not pts.Item(i).ThreadState = Diagnostics.ThreadState.Unknown Then
                strthrd &= " PriorityBoostEnabled=" & pts.Item(i).PriorityBoostEnabled & " BasePriority=" & pts.Item(i).BasePriority & " CurrentPriority=" & pts.Item(i).CurrentPriority & " PriorityLevel=" & pts.Item(i).PriorityLevel
            End If
            LockedTrace(strthrd, Trace_Mask)
        Next i

    End Sub

    ''' <summary>
    ''' Clearing the list leaves the buffer and CharNext alone, so cleared lines do not return on
    ''' the next Populate.
    ''' </summary>
    Private Sub TargetListBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TargetListBox.MouseDown
        If e.Clicks = 1 And e.Button = MouseButtons.Left Then
            Call Populate()
        End If

        If e.Clicks = 2 And e.Button = MouseButtons.Right Then
            TargetListBox.Items.Clear()
        End If
        If e.Clicks = 2 And e.Button = MouseButtons.Left Then
            Call Current_ProcThreads_Write("on Request")
            Call Populate()
        End If
    End Sub

#End If

End Module
