''' <summary>
''' Checks the size, filter and debug options. Most tests run Form1 in process, where Running's
''' settings action seeds the store before the form loads. One test drives a separate spigot.exe
''' with xdotool and reads the XML store Mono writes under that process's HOME. Results are checked
''' through the checked menu items, the log list, the pages the web served and the BadWords and
''' Options settings.
''' </summary>
Public Class OptionsTests
    ''' <summary>
    ''' Reads the texts of the checked items under the menu field named by group, on the form's
    ''' thread.
    ''' </summary>
    Private Shared Function Checked(ByVal r As Running, ByVal group As String) As String()
        Return r.Get(Function() r.Item(group).MenuItems.Cast(Of MenuItem)().Where(Function(m) m.Checked).Select(Function(m) m.Text).ToArray())
    End Function

    <Fact>
    Public Sub SizeMenusCheckOneItemPerGroupAndRejectPicturesOutside()
        Using web As New Web()
            web.Page("http://pages.example/index.html", "small.gif", "big.gif")
            web.Picture("http://pages.example/small.gif", 200, 150)
            web.Picture("http://pages.example/big.gif", 700, 500)
            Using r As New Running(web)
                ' Before any click, the minimum size group has only its default, 100x100, checked.
                Assert.Equal({"100x100"}, Checked(r, "MenuItem7"))
                r.Click("menu_minpic_320")
                r.Click("menu_maxpic_640")
                Assert.Equal({"320x240"}, Checked(r, "MenuItem7"))
                Assert.Equal({"640x480"}, Checked(r, "MenuItem14"))
                ' 200x150 passes the default minimum of 100x100 but not the new 320x240, so it is
                ' rejected only after the click above.
                r.WaitLog("rejecting http://pages.example/small.gif (200x150)")
                ' 700x500 fits within the default maximum but exceeds 640x480.
                r.WaitLog("rejecting http://pages.example/big.gif (700x500)")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EnableFiltersKeepsUrlsWithAFilterWordUnfetched()
        Using web As New Web()
            web.Page("http://pages.example/index.html", "fine.gif", "NoThanks.gif")
            web.Picture("http://pages.example/fine.gif", 200, 150)
            web.Picture("http://pages.example/NoThanks.gif", 200, 150)
            ' The seeded word is "nothanks" while the URL says "NoThanks.gif", so the unfetched
            ' assertion below expects the match to ignore case.
            Using r As New Running(web, Sub() SaveSetting("WebSpigot", "BadWords", "0", "nothanks"))
                ' Filters start off, so this click turns them on.
                r.Click("pic_cmenu_enablefilts")
                r.WaitLog("got http://pages.example/fine.gif")
                ' The page is requested at least three times while filters are on, so the absence
                ' of NoThanks.gif below is not just a matter of timing.
                Wait(Function() web.Served().Count(Function(a) a.EndsWith("index.html")) >= 3, "three visits")
                Assert.DoesNotContain("http://pages.example/NoThanks.gif", web.Served())
                r.Click("pic_cmenu_enablefilts")
                ' Turning filters off again lets the same link through on a later visit.
                Wait(Function() web.Served().Contains("http://pages.example/NoThanks.gif"), "the unfiltered fetch")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EditFiltersSavesTheWordsFromZeroAndTheMainWindowReloadsThem()
        Using web As New Web()
            web.Page("http://pages.example/index.html")
            Using r As New Running(web, Sub()
                                            SaveSetting("WebSpigot", "BadWords", "0", "alpha")
                                            SaveSetting("WebSpigot", "BadWords", "1", "beta")
                                            SaveSetting("WebSpigot", "BadWords", "2", "gamma")
                                        End Sub)
                ' The Filters dialog is modal, so the click is queued; a synchronous Invoke would
                ' not return until the dialog closed.
                r.Click("pic_cmenu_editfilter", later:=True)
                Dim dialog As Filters = Nothing
                Wait(Function()
                         dialog = r.Get(Function() Application.OpenForms.OfType(Of Filters)().FirstOrDefault())
                         Return dialog IsNot Nothing
                     End Function, "the Filters dialog")
                Dim words As ListBox = CType(Member(dialog, "badwords"), ListBox)
                Dim add As Action(Of String) = Sub(word)
                                                   CType(Member(dialog, "addbox"), TextBox).Text = word
                                                   CType(Member(dialog, "addbut"), Button).PerformClick()
                                               End Sub
                Dim del As Action(Of String) = Sub(word)
                                                   words.SelectedItem = word
                                                   CType(Member(dialog, "delbut"), Button).PerformClick()
                                               End Sub
                ' The dialog's controls belong to the form's thread, so every edit runs inside one
                ' Do.
                r.Do(Sub()
                         CType(Member(dialog, "enablefilts"), CheckBox).Checked = True
                         ' An empty word is not added; the list keeps its 3 seeded words.
                         add("")
                         Assert.Equal(3, words.Items.Count)
                         add("delta")
                         del("alpha")
                         del("beta")
                         ' Queued rather than clicked inside this step, so OK is handled after the
                         ' step has returned.
                         dialog.BeginInvoke(New Action(AddressOf CType(Member(dialog, "okbut"), Button).PerformClick))
                     End Sub)
                Wait(Function() r.Get(Function() Application.OpenForms.OfType(Of Filters)().Count() = 0), "the dialog to close")
                ' Starting from alpha, beta, gamma, adding delta and deleting alpha and beta
                ' leaves delta and gamma under keys 0 and 1. Key 2 reads empty, so the old third
                ' word does not linger.
                Assert.Equal({"delta", "gamma", ""}, {0, 1, 2}.Select(Function(i) GetSetting("WebSpigot", "BadWords", CStr(i), "")))
                Assert.Equal({"delta", "gamma"}, r.FilterWords())
                ' Enabling filters in the dialog must also check the menu item.
                Assert.True(r.Get(Function() r.Item("pic_cmenu_enablefilts").Checked))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DebugModeShowsAndHidesTheLogLists()
        Using web As New Web()
            web.Page("http://pages.example/index.html", "gone.gif")
            ' As .NET does under a debugger: a list touched from a web callback's thread throws.
            Control.CheckForIllegalCrossThreadCalls = True
            Using r As New Running(web)
                ' The triple is the visibility of outDrop, the visibility of bytesbox, and the
                ' debug menu check, all read on the form's thread.
                Dim lists As Func(Of Boolean()) = Function() r.Get(Function() {CType(Member(r.Form, "outDrop"), ListBox).Visible, CType(Member(r.Form, "bytesbox"), ListBox).Visible, r.Item("menu_debug").Checked})
                Assert.Equal({False, False, False}, lists())
                r.Click("menu_debug")
                Assert.Equal({True, True, True}, lists())
                ' Clearing the log ensures the awaited line was written after debug mode came on.
                r.Do(Sub() CType(Member(r.Form, "outDrop"), ListBox).Items.Clear())
                ' gone.gif has no file, so the web answers 404 and the request is expected to log
                ' this error line.
                r.WaitLog("response_callback: error")
                r.Click("menu_debug")
                Assert.Equal({False, False, False}, lists())
            End Using
        End Using
    End Sub

    ''' <summary>Options chosen from the menu of a running saver are saved on close and load at the next start.</summary>
    <Fact>
    Public Sub OptionsChosenInTheMenuComeBackAtTheNextStart()
        ' Spigot runs its own process with its own HOME, so its settings live in an XML store that
        ' the test reads and writes directly.
        Using web As New Web(), s As New Spigot()
            web.Page("http://pages.example/index.html")
            ' The filter word is written into the store before start, so the process loads it.
            s.SetSetting("BadWords", "0", "kept")
            s.Start(web)
            s.WaitLog("started as")
            Window("WebSpigot")
            ' The menus are clicked at fixed screen points, so the window is given time to settle
            ' first.
            Thread.Sleep(1500)
            ' These three menu walks are expected to produce the Options values asserted after
            ' exit.
            s.Menu("340 357", "450 357", "600 414")
            s.Menu("340 357", "450 401")
            s.Menu("340 357", "450 445")
            s.Key("Escape")
            Assert.True(s.Process.WaitForExit(10000))
            ' EnableFilters is stored as "True" but DebugMode as "1".
            Assert.Equal({"320", "240", "1024", "True", "1"}, {"MinPicWidth", "MinPicHeight", "MaxPicWidth", "EnableFilters", "DebugMode"}.Select(Function(n) s.Setting("Options", n)))

            ' The values the process saved are copied into this process's settings store, so Form1
            ' here loads what the other process wrote.
            Using r As New Running(web, Sub()
                                            For Each name As String In {"MinPicWidth", "MinPicHeight", "MaxPicWidth", "MaxPicHeight", "EnableFilters", "DebugMode"}
                                                SaveSetting("WebSpigot", "Options", name, s.Setting("Options", name))
                                            Next
                                            SaveSetting("WebSpigot", "BadWords", "0", s.Setting("BadWords", "0"))
                                        End Sub)
                Assert.Equal({"320x240"}, Checked(r, "MenuItem7"))
                Assert.Equal({"1024x768"}, Checked(r, "MenuItem14"))
                Assert.True(r.Get(Function() r.Item("pic_cmenu_enablefilts").Checked AndAlso r.Item("menu_debug").Checked AndAlso CType(Member(r.Form, "outDrop"), ListBox).Visible))
                ' The seeded filter word survived the other process's run and close.
                Assert.Equal({"kept"}, r.FilterWords())
            End Using
        End Using
    End Sub
End Class
