''' <summary>
''' An About dialog that fills its labels at load with the product version, the runtime version and
''' a short description, closes itself from its button, and hands the text of its two link labels to
''' the Windows shell to open.
''' </summary>
Public Class about

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub about_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The product version and the runtime version from Environment.Version go on two separate
        ' lines of the same label, split by vbCrLf.
        versionLab.Text = "Version " & Application.ProductVersion & vbCrLf & "DotNet Version " & System.Environment.Version.ToString
        desclab.Text = "A Windows version of 'WebCollage', a similar screen saver for X-Windows."
        desclab.Text &= vbCrLf & vbCrLf & "Developed by Alex Morgan"
        desclab.Text &= vbCrLf & vbCrLf & "info@webspigot.example"

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub emaillink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles emaillink.LinkClicked
        ' Adding the "mailto:" prefix makes Process.Start open the default mail client with the
        ' label's text as the recipient.
        Process.Start("mailto:" & emaillink.Text)
    End Sub

    Private Sub sitelink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles sitelink.LinkClicked
        ' The label text is passed unchanged, so it must be something the shell can open directly,
        ' such as a web address.
        Process.Start(sitelink.Text)
    End Sub
End Class
