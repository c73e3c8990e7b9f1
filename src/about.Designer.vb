Partial Class about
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents desclab As System.Windows.Forms.Label
    Friend WithEvents versionLab As System.Windows.Forms.Label
    Friend WithEvents emaillink As System.Windows.Forms.LinkLabel
    Friend WithEvents sitelink As System.Windows.Forms.LinkLabel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(about))
        Me.Label1 = New System.Windows.Forms.Label
        Me.desclab = New System.Windows.Forms.Label
        Me.versionLab = New System.Windows.Forms.Label
        Me.emaillink = New System.Windows.Forms.LinkLabel
        Me.sitelink = New System.Windows.Forms.LinkLabel
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(360, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "WebSpigot"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'desclab
        '
        Me.desclab.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.desclab.Location = New System.Drawing.Point(8, 88)
        Me.desclab.Name = "desclab"
        Me.desclab.Size = New System.Drawing.Size(360, 112)
        Me.desclab.TabIndex = 5
        Me.desclab.Text = "Description Label"
        Me.desclab.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'versionLab
        '
        Me.versionLab.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.versionLab.Location = New System.Drawing.Point(8, 48)
        Me.versionLab.Name = "versionLab"
        Me.versionLab.Size = New System.Drawing.Size(360, 24)
        Me.versionLab.TabIndex = 4
        Me.versionLab.Text = "Version Label"
        Me.versionLab.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'emaillink
        '
        Me.emaillink.Location = New System.Drawing.Point(8, 208)
        Me.emaillink.Name = "emaillink"
        Me.emaillink.Size = New System.Drawing.Size(352, 16)
        Me.emaillink.TabIndex = 7
        Me.emaillink.TabStop = True
        Me.emaillink.Text = "info@webspigot.example"
        Me.emaillink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sitelink
        '
        Me.sitelink.Location = New System.Drawing.Point(8, 232)
        Me.sitelink.Name = "sitelink"
        Me.sitelink.Size = New System.Drawing.Size(352, 16)
        Me.sitelink.TabIndex = 6
        Me.sitelink.TabStop = True
        Me.sitelink.Text = "http://www.webspigot.example/spigot"
        Me.sitelink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(152, 256)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 24)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "&Ok"
        '
        'about
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(376, 290)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.emaillink)
        Me.Controls.Add(Me.sitelink)
        Me.Controls.Add(Me.desclab)
        Me.Controls.Add(Me.versionLab)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "about"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "about"
        Me.ResumeLayout(False)

    End Sub

End Class
