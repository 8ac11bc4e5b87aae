Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test class joins this collection: the program starts once before the first test and is
''' exited, as a user exits it, after the last.
''' </summary>
<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

Public Class ProgramFixture
    Implements IDisposable

    Public Sub New()
        Ui.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui.Finish()
    End Sub
End Class


''' <summary>
''' Starts the program once, the way a user does (Main.main on a thread of its own, which ends in
''' fResponse.ShowDialog), runs the tests' actions on that thread, and answers the modal dialogs
''' that the program shows, in the order the test queued the answers.
''' </summary>
Public Module Ui
    Private Invoker As Control
    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    Private ReadOnly Answered As New List(Of Form)
    ''' <summary>
    ''' The text of every dialog answered, in order; one that no answer waited for is closed and
    ''' listed with "UNEXPECTED: " before it.
    ''' </summary>
    Public ReadOnly Dialogs As New List(Of String)
    Private ReadOnly Lock As New Object
    ''' <summary>
    ''' What the main window showed when it had opened.
    ''' </summary>
    Public StartChannels As DataTable
    Public StartStatus, StartTitle As String

    Public Sub Start()
        SyncLock Lock
            If Invoker IsNot Nothing Then Return
            ' HOME is this folder (test.runsettings): each run starts on an empty profile.
            If Directory.Exists("profile") Then Directory.Delete("profile", True)
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(
                Sub()
                    Invoker = New Control()
                    Invoker.CreateControl()
                    Dim h As IntPtr = Invoker.Handle
                    Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                    AddHandler timer.Tick, AddressOf Answer_Tick
                    timer.Start()
                    Invoker.BeginInvoke(New MethodInvoker(AddressOf Main.main))
                    ready.Set()
                    Application.Run()
                End Sub)
            t.SetApartmentState(ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            ready.WaitOne()
        End SyncLock
        Dim until As Date = Now.AddSeconds(60)
        Do Until Eval(Function() fResponse.Visible AndAlso fResponse.Created)
            If Now > until Then Throw New TimeoutException("The main window did not open.")
            Thread.Sleep(100)
        Loop
        Run(Sub()
                StartChannels = fResponse.dstExperiment.Tables(1).Copy()
                StartStatus = fResponse.txtStatus.Text
                StartTitle = fResponse.Text
            End Sub)
    End Sub

    ''' <summary>
    ''' File, Exit: unsaved changes are dropped and the exit confirmed; Main.main then returns.
    ''' </summary>
    Public Sub Finish()
        ClearDialogs()
        If Eval(Function() ExpIsChanged) Then Expect(Click("No"))
        Expect(Click("Yes"))
        Run(Sub() fResponse.mnuFileExit.PerformClick())
        Invoker.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
    End Sub

    ''' <summary>
    ''' Runs the action on the program's thread and waits for it, dialogs included.
    ''' </summary>
    Public Sub Run(ByVal action As Action, Optional ByVal seconds As Integer = 120)
        Eval(Function()
                 action()
                 Return True
             End Function, seconds)
    End Sub

    Public Function Eval(Of T)(ByVal f As Func(Of T), Optional ByVal seconds As Integer = 120) As T
        Dim result As T = Nothing
        Dim failure As Exception = Nothing
        Dim ar As IAsyncResult = Invoker.BeginInvoke(New MethodInvoker(
            Sub()
                Try
                    result = f()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub))
        If Not ar.AsyncWaitHandle.WaitOne(seconds * 1000) Then Throw New TimeoutException("The program's thread did not finish the action; dialogs: " & String.Join(" | ", Dialogs))
        If failure IsNot Nothing Then Throw New Exception("Failed on the program's thread: " & failure.Message, failure)
        Return result
    End Function

    ''' <summary>
    ''' Queues answers for the next modal dialogs, one each, in order.
    ''' </summary>
    Public Sub Expect(ByVal ParamArray steps() As Action(Of Form))
        SyncLock Answers
            For Each s As Action(Of Form) In steps
                Answers.Enqueue(s)
            Next
        End SyncLock
    End Sub

    Public Sub ClearDialogs()
        SyncLock Answers
            Answers.Clear()
            Dialogs.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' An answer that clicks the dialog's button with this text.
    ''' </summary>
    Public Function Click(ByVal buttonText As String) As Action(Of Form)
        Return Sub(f) Press(FindButton(f, buttonText))
    End Function

    ''' <summary>
    ''' An answer that does something with the dialog first, then clicks a button.
    ''' </summary>
    Public Function Fill(Of TForm As Form)(ByVal edit As Action(Of TForm), ByVal buttonText As String) As Action(Of Form)
        Return Sub(f)
                   edit(CType(f, TForm))
                   Press(FindButton(f, buttonText))
               End Sub
    End Function

    ''' <summary>
    ''' Clicks the button as soon as it can take a click: a dialog that has only just opened may
    ''' not be ready for one.
    ''' </summary>
    Public Sub Press(ByVal b As Button)
        Dim until As Date = Now.AddSeconds(10)
        Do Until b.CanSelect OrElse Now > until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        b.PerformClick()
    End Sub

    ''' <summary>
    ''' A left-button mouse event at (x, 5), raised as the control raises it: handler is "OnMouseDown"
    ''' or "OnMouseMove".
    ''' </summary>
    Public Sub LeftMouse(ByVal c As Control, ByVal handler As String, ByVal clicks As Integer, ByVal x As Integer)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, clicks, x, 5, 0)})
    End Sub

    ''' <summary>
    ''' The first control of the type in the form, depth first (InputBox's text box, for one).
    ''' </summary>
    Public Function Find(Of TControl As Control)(ByVal parent As Control) As TControl
        For Each c As Control In parent.Controls
            If TypeOf c Is TControl Then Return CType(c, TControl)
            Dim inner As TControl = Find(Of TControl)(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Function FindButton(ByVal parent As Control, ByVal buttonText As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = buttonText Then Return CType(c, Button)
            Dim inner As Button = FindButton(c, buttonText)
            If inner IsNot Nothing Then Return inner
        Next
        If parent Is Nothing OrElse TypeOf parent Is Form Then Throw New InvalidOperationException("No button '" & buttonText & "' in '" & parent.Text & "'.")
        Return Nothing
    End Function

    ''' <summary>
    ''' A message box's message (Mono keeps it in a field of its form), or a dialog's caption.
    ''' </summary>
    Public Function DialogText(ByVal f As Form) As String
        Dim fld As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fld IsNot Nothing Then Return CStr(fld.GetValue(f))
        Return f.Text
    End Function

    ''' <summary>
    ''' A dialog that closes can be answered again the next time it is shown.
    ''' </summary>
    Private Sub Answered_Hidden(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = CType(sender, Form)
        If f.Visible Then Return
        RemoveHandler f.VisibleChanged, AddressOf Answered_Hidden
        Answered.Remove(f)
    End Sub

    Private Sub Answer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim top As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Modal AndAlso f IsNot fResponse AndAlso Not Answered.Contains(f) Then top = f
        Next
        If top Is Nothing Then Return
        Answered.Add(top)
        AddHandler top.VisibleChanged, AddressOf Answered_Hidden
        Dim answer As Action(Of Form) = Nothing
        SyncLock Answers
            If Answers.Count > 0 Then
                answer = Answers.Dequeue()
                Dialogs.Add(DialogText(top))
            Else
                Dialogs.Add("UNEXPECTED: " & DialogText(top))
            End If
        End SyncLock
        If answer Is Nothing Then answer = Sub(f) f.Close()
        top.BeginInvoke(answer, top)
    End Sub

End Module
