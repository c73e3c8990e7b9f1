Partial Class Filters
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents badwords As System.Windows.Forms.ListBox
    Friend WithEvents addbox As System.Windows.Forms.TextBox
    Friend WithEvents addbut As System.Windows.Forms.Button
    Friend WithEvents delbut As System.Windows.Forms.Button
    Friend WithEvents okbut As System.Windows.Forms.Button
    Friend WithEvents enablefilts As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Filters))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.delbut = New System.Windows.Forms.Button
        Me.addbut = New System.Windows.Forms.Button
        Me.addbox = New System.Windows.Forms.TextBox
        Me.badwords = New System.Windows.Forms.ListBox
        Me.okbut = New System.Windows.Forms.Button
        Me.enablefilts = New System.Windows.Forms.CheckBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(280, 312)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.enablefilts)
        Me.TabPage1.Controls.Add(Me.delbut)
        Me.TabPage1.Controls.Add(Me.addbut)
        Me.TabPage1.Controls.Add(Me.addbox)
        Me.TabPage1.Controls.Add(Me.badwords)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(272, 286)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Filters"
        '
        'delbut
        '
        Me.delbut.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.delbut.Location = New System.Drawing.Point(200, 32)
        Me.delbut.Name = "delbut"
        Me.delbut.Size = New System.Drawing.Size(56, 24)
        Me.delbut.TabIndex = 3
        Me.delbut.Text = "&Del"
        '
        'addbut
        '
        Me.addbut.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.addbut.Location = New System.Drawing.Point(136, 32)
        Me.addbut.Name = "addbut"
        Me.addbut.Size = New System.Drawing.Size(56, 24)
        Me.addbut.TabIndex = 2
        Me.addbut.Text = "&Add"
        '
        'addbox
        '
        Me.addbox.Location = New System.Drawing.Point(16, 32)
        Me.addbox.Name = "addbox"
        Me.addbox.Size = New System.Drawing.Size(112, 20)
        Me.addbox.TabIndex = 0
        Me.addbox.Text = ""
        '
        'badwords
        '
        Me.badwords.Location = New System.Drawing.Point(16, 64)
        Me.badwords.Name = "badwords"
        Me.badwords.Size = New System.Drawing.Size(240, 212)
        Me.badwords.Sorted = True
        Me.badwords.TabIndex = 0
        '
        'okbut
        '
        Me.okbut.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.okbut.Location = New System.Drawing.Point(224, 328)
        Me.okbut.Name = "okbut"
        Me.okbut.Size = New System.Drawing.Size(64, 24)
        Me.okbut.TabIndex = 3
        Me.okbut.Text = "&OK"
        '
        'enablefilts
        '
        Me.enablefilts.Location = New System.Drawing.Point(16, 8)
        Me.enablefilts.Name = "enablefilts"
        Me.enablefilts.Size = New System.Drawing.Size(120, 16)
        Me.enablefilts.TabIndex = 4
        Me.enablefilts.Text = "&Enable Filters"
        '
        'Filters
        '
        Me.AcceptButton = Me.okbut
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 359)
        Me.Controls.Add(Me.okbut)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Filters"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
