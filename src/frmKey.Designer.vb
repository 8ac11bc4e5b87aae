Option Strict Off
Option Explicit On

Partial Class frmKey
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents btnCancel As System.Windows.Forms.Button
	Public WithEvents _Label1_0 As System.Windows.Forms.Label
	Public WithEvents btnOK As System.Windows.Forms.Button
	Public WithEvents tRegKey As System.Windows.Forms.TextBox
	Public WithEvents tSerNum As System.Windows.Forms.TextBox
	Public WithEvents _Label1_1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
				Me.components = New System.ComponentModel.Container()
				Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmKey))
				Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
				Me.btnCancel = New System.Windows.Forms.Button()
				Me.btnOK = New System.Windows.Forms.Button()
				Me.tRegKey = New System.Windows.Forms.TextBox()
				Me.tSerNum = New System.Windows.Forms.TextBox()
				Me._Label1_1 = New System.Windows.Forms.Label()
				Me._Label1_0 = New System.Windows.Forms.Label()
				Me.SuspendLayout()
				Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
				Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
				Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
				Me.btnCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
				Me.btnCancel.Location = New System.Drawing.Point(120, 104)
				Me.btnCancel.Name = "btnCancel"
				Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me.btnCancel.Size = New System.Drawing.Size(81, 29)
				Me.btnCancel.TabIndex = 2
				Me.btnCancel.Text = "Отмена"
				Me.btnOK.BackColor = System.Drawing.SystemColors.Control
				Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
				Me.btnOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
				Me.btnOK.Location = New System.Drawing.Point(24, 104)
				Me.btnOK.Name = "btnOK"
				Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me.btnOK.Size = New System.Drawing.Size(81, 29)
				Me.btnOK.TabIndex = 1
				Me.btnOK.Text = "OK"
				Me.tRegKey.AcceptsReturn = True
				Me.tRegKey.AutoSize = False
				Me.tRegKey.BackColor = System.Drawing.SystemColors.Window
				Me.tRegKey.Cursor = System.Windows.Forms.Cursors.IBeam
				Me.tRegKey.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me.tRegKey.ForeColor = System.Drawing.SystemColors.WindowText
				Me.tRegKey.Location = New System.Drawing.Point(12, 68)
				Me.tRegKey.MaxLength = 30
				Me.tRegKey.Name = "tRegKey"
				Me.tRegKey.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me.tRegKey.Size = New System.Drawing.Size(201, 21)
				Me.tRegKey.TabIndex = 0
				Me.tRegKey.Text = ""
				Me.tSerNum.AcceptsReturn = True
				Me.tSerNum.AutoSize = False
				Me.tSerNum.BackColor = System.Drawing.SystemColors.Window
				Me.tSerNum.Cursor = System.Windows.Forms.Cursors.IBeam
				Me.tSerNum.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me.tSerNum.ForeColor = System.Drawing.SystemColors.WindowText
				Me.tSerNum.Location = New System.Drawing.Point(12, 24)
				Me.tSerNum.MaxLength = 30
				Me.tSerNum.Name = "tSerNum"
				Me.tSerNum.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me.tSerNum.Size = New System.Drawing.Size(201, 21)
				Me.tSerNum.TabIndex = 3
				Me.tSerNum.Text = ""
				Me._Label1_1.BackColor = System.Drawing.SystemColors.Control
				Me._Label1_1.Cursor = System.Windows.Forms.Cursors.Default
				Me._Label1_1.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me._Label1_1.ForeColor = System.Drawing.SystemColors.ControlText
				Me._Label1_1.Location = New System.Drawing.Point(12, 52)
				Me._Label1_1.Name = "_Label1_1"
				Me._Label1_1.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me._Label1_1.Size = New System.Drawing.Size(201, 17)
				Me._Label1_1.TabIndex = 5
				Me._Label1_1.Text = "Регистрационный ключ"
				Me._Label1_0.BackColor = System.Drawing.SystemColors.Control
				Me._Label1_0.Cursor = System.Windows.Forms.Cursors.Default
				Me._Label1_0.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me._Label1_0.ForeColor = System.Drawing.SystemColors.ControlText
				Me._Label1_0.Location = New System.Drawing.Point(12, 8)
				Me._Label1_0.Name = "_Label1_0"
				Me._Label1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me._Label1_0.Size = New System.Drawing.Size(201, 17)
				Me._Label1_0.TabIndex = 4
				Me._Label1_0.Text = "Серийный номер программы"
				Me.AcceptButton = Me.btnOK
				Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
				Me.BackColor = System.Drawing.SystemColors.Control
				Me.CancelButton = Me.btnCancel
				Me.ClientSize = New System.Drawing.Size(225, 143)
				Me.Controls.Add(btnCancel)
				Me.Controls.Add(btnOK)
				Me.Controls.Add(tRegKey)
				Me.Controls.Add(tSerNum)
				Me.Controls.Add(_Label1_1)
				Me.Controls.Add(_Label1_0)
				Me.Cursor = System.Windows.Forms.Cursors.Default
				Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
				Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
				Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
				Me.Location = New System.Drawing.Point(3, 22)
				Me.MaximizeBox = False
				Me.MinimizeBox = False
				Me.Name = "frmKey"
				Me.RightToLeft = System.Windows.Forms.RightToLeft.No
				Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
				Me.Text = "Регистрация"
				Me.ResumeLayout(False)
			End Sub
#End Region 
End Class
