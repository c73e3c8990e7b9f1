Partial Public Class restart
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents reason As System.Windows.Forms.Label
	Friend WithEvents okbut As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.reason = New System.Windows.Forms.Label
		Me.okbut = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'reason
		'
		Me.reason.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.reason.Location = New System.Drawing.Point(8, 8)
		Me.reason.Name = "reason"
		Me.reason.Size = New System.Drawing.Size(280, 72)
		Me.reason.TabIndex = 0
		Me.reason.Text = "Label1"
		Me.reason.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'okbut
		'
		Me.okbut.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.okbut.Location = New System.Drawing.Point(112, 88)
		Me.okbut.Name = "okbut"
		Me.okbut.Size = New System.Drawing.Size(72, 32)
		Me.okbut.TabIndex = 1
		Me.okbut.Text = "&Ok"
		'
		'restart
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(292, 122)
		Me.Controls.Add(Me.okbut)
		Me.Controls.Add(Me.reason)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "restart"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Restart WebSpigot"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
