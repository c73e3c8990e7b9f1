Public Class ScreenSaverTests
    <Fact>
    Public Sub FollowsLinksAndShowsAcceptedPictures()
        Using web As New Web(), s As New Spigot()
            ' The links mix a relative picture, absolute pictures on another host, a banner-sized
            ' picture, a text file named .jpg, and a name with ";" that must never be requested.
            web.Page("http://pages.example/g/index.html", "a.jpg", "http://pics.example/b.gif", "http://pics.example/ad.gif", "fake.jpg", "x;y.jpg")
            web.Picture("http://pages.example/g/a.jpg", 320, 240)
            web.Picture("http://pics.example/b.gif", 200, 150)
            ' Its height of 60 is below the default minimum of 100, so it is rejected.
            web.Picture("http://pics.example/ad.gif", 468, 60)
            web.Put("http://pages.example/g/fake.jpg", "not a picture, only text")
            s.Start(web)
            s.WaitLog("started as .*spigot\.exe")
            s.WaitLog("location http://pages\.example/g/index\.html")
            s.WaitLog("got http://pages\.example/g/a\.jpg \(320x240\)")
            s.WaitLog("got http://pics\.example/b\.gif \(200x150\)")
            s.WaitLog("rejecting http://pics\.example/ad\.gif \(468x60\)")
            ' Group 1 captures the temp path the fake picture was downloaded to.
            Dim fake As String = s.WaitLog("get #\d: http://pages\.example/g/fake\.jpg -> (\S+)").Groups(1).Value
            ' The first 64 bytes of the download are logged as text, showing it is not an image.
            s.WaitLog("looks_like_image: or not, 64 bytes @ 0 \[ not\.a\.picture")
            ' The rejected download's temp file must be removed within 5 s.
            Wait(Function() Not File.Exists(fake), "the rejected download's temp file to be deleted", 5)
            Assert.Contains("http://pages.example/g/fake.jpg", web.Served())
            Assert.DoesNotContain(web.Served(), Function(a) a.Contains(";"))
        End Using
    End Sub

    <Fact>
    Public Sub SizeLimitsRejectTallSmallAndHugePicturesUnlessAny()
        Using web As New Web(), s As New Spigot()
            web.Page("http://pages.example/index.html", "tall.gif", "small.gif", "huge.gif")
            ' Against the default limits of 100x100 to 1024x768, the width of 60 is too small,
            ' 50x50 is too small in both sides, and 1100x800 is too large in both.
            web.Picture("http://pages.example/tall.gif", 60, 468)
            web.Picture("http://pages.example/small.gif", 50, 50)
            web.Picture("http://pages.example/huge.gif", 1100, 800)
            s.Start(web)
            s.WaitLog("rejecting http://pages\.example/tall\.gif \(60x468\)")
            s.WaitLog("rejecting http://pages\.example/small\.gif \(50x50\)")
            s.WaitLog("rejecting http://pages\.example/huge\.gif \(1100x800\)")
            ' The process is killed before the store is edited, so the restart reads the new
            ' values.
            s.Dispose()

            For Each name As String In {"MinPicWidth", "MinPicHeight", "MaxPicWidth", "MaxPicHeight"}
                ' With all four limits at 0, the restarted run is expected to accept any size.
                s.SetSetting("Options", name, 0)
            Next
            s.Start(web)
            s.WaitLog("got http://pages\.example/small\.gif \(50x50\)")
            s.WaitLog("got http://pages\.example/huge\.gif \(1100x800\)")
        End Using
    End Sub

    <Fact>
    Public Sub EscapeClosesSavesOptionsAndEnds()
        Using web As New Web(), s As New Spigot()
            s.Start(web)
            s.WaitLog("started as")
            s.Key("Escape")
            Assert.True(s.Process.WaitForExit(10000))
            ' The store is fresh, so these values are the defaults saved at close.
            Assert.Equal("100", s.Setting("Options", "MinPicWidth"))
            Assert.Equal("768", s.Setting("Options", "MaxPicHeight"))
            Assert.Equal("False", s.Setting("Options", "EnableFilters"))
            Assert.Equal("0", s.Setting("Options", "DebugMode"))
        End Using
    End Sub

    <Fact>
    Public Sub EscapeStillClosesAfterEditFiltersClosesWithEnter()
        Using web As New Web(), s As New Spigot()
            web.Page("http://pages.example/index.html")
            s.Start(web)
            s.WaitLog("started as")
            Window("WebSpigot")
            Thread.Sleep(1500)
            ' This walk is expected to open a window titled Options; Return is sent to it.
            s.Menu("340 357", "450 419")
            Dim dialog As String = Window("Options")
            Thread.Sleep(700)
            ' Focus comes first, so the Return key reaches the dialog.
            Xdotool("windowfocus " & dialog)
            Xdotool("key --window " & dialog & " Return")
            ' The run polls until no window named Filters remains before sending Escape.
            Wait(Function() Run("xdotool", "search --name ^Filters$") = "", "the Filters dialog to close")
            s.Key("Escape")
            Assert.True(s.Process.WaitForExit(10000))
        End Using
    End Sub
End Class
