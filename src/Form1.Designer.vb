Partial Class Form1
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
    Friend WithEvents outDrop As System.Windows.Forms.ListBox
    Friend WithEvents temp_picbox As System.Windows.Forms.PictureBox
    Friend WithEvents logo As System.Windows.Forms.PictureBox
    Friend WithEvents logo_menu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_about As System.Windows.Forms.MenuItem
    Friend WithEvents menu_website As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_exit As System.Windows.Forms.MenuItem
    Friend WithEvents logo_menu_cls As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents bytesbox As System.Windows.Forms.ListBox
    Friend WithEvents logo_menu_forums As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem29 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem36 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem40 As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_share As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_enablefilts As System.Windows.Forms.MenuItem
    Friend WithEvents menu_debug As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_any As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_640 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_800 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_1024 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_1280 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_1600 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_maxpic_1900 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_any As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_100 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_200 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_320 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_640 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_800 As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minpic_1024 As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_hide As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_saveas As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_browse As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_copyloc As System.Windows.Forms.MenuItem
    Friend WithEvents menu_faq As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_raise As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_editfilter As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_lower As System.Windows.Forms.MenuItem
    Friend WithEvents pic_cmenu_filterhost As System.Windows.Forms.MenuItem
    Friend WithEvents menu_picmenu As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.outDrop = New System.Windows.Forms.ListBox()
        Me.temp_picbox = New System.Windows.Forms.PictureBox()
        Me.logo = New System.Windows.Forms.PictureBox()
        Me.logo_menu = New System.Windows.Forms.ContextMenu()
        Me.logo_menu_cls = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.menu_picmenu = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_saveas = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_share = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_browse = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_copyloc = New System.Windows.Forms.MenuItem()
        Me.MenuItem36 = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_hide = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_lower = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_raise = New System.Windows.Forms.MenuItem()
        Me.MenuItem40 = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_filterhost = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_any = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_100 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_200 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_320 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_640 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_800 = New System.Windows.Forms.MenuItem()
        Me.menu_minpic_1024 = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_any = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_640 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_800 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_1024 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_1280 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_1600 = New System.Windows.Forms.MenuItem()
        Me.menu_maxpic_1900 = New System.Windows.Forms.MenuItem()
        Me.MenuItem26 = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_enablefilts = New System.Windows.Forms.MenuItem()
        Me.pic_cmenu_editfilter = New System.Windows.Forms.MenuItem()
        Me.MenuItem29 = New System.Windows.Forms.MenuItem()
        Me.menu_debug = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.menu_about = New System.Windows.Forms.MenuItem()
        Me.menu_faq = New System.Windows.Forms.MenuItem()
        Me.logo_menu_forums = New System.Windows.Forms.MenuItem()
        Me.menu_website = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menu_exit = New System.Windows.Forms.MenuItem()
        Me.bytesbox = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'outDrop
        '
        Me.outDrop.BackColor = System.Drawing.Color.Black
        Me.outDrop.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.outDrop.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.outDrop.ForeColor = System.Drawing.Color.Silver
        Me.outDrop.ItemHeight = 11
        Me.outDrop.Location = New System.Drawing.Point(8, 8)
        Me.outDrop.Name = "outDrop"
        Me.outDrop.Size = New System.Drawing.Size(640, 242)
        Me.outDrop.TabIndex = 2
        Me.outDrop.Visible = False
        '
        'temp_picbox
        '
        Me.temp_picbox.Image = CType(resources.GetObject("temp_picbox.Image"), System.Drawing.Image)
        Me.temp_picbox.Location = New System.Drawing.Point(696, 376)
        Me.temp_picbox.Name = "temp_picbox"
        Me.temp_picbox.Size = New System.Drawing.Size(24, 24)
        Me.temp_picbox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.temp_picbox.TabIndex = 5
        Me.temp_picbox.TabStop = False
        Me.temp_picbox.Visible = False
        '
        'logo
        '
        Me.logo.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.logo.BackColor = System.Drawing.Color.Transparent
        Me.logo.ContextMenu = Me.logo_menu
        Me.logo.Image = CType(resources.GetObject("logo.Image"), System.Drawing.Image)
        Me.logo.Location = New System.Drawing.Point(8, 392)
        Me.logo.Name = "logo"
        Me.logo.Size = New System.Drawing.Size(43, 42)
        Me.logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.logo.TabIndex = 8
        Me.logo.TabStop = False
        '
        'logo_menu
        '
        Me.logo_menu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.logo_menu_cls, Me.MenuItem9, Me.menu_picmenu, Me.MenuItem6, Me.MenuItem2, Me.MenuItem3, Me.menu_exit})
        '
        'logo_menu_cls
        '
        Me.logo_menu_cls.Index = 0
        Me.logo_menu_cls.Text = "&Clear Screen"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 1
        Me.MenuItem9.Text = "-"
        '
        'menu_picmenu
        '
        Me.menu_picmenu.Index = 2
        Me.menu_picmenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.pic_cmenu_saveas, Me.pic_cmenu_share, Me.pic_cmenu_browse, Me.pic_cmenu_copyloc, Me.MenuItem36, Me.pic_cmenu_hide, Me.pic_cmenu_lower, Me.pic_cmenu_raise, Me.MenuItem40, Me.pic_cmenu_filterhost})
        Me.menu_picmenu.Text = "&Picture"
        '
        'pic_cmenu_saveas
        '
        Me.pic_cmenu_saveas.Index = 0
        Me.pic_cmenu_saveas.Text = "&Save As ..."
        '
        'pic_cmenu_share
        '
        Me.pic_cmenu_share.Index = 1
        Me.pic_cmenu_share.Text = "Sha&re It"
        '
        'pic_cmenu_browse
        '
        Me.pic_cmenu_browse.Index = 2
        Me.pic_cmenu_browse.Text = "&Browse"
        '
        'pic_cmenu_copyloc
        '
        Me.pic_cmenu_copyloc.Index = 3
        Me.pic_cmenu_copyloc.Text = "&Copy URL to Clipboard"
        '
        'MenuItem36
        '
        Me.MenuItem36.Index = 4
        Me.MenuItem36.Text = "-"
        '
        'pic_cmenu_hide
        '
        Me.pic_cmenu_hide.Index = 5
        Me.pic_cmenu_hide.Text = "&Hide"
        '
        'pic_cmenu_lower
        '
        Me.pic_cmenu_lower.Index = 6
        Me.pic_cmenu_lower.Text = "&Lower"
        '
        'pic_cmenu_raise
        '
        Me.pic_cmenu_raise.Index = 7
        Me.pic_cmenu_raise.Text = "&Raise"
        '
        'MenuItem40
        '
        Me.MenuItem40.Index = 8
        Me.MenuItem40.Text = "-"
        '
        'pic_cmenu_filterhost
        '
        Me.pic_cmenu_filterhost.Index = 9
        Me.pic_cmenu_filterhost.Text = "&Filter This Host"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.MenuItem14, Me.MenuItem26, Me.pic_cmenu_enablefilts, Me.pic_cmenu_editfilter, Me.MenuItem29, Me.menu_debug})
        Me.MenuItem6.Text = "&Options"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_minpic_any, Me.menu_minpic_100, Me.menu_minpic_200, Me.menu_minpic_320, Me.menu_minpic_640, Me.menu_minpic_800, Me.menu_minpic_1024})
        Me.MenuItem7.Text = "M&inimum Picture Size"
        '
        'menu_minpic_any
        '
        Me.menu_minpic_any.Index = 0
        Me.menu_minpic_any.Text = "Any"
        '
        'menu_minpic_100
        '
        Me.menu_minpic_100.Index = 1
        Me.menu_minpic_100.Text = "100x100"
        '
        'menu_minpic_200
        '
        Me.menu_minpic_200.Index = 2
        Me.menu_minpic_200.Text = "200x200"
        '
        'menu_minpic_320
        '
        Me.menu_minpic_320.Index = 3
        Me.menu_minpic_320.Text = "320x240"
        '
        'menu_minpic_640
        '
        Me.menu_minpic_640.Index = 4
        Me.menu_minpic_640.Text = "640x480"
        '
        'menu_minpic_800
        '
        Me.menu_minpic_800.Index = 5
        Me.menu_minpic_800.Text = "800x600"
        '
        'menu_minpic_1024
        '
        Me.menu_minpic_1024.Index = 6
        Me.menu_minpic_1024.Text = "1024x768"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 1
        Me.MenuItem14.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_maxpic_any, Me.menu_maxpic_640, Me.menu_maxpic_800, Me.menu_maxpic_1024, Me.menu_maxpic_1280, Me.menu_maxpic_1600, Me.menu_maxpic_1900})
        Me.MenuItem14.Text = "M&aximum Picture Size"
        '
        'menu_maxpic_any
        '
        Me.menu_maxpic_any.Index = 0
        Me.menu_maxpic_any.Text = "Any"
        '
        'menu_maxpic_640
        '
        Me.menu_maxpic_640.Index = 1
        Me.menu_maxpic_640.Text = "640x480"
        '
        'menu_maxpic_800
        '
        Me.menu_maxpic_800.Index = 2
        Me.menu_maxpic_800.Text = "800x600"
        '
        'menu_maxpic_1024
        '
        Me.menu_maxpic_1024.Index = 3
        Me.menu_maxpic_1024.Text = "1024x768"
        '
        'menu_maxpic_1280
        '
        Me.menu_maxpic_1280.Index = 4
        Me.menu_maxpic_1280.Text = "1280x1024"
        '
        'menu_maxpic_1600
        '
        Me.menu_maxpic_1600.Index = 5
        Me.menu_maxpic_1600.Text = "1600x1200"
        '
        'menu_maxpic_1900
        '
        Me.menu_maxpic_1900.Index = 6
        Me.menu_maxpic_1900.Text = "1900x1200"
        '
        'MenuItem26
        '
        Me.MenuItem26.Index = 2
        Me.MenuItem26.Text = "-"
        '
        'pic_cmenu_enablefilts
        '
        Me.pic_cmenu_enablefilts.Index = 3
        Me.pic_cmenu_enablefilts.Text = "&Enable Filters"
        '
        'pic_cmenu_editfilter
        '
        Me.pic_cmenu_editfilter.Index = 4
        Me.pic_cmenu_editfilter.Text = "Edit &Filters"
        '
        'MenuItem29
        '
        Me.MenuItem29.Index = 5
        Me.MenuItem29.Text = "-"
        '
        'menu_debug
        '
        Me.menu_debug.Index = 6
        Me.menu_debug.Text = "&Debug Mode"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menu_about, Me.menu_faq, Me.logo_menu_forums, Me.menu_website})
        Me.MenuItem2.Text = "&Help"
        '
        'menu_about
        '
        Me.menu_about.Index = 0
        Me.menu_about.Text = "&About"
        '
        'menu_faq
        '
        Me.menu_faq.Index = 1
        Me.menu_faq.Text = "&FAQ"
        '
        'logo_menu_forums
        '
        Me.logo_menu_forums.Index = 2
        Me.logo_menu_forums.Text = "F&orums"
        '
        'menu_website
        '
        Me.menu_website.Index = 3
        Me.menu_website.Text = "&Website"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 5
        Me.MenuItem3.Text = "-"
        '
        'menu_exit
        '
        Me.menu_exit.Index = 6
        Me.menu_exit.Text = "&Exit"
        '
        'bytesbox
        '
        Me.bytesbox.BackColor = System.Drawing.Color.Black
        Me.bytesbox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.bytesbox.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bytesbox.ForeColor = System.Drawing.Color.Silver
        Me.bytesbox.ItemHeight = 11
        Me.bytesbox.Location = New System.Drawing.Point(0, 256)
        Me.bytesbox.Name = "bytesbox"
        Me.bytesbox.Size = New System.Drawing.Size(336, 11)
        Me.bytesbox.TabIndex = 9
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(740, 440)
        Me.Controls.Add(Me.bytesbox)
        Me.Controls.Add(Me.logo)
        Me.Controls.Add(Me.temp_picbox)
        Me.Controls.Add(Me.outDrop)
        Me.ForeColor = System.Drawing.SystemColors.Desktop
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
