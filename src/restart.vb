Partial Public Class restart

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Private Sub okbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbut.Click
		' Only closes this dialog; restarting is left to the user.
		Me.Close()
	End Sub

	Private Sub restart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Set at load, replacing the designer's placeholder "Label1" text.
		reason.Text = "In order for WebSpigot to operate correctly on your version of the DotNet Framework, a configuration file was changed. Please restart WebSpigot to recognize these changes."
	End Sub
End Class
