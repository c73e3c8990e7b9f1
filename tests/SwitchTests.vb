''' <summary>
''' Starts Spigot with a preview or settings switch and checks that each run exits within 15 seconds
''' and writes no log, the settings run only after its dialog gets Return.
''' </summary>
Public Class SwitchTests
    <Fact>
    Public Sub PreviewExitsAtOnceWithoutLog()
        Using s As Spigot = New Spigot().Start(Nothing, "/p")
            Assert.True(s.Process.WaitForExit(15000))
            Assert.False(File.Exists(Spigot.LogFile))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsSwitchShowsNoSettingsThenEnds()
        Using s As Spigot = New Spigot().Start(Nothing, "/c:1234")
            Dim box As String = Window("No Settings")
            ' Checked before the key press, so the exit awaited below follows the Return sent to
            ' the dialog.
            Assert.False(s.Process.HasExited)
            Xdotool("key --window " & box & " Return")
            Assert.True(s.Process.WaitForExit(15000))
            Assert.False(File.Exists(Spigot.LogFile))
        End Using
    End Sub
End Class
