Public Class CommandsTests
    Private Shared Function TwoPictures() As Web
        Dim web As New Web()
        web.Page("http://pages.example/p/index.html", "one.gif", "http://pics.example/two%20b.gif")
        web.Picture("http://pages.example/p/one.gif", 300, 200, "Red")
        web.Picture("http://pics.example/two%20b.gif", 200, 300, "Blue")
        Return web
    End Function

    <Fact>
    Public Sub TabBringsTheNextShownPictureToTheFrontAndWraps()
        Using web As Web = TwoPictures(), r As New Running(web)
            Dim slots As List(Of Tuple(Of PictureBox, String)) = r.WaitShown(2)
            Dim saver As String = Window("WebSpigot")
            ' Child index 0 is the front of the form's z-order. The sequence 1, 0, 1 shows that
            ' each Tab moves to the next slot and then wraps from the last slot back to the first.
            For Each expected As Integer In {1, 0, 1}
                Xdotool("key --window " & saver & " Tab")
                ' The key goes through the X server and is handled asynchronously, so the test
                ' polls for up to 5 s instead of asserting at once.
                Wait(Function() r.Front(slots(expected).Item1) = 0, "slot " & expected & " in front", 5)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ClearScreenHidesEveryPictureAndDeletesItsFile()
        Using web As Web = TwoPictures(), r As New Running(web)
            Dim slots As List(Of Tuple(Of PictureBox, String)) = r.WaitShown(2)
            ' Both boxes start visible with their temp files present, so the assertion after the
            ' click shows a real change.
            Assert.All(slots, Sub(s) Assert.True(s.Item1.Visible AndAlso File.Exists(s.Item2)))
            r.Click("logo_menu_cls")
            Assert.All(slots, Sub(s) Assert.False(s.Item1.Visible OrElse File.Exists(s.Item2)))
        End Using
    End Sub

    <Fact>
    Public Sub HoverShowsThePicturesUrlAndSize()
        Using web As Web = TwoPictures(), r As New Running(web)
            r.WaitShown(2)
            Dim one As PictureBox = r.Picture("one.gif")
            ' The box is raised first so the other picture cannot cover its center, and the center
            ' is turned into screen coordinates for xdotool; both steps run on the form's thread.
            Dim center As Point = r.Get(Function()
                                            one.BringToFront()
                                            Return one.PointToScreen(New Point(one.Width \ 2, one.Height \ 2))
                                        End Function)
            Xdotool("mousemove " & center.X & " " & center.Y)
            Dim tip As ToolTip = CType(Member(r.Form, "g_tooltip"), ToolTip)
            ' The tooltip text is expected as the URL, " ::: ", then width x height: 300x200 for
            ' one.gif.
            Wait(Function() r.Get(Function() tip.GetToolTip(one)) = "http://pages.example/p/one.gif ::: 300x200", "the tooltip", 10)
        End Using
    End Sub

    <Fact>
    Public Sub PictureMenuActsOnTheChosenPicture()
        Using web As Web = TwoPictures(), r As New Running(web)
            r.WaitShown(2)
            Dim one As PictureBox = r.Picture("one.gif"), two As PictureBox = r.Picture("two%20b.gif")
            ' Calling the private MouseDown handler directly picks the picture that the following
            ' picture-menu items are expected to act on, with no real click needed.
            Dim choose As Action(Of PictureBox) = Sub(pb) r.Do(Sub() [Call](r.Form, "pic_MouseDown", pb, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))

            choose(two)
            ' The Popup handler runs before the menu texts are read, because they are expected to
            ' name the chosen picture.
            r.Do(Sub() [Call](r.Form, "logo_menu_Popup", r.Form, EventArgs.Empty))
            Dim items As Menu.MenuItemCollection = r.Item("menu_picmenu").MenuItems
            Assert.Equal("Save two b.gif", items(0).Text)
            Assert.Equal("Filter pics.example", items(items.Count - 1).Text)

            r.Click("pic_cmenu_copyloc")
            Assert.Equal("http://pics.example/two%20b.gif", Run("xclip", "-o -selection clipboard"))
            r.Click("pic_cmenu_lower")
            ' Lowering sends the box to the back, the last child index, which is Count - 1.
            Assert.Equal(r.Get(Function() r.Form.Controls.Count) - 1, r.Front(two))
            r.Click("pic_cmenu_raise")
            Assert.Equal(0, r.Front(two))
            r.Click("pic_cmenu_filterhost")
            Assert.False(two.Visible)
            ' Running emptied the settings store at start, so the host filter is expected as word
            ' 0.
            Assert.Equal("pics.example", GetSetting("WebSpigot", "BadWords", "0"))

            choose(one)
            r.Click("pic_cmenu_hide")
            Assert.False(one.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsCopiesThePicturesFile()
        Using web As Web = TwoPictures(), r As New Running(web)
            r.WaitShown(2)
            Dim one As PictureBox = r.Picture("one.gif")
            Dim target As String = Path.Combine(NewFolder(), "kept.gif")
            r.Do(Sub() [Call](r.Form, "pic_MouseDown", one, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
            ' later:=True because the Save As dialog would block a synchronous Invoke until it
            ' closed.
            r.Click("pic_cmenu_saveas", later:=True)
            Dim dialog As String = Window("Save As")
            Xdotool("type --window " & dialog & " --delay 20 """ & target & """")
            Xdotool("key --window " & dialog & " Return")
            Wait(Function() File.Exists(target), "the saved file")
            ' The saved file must match the chosen slot's temp file byte for byte.
            Assert.Equal(File.ReadAllBytes(r.Slots().First(Function(s) s.Item1 Is one).Item2), File.ReadAllBytes(target))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsVersionsAndDescription()
        ' The About form needs neither the web nor a Running form; it is created and shown on the
        ' test thread.
        Using f As New about()
            f.Show()
            Assert.Equal("Version " & Application.ProductVersion & vbCrLf & "DotNet Version " & Environment.Version.ToString(), CType(Member(f, "versionLab"), Label).Text)
            Assert.StartsWith("A Windows version of 'WebCollage'", CType(Member(f, "desclab"), Label).Text)
        End Using
    End Sub
End Class
