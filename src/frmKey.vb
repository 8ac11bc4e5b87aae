Option Strict Off
Option Explicit On
Friend Class frmKey
	
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	Private Shared m_vb6FormDefInstance As frmKey
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmKey
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmKey
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmKey)
			m_vb6FormDefInstance = Value
		End Set
	End Property

#End Region 
	
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		Me.Hide()
	End Sub
	
	Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
		Me.Tag = "OK"
		' Ends ShowDialog through DialogResult (OK), as Cancel does, so the forms that the dialog
		' disabled are enabled again (Hide alone leaves them disabled under Mono); the form is kept,
		' so HDC_GetKey can still read Tag and tRegKey.
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub tRegKey_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tRegKey.Enter
		tRegKey.SelectAll()
	End Sub
	
	Private Sub tSerNum_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tSerNum.KeyPress
		Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
		' Every character except Tab (9) is swallowed, so the serial number box cannot be edited.
		If KeyAscii <> 9 Then
			KeyAscii = 0
		End If
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	
	Public Shared Function HDC_GetKey() As Boolean
		Dim strKey As String
		Dim bOK As Boolean
		
		HDC_GetKey = False
		Do 
			
			With frmKey.DefInstance
				.Tag = ""
				.tSerNum.Text = HDC_GetSerialNumber()
				.ShowDialog()
				' Tag is "OK" only when the OK button was pressed, so Esc, Cancel and the close
				' box all count as a refusal.
				bOK = (.Tag = "OK")
				strKey = Trim(.tRegKey.Text)
			End With 
			
			frmKey.DefInstance.Close()
			
			' A cancelled dialog or a key that is blank after trimming returns False without
			' trying HDC_UpdateKey.
			If bOK = False Or Len(strKey) = 0 Then Exit Function
			
			If HDC_UpdateKey(strKey) Then
				Exit Do
			Else
				If MsgBoxResult.Retry <> MsgBox("Ключ введен неправильно или неприменим" & vbCrLf & vbCrLf & "Повторить ввод ?", MsgBoxStyle.RetryCancel + MsgBoxStyle.Question, "Регистрация") Then
					Exit Function
				End If
				' Puts the rejected key back into the box, so the retry dialog shows what was
				' typed.
				frmKey.DefInstance.tRegKey.Text = strKey
			End If
		Loop 
		HDC_GetKey = True
		
	End Function
End Class
