' A full-screen form keeps fetching a random start page, pulls .jpg and .gif links out of it,
' downloads one at random to a temp file and, if the file passes header, size, visited and filter
' checks, shows it at a random spot in one of 20 picture slots. Control lives in pump, a polling
' loop started from Form1_Load that handles one g_state per 50 ms pass and runs window messages
' itself until Form1_Closing clears g_running. Downloads are asynchronous: get_url starts a
' request, then response_callback and read_callback run on pool threads, fill
' g_global_location_hdr, g_global_data or the file at g_tfn, and move g_state on for pump to see.
' read_callback chooses where bytes go from g_state, so each state is set before its request goes
' out. Mouse, key and context-menu handlers act on the slot in g_histptr, and options and filter
' words are kept with SaveSetting and GetSetting.
Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Three start pages. AV_URL and YA_URL are expected to answer with a redirect whose Location
    ''' header names the page to scan, while LJ_URL's own body is scanned; STATE_GET_HEADER and
    ''' STATE_FIND_MATCHES branch on which of the three start_url holds.
    ''' </summary>
    Private Const AV_URL As String = "http://www.altavista.com/image/randomlink"
    Private Const LJ_URL As String = "http://www.livejournal.com/stats/latest-img.bml"
    Private Const YA_URL As String = "http://random.yahoo.com/fast/ryl"
    ''' <summary>
    ''' Highest slot index, not a count: hist_pi(MAX_PICS) gives 20 slots, 0 through 19, and pump
    ''' wraps g_curhpb once it passes 19.
    ''' </summary>
    Private Const MAX_PICS As Integer = 19
    ''' <summary>
    ''' Applied to ServicePointManager.DefaultConnectionLimit in Form1_Load, raising the limit on
    ''' simultaneous connections per host.
    ''' </summary>
    Private Const MAX_CONNECTIONS As Integer = 250
    ''' <summary>
    ''' STATE_GET_IMAGE gives up on a page once tries exceeds this, so a page gets at most three
    ''' failed picks (an invalid URL or a rejected image) before a new start page is rolled.
    ''' </summary>
    Private Const MAX_TRIES_PER_SITE As Integer = 2
    ''' <summary>
    ''' Milliseconds. Used as the request timeout and, divided by 1000, as the idle limit in seconds
    ''' for the header and page waits; the image wait allows twice as long, 15 seconds.
    ''' </summary>
    Private Const CONNECT_TIMEOUT As Integer = 7500
    Private Const SCREEN_PADDING As Integer = 10
    ''' <summary>
    ''' Bytes asked for in each BeginRead on a response stream, in both response_callback and
    ''' read_callback.
    ''' </summary>
    Private Const BUFFER_SIZE As Integer = 1024

    ''' <summary>
    ''' States of the pump loop. The usual path is INIT, GET_HEADER, WAIT_HEADER (skipped for
    ''' LJ_URL), WAIT_PAGE, FIND_MATCHES, GET_IMAGE, WAIT_IMAGE, GOT_IMAGE, SLEEP and back to INIT;
    ''' failures and timeouts drop back to INIT.
    ''' </summary>
    Public Enum pump_states
        STATE_INIT = 0
        STATE_GET_HEADER = 1
        STATE_WAIT_HEADER = 2
        STATE_WAIT_PAGE = 3
        STATE_FIND_MATCHES = 4
        STATE_GET_IMAGE = 5
        STATE_GOT_IMAGE = 6
        STATE_WAIT_IMAGE = 7
        STATE_SLEEP = 8
    End Enum

    ''' <summary>
    ''' Slot in hist_pi that the next accepted picture fills. It runs from 0 up to MAX_PICS + 1, and
    ''' STATE_GOT_IMAGE wraps it to 0 and clears every slot once it passes MAX_PICS.
    ''' </summary>
    Private g_curhpb As Integer
    ''' <summary>
    ''' Text of the scanned page, appended by read_callback when a non-image response ends and
    ''' polled by STATE_WAIT_PAGE; pump clears it before each start page and before each redirected
    ''' fetch.
    ''' </summary>
    Private g_global_data As String

    ''' <summary>
    ''' Location header of the last response, set by response_callback on a pool thread and polled
    ''' by STATE_WAIT_HEADER; it is Nothing when the response had no such header.
    ''' </summary>
    Private g_global_location_hdr As String
    ''' <summary>
    ''' Shared between pump and the web callbacks: pump moves it through most states, read_callback
    ''' moves WAIT_IMAGE to GOT_IMAGE, and either callback drops it to INIT on an error.
    ''' </summary>
    Private g_state As Integer = pump_states.STATE_INIT
    ''' <summary>
    ''' Counts how many times all slots have been filled and then cleared; shown in every log line.
    ''' </summary>
    Private g_passes As Integer = 0
    ''' <summary>
    ''' Idle timer for the wait states. Besides pump, response_callback and every received chunk
    ''' reset it, so the timeouts measure time without data rather than total download time.
    ''' </summary>
    Private g_starttime As Date
    ''' <summary>
    ''' Slot chosen by the last picture click or Tab press; the picture context-menu handlers act on
    ''' hist_pi(g_histptr).
    ''' </summary>
    Private g_histptr As Integer
    ''' <summary>
    ''' Temp file receiving the current image download; read_callback appends to it while g_state is
    ''' STATE_WAIT_IMAGE. Emptied once a slot takes over the file.
    ''' </summary>
    Private g_tfn As String = ""
    Private g_logfile As String = ""
    ''' <summary>
    ''' Bytes received for the current request, shown in the bytesbox line on every pass; reset at
    ''' INIT and at each image attempt.
    ''' </summary>
    Private g_bytesread As Integer = 0
    ''' <summary>
    ''' One letter naming the start page of the current round, shown in each log line.
    ''' </summary>
    Private g_start_tag As String = ""
    Private g_last_sfdir As String = ""
    ''' <summary>
    ''' Set when the context menu pops up. The next mouse-down on the form or a picture only clears
    ''' it, so the click that dismisses the menu does not also close the form or select a picture.
    ''' </summary>
    Private g_menu_up As Boolean = False
    Private g_tooltip As New ToolTip

    ''' <summary>
    ''' One display slot: the picture box, the stream its image was decoded from and the temp file
    ''' holding the downloaded bytes. The stream stays open while the image is shown; hide_pictures
    ''' closes it and deletes the file.
    ''' </summary>
    Private Structure pic_info
        Dim pb As PictureBox
        Dim stream As FileStream
        Dim filename As String
    End Structure

    Private hist_pi(MAX_PICS) As pic_info
    ''' <summary>
    ''' URLs of accepted images, at most 1000 with the oldest dropped first, so a recently shown
    ''' picture is not accepted again.
    ''' </summary>
    Private visited As ListBox

    ''' <summary>
    ''' Characters that make valid_url refuse any URL containing one of them.
    ''' </summary>
    Private bad_url_chars() As Char

    ''' <summary>
    ''' Running totals behind the reject percentage in log lines: valid_url counts every non-empty
    ''' URL it checks, and STATE_GOT_IMAGE counts each downloaded image it keeps or rejects.
    ''' </summary>
    Private Structure pic_stats
        Dim accepts As Long
        Dim rejects As Long
    End Structure

    Private stats As pic_stats


    'Form life cycle

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs the whole program: sets up the log, options, filter characters and the 20 picture
        ' slots, then calls pump, which returns only after g_running is cleared, and afterwards
        ' tears down and ends the process.
        Dim i As Integer
        Dim b As String

        Me.Hide()

        stats.accepts = 0
        stats.rejects = 0

        g_last_sfdir = Application.StartupPath
        ' The log is recreated each run: the old file is deleted and write_outbox appends to a new
        ' one. A failed delete is ignored.
        g_logfile = Application.StartupPath & "\spigot.log"
        On Error Resume Next
        File.Delete(g_logfile)
        On Error GoTo 0

        bad_words = New ListBox
        visited = New ListBox

        ' Must come after bad_words is created, since load_options ends by filling it through
        ' load_badwords.
        load_options()

        ReDim bad_url_chars(4)
        bad_url_chars(0) = Chr(&H5C)
        bad_url_chars(1) = Chr(60)
        bad_url_chars(2) = Chr(62)
        bad_url_chars(3) = Chr(35)
        bad_url_chars(4) = Chr(59)

        ' The two debug lists are visible only in debug mode; menu_debug_Click toggles the same
        ' pair.
        outDrop.Visible = opts.debug_mode
        bytesbox.Visible = opts.debug_mode

        write_outbox("WebSpigot V" & Application.ProductVersion & " (" & _
            Environment.Version.Major & "." & _
            Environment.Version.Minor & "." & _
            Environment.Version.Revision & " build " & _
            Environment.Version.Build & ")")
        b = "started as " & Application.ExecutablePath
        If (UBound(args) >= 0) Then b = b & " " & args(0)
        write_outbox(b)

        opts.screen_saver = True

        dim_logo()

        With Me
            .TopMost = False
            .Text = "WebSpigot"

            .Width = opts.w
            .Height = opts.h
            .Left = opts.l
            .Top = opts.t

            .FormBorderStyle = FormBorderStyle.None
            .WindowState = FormWindowState.Maximized
        End With

        ' Every slot's picture box is created hidden with the same handlers and context menu;
        ' pic_MouseDown later finds the clicked slot by comparing Tag values.
        g_curhpb = 0
        For i = 0 To UBound(hist_pi)
            With hist_pi(i)
                .pb = New PictureBox
                With .pb
                    AddHandler .MouseHover, AddressOf pic_hover
                    AddHandler .MouseDown, AddressOf pic_MouseDown
                    .ContextMenu = logo_menu
                    Me.Controls.Add(hist_pi(i).pb)
                    .SizeMode = PictureBoxSizeMode.StretchImage
                    .Visible = False
                End With
            End With
        Next i

        ' Set before the first request is made, since the default limit applies to connection
        ' points created afterwards.
        ServicePointManager.DefaultConnectionLimit = MAX_CONNECTIONS

        ' pump loops while g_running is True; Form1_Closing clears it.
        g_running = True

        Me.Show()
        ' Blocks here until the form is closed; pump keeps the UI alive through
        ' Application.DoEvents.
        pump()

        ' Runs only after pump has returned, during shutdown.
        For i = 1 To UBound(hist_pi)
            Me.Controls.Remove(hist_pi(i).pb)
        Next i

        ' Writes the filter switch, picture size limits and debug flag back to the stored
        ' settings.
        save_options()
        ' The form was closed inside Load, where Mono's message loop misses the quit, so the
        ' process ends here.
        End
    End Sub

    ''' <summary>
    ''' Keeps the byte counter at the top left and the log list just below it, both slightly wider
    ''' than the form; layout errors are ignored.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        With outDrop
            bytesbox.Left = 0
            bytesbox.Top = 0
            .Top = bytesbox.Height + 5
            .Left = bytesbox.Left
            .Width = Me.Width + 20
            bytesbox.Width = .Width
        End With
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Closing only clears g_running; pump sees it on its next pass and returns to Form1_Load,
    ''' where the rest of the shutdown runs.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        g_running = False
    End Sub

    ''' <summary>
    ''' Space and Escape close the form. Tab raises the picture in the slot after g_histptr,
    ''' wrapping after the last slot.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        With e
            Select Case .KeyCode
                Case Keys.Space, Keys.Escape : Me.Close()
                Case Keys.Tab
                    Dim pb As PictureBox

                    g_histptr = g_histptr + 1
                    If g_histptr > UBound(hist_pi) Then g_histptr = 0

                    pb = hist_pi(g_histptr).pb
                    ' A hidden slot resets g_histptr to 0, so cycling wraps to the first picture
                    ' instead of walking through empty slots.
                    If pb.Visible Then
                        pb.BringToFront()
                    Else
                        g_histptr = 0
                        pb = hist_pi(g_histptr).pb
                        pb.BringToFront()
                    End If
                    pb = Nothing
            End Select
        End With
    End Sub 'Form1_KeyDown

    'the pump()
    Private Sub pump()
        ' Each pass handles one state, refreshes the byte line, sleeps 50 ms, hides the logo and
        ' runs Application.DoEvents so clicks, menus and the log lines the callbacks hand over get
        ' processed. tlist holds the candidate image URLs of the current page and listptr the one
        ' being fetched.
        Dim curlocation As String = ""
        Dim tlist As New ListBox

        Dim listptr As Integer = 0
        Dim site_roll As Integer = 0
        Dim tries As Integer = 0
        Dim start_url As String = ""

        Dim matches As Match
        Dim pagedata As String
        Dim r As Regex
        Dim ms As String

        Dim did_sleep As Integer = 0

        Dim rando As Random

        ' Seeded from the clock, masked to a non-negative Integer.
        rando = New Random(Now.Ticks And &H7FFFFFFF)

        Do While g_running
            Select Case (g_state)

                Case pump_states.STATE_INIT
                    g_global_data = ""
                    g_global_location_hdr = ""
                    curlocation = ""
                    g_state = pump_states.STATE_GET_HEADER
                    g_bytesread = 0

                    '72% of hits, 18% of hits, 10% of hits
                    site_roll = rando.Next(1, 100)
                    ' Random.Next(1, 100) returns 1 to 99, so 72 values pick AV_URL, 73 to 90 (18
                    ' values) pick YA_URL and 91 to 99 (9 values) pick LJ_URL.
                    If site_roll <= 72 Then
                        g_start_tag = "A"
                        start_url = AV_URL
                    ElseIf site_roll <= 90 Then
                        g_start_tag = "Y"
                        start_url = YA_URL
                    Else
                        g_start_tag = "L"
                        start_url = LJ_URL
                    End If

                ' brite_logo lights the logo for this pass and the bottom of the loop dims it, so
                ' the logo flickers while the pump is busy.
                Case pump_states.STATE_GET_HEADER
                    brite_logo()
                    g_starttime = Now()
                    get_url(start_url)

                    ' The redirect-style pages go on to STATE_WAIT_HEADER to read Location;
                    ' LJ_URL's body is itself the page to scan. The request has already been sent
                    ' above.
                    Select Case (start_url)
                        Case AV_URL, YA_URL : g_state = pump_states.STATE_WAIT_HEADER
                        Case LJ_URL : g_state = pump_states.STATE_WAIT_PAGE
                        Case Else : write_outbox("pump: STATE_GET_HEADER: invalid start_url " & start_url)
                    End Select

                Case pump_states.STATE_WAIT_HEADER
                    ' On a valid redirect, curlocation keeps everything up to and including the
                    ' last slash, so a location whose path is /a/b.html gives a base ending in
                    ' /a/, used later for relative links.
                    If valid_url(g_global_location_hdr) Then
                        curlocation = g_global_location_hdr.Substring(0, _
                            g_global_location_hdr.LastIndexOf("/") + 1)


                        write_outbox("location " & g_global_location_hdr)
                        g_state = pump_states.STATE_WAIT_PAGE
                        g_starttime = Now()
                        g_global_data = ""
                        get_url(g_global_location_hdr)
                    ElseIf Len(g_global_location_hdr) Then
                        ' A Location that fails valid_url ends the round at once rather than
                        ' waiting for the timeout.
                        write_outbox("rejecting location " & g_global_location_hdr)
                        g_state = pump_states.STATE_INIT
                    ElseIf DateDiff(DateInterval.Second, g_starttime, Now()) > (CONNECT_TIMEOUT / 1000) Then
                        ' DateDiff counts whole seconds, so against the 7.5 second limit the wait
                        ' ends once 8 whole seconds have passed since g_starttime.
                        write_outbox("STATE_WAIT_HEADER: timeout " & g_global_location_hdr)
                        g_state = pump_states.STATE_INIT
                    End If

                Case pump_states.STATE_WAIT_PAGE
                    brite_logo()
                    ' Any text at all moves on. read_callback appends the page only when its
                    ' stream ends, so the text is complete once it shows up here.
                    If Len(g_global_data) Then
                        pagedata = g_global_data
                        tlist.Items.Clear()
                        g_state = pump_states.STATE_FIND_MATCHES
                    ElseIf DateDiff(DateInterval.Second, g_starttime, Now()) > (CONNECT_TIMEOUT / 1000) Then
                        g_state = pump_states.STATE_INIT
                    End If

                Case pump_states.STATE_FIND_MATCHES
                    ' The redirect pages are scanned for img src and a href values, quoted or not;
                    ' LJ_URL pages for img='...' values. Group 1 holds the URL in both patterns.
                    Select Case (start_url)
                        Case AV_URL, YA_URL : r = New Regex("(img|a)\s*(src|href)\s*=\s*(?:""(?<1>[^""]*)""|(?<1>\S+))", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        Case LJ_URL : r = New Regex("img\s*=\s*'(?<1>[^']*)", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        Case Else
                            write_outbox("pump: STATE_FIND_MATCHES: invalid start_url '" & start_url & "'")
                            g_state = pump_states.STATE_INIT
                    End Select

                    ' A failed Match has an empty group 1, so the loop stops after the last match;
                    ' it also stops when the form is closing.
                    matches = r.Match(pagedata)
                    ms = "start"

                    While Len(ms) > 0 And g_running
                        ms = matches.Groups(1).ToString()
                        If Len(ms) > 0 Then
                            ' Links that are not absolute are joined to curlocation only when one
                            ' exists, that is, for pages reached through a redirect; on LJ_URL
                            ' pages they stay relative and valid_pic then drops them.
                            If Not ms.StartsWith("http://") Then
                                If Len(curlocation) Then
                                    ' A root-relative path is joined to the host root, any other
                                    ' path to the page's directory. Both end in a slash, so the
                                    ' leading slash is dropped.
                                    If ms.StartsWith("/") Then
                                        ' InStr searches from position 8, just past the scheme,
                                        ' and returns the 1-based position of the host's slash,
                                        ' which as a Substring length keeps that slash: with a
                                        ' one-letter host the slash is at 9, so the first 9
                                        ' characters are kept and /x.jpg adds only x.jpg.
                                        ms = curlocation.Substring(0, InStr(Len("http://") + 1, curlocation, "/")) & ms.Substring(1)
                                    Else
                                        ms = curlocation & ms
                                    End If
                                End If
                            End If

                            ' Only .jpg and .gif URLs that also pass valid_url are kept, each
                            ' once.
                            If (valid_pic(ms)) Then
                                If tlist.FindStringExact(ms) < 0 Then
                                    tlist.Items.Add(ms)
                                End If
                            End If
                        End If

                        matches = matches.NextMatch()
                    End While

                    ' tries counts failures for this page only.
                    If tlist.Items.Count > 0 Then
                        tries = 0
                        g_state = pump_states.STATE_GET_IMAGE
                    Else
                        g_state = pump_states.STATE_INIT
                    End If

                Case pump_states.STATE_GET_IMAGE
                    g_bytesread = 0
                    brite_logo()
                    ' No candidates left, or more than MAX_TRIES_PER_SITE failures, ends the
                    ' round.
                    If (Not tlist.Items.Count > 0) Or tries > MAX_TRIES_PER_SITE Then
                        g_state = pump_states.STATE_INIT
                    Else
                        ' A random candidate is chosen; each failure removes it from tlist so it
                        ' is not chosen again.
                        listptr = rando.Next(0, tlist.Items.Count)
                        Dim aimage As String = tlist.Items(listptr).ToString
                        If Not valid_url(aimage) Then
                            tries = tries + 1
                            tlist.Items.RemoveAt(listptr)
                        Else
                            ' Path.GetTempFileName creates an empty file, which read_callback then
                            ' appends to.
                            g_tfn = Path.GetTempFileName()
                            g_starttime = Now()
                            write_outbox("get #" & (tries + 1) & _
                                ": " & tlist.Items(listptr).ToString & _
                                " -> " & g_tfn)
                            g_state = pump_states.STATE_WAIT_IMAGE
                            ' The request starts once the temp file and state are set, so its
                            ' first chunk goes to the file.
                            get_url(aimage)
                        End If
                    End If

                Case pump_states.STATE_WAIT_IMAGE
                    brite_logo()
                    ' The image wait allows 15 seconds without data (2 * 7500 / 1000) before the
                    ' temp file is deleted and the round abandoned; normal completion comes from
                    ' read_callback setting STATE_GOT_IMAGE.
                    If DateDiff(DateInterval.Second, g_starttime, Now()) >= (2 * CONNECT_TIMEOUT) / 1000 Then
                        File.Delete(g_tfn)
                        g_state = pump_states.STATE_INIT
                    End If

                Case pump_states.STATE_GOT_IMAGE
                    brite_logo()

                    ' After slot 19 is used g_curhpb is 20, so the round wraps to slot 0, counts a
                    ' pass and clears every slot, closing their streams and deleting their files
                    ' with a 50 ms pause per slot.
                    If g_curhpb > MAX_PICS Then
                        g_passes = g_passes + 1
                        g_curhpb = 0
                        hide_pictures(50)
                    End If

                    ' The file header is checked before any decode is tried.
                    If looks_like_image(g_tfn) Then
                        Dim img As System.Drawing.Image
                        ' The stream is kept in the slot and left open, since an Image made by
                        ' FromStream needs its stream for as long as it is used; hide_pictures,
                        ' the error path or the reject path below closes it.
                        hist_pi(g_curhpb).stream = New System.IO.FileStream(g_tfn, FileMode.Open)

                        On Error Resume Next
                        img = Bitmap.FromStream(hist_pi(g_curhpb).stream)
                        ' The second decode is the one shown. The stream is rewound for it.
                        hist_pi(g_curhpb).stream.Position = 0
                        temp_picbox.Image = Bitmap.FromStream(hist_pi(g_curhpb).stream)
                        temp_picbox.Size = temp_picbox.Image.Size
                        ' Under On Error Resume Next the decodes and the sizing run on past a
                        ' failure, so a set Err.Number here means one of them failed and the
                        ' stream and file are dropped.
                        If (Err.Number > 0) Then
                            Select Case (Err.Number)
                                Case Else : write_outbox("pump: STATE_GOT_IMAGE: error " & Err.Number & ", " & Err.Description)
                                    hist_pi(g_curhpb).stream.Close()
                                    File.Delete(g_tfn)
                                    g_state = pump_states.STATE_INIT
                            End Select
                        End If
                        On Error GoTo 0
                    Else
                        File.Delete(g_tfn)
                        g_state = pump_states.STATE_INIT
                    End If

                    ' Still in STATE_GOT_IMAGE means the file decoded; every other exit above set
                    ' STATE_INIT.
                    If g_state = pump_states.STATE_GOT_IMAGE Then
                        temp_picbox.Refresh()
                        ' Logging only; a visited URL is rejected by the check below.
                        Dim visited_index As Integer = visited.FindStringExact(tlist.Items(listptr))
                        If visited_index >= 0 Then
                            write_outbox("already visited " & tlist.Items(listptr))
                        End If
                        ' Kept only when valid_size passes and the URL is not in visited.
                        ' tlist(listptr) is still this download's URL and feeds the log, the Tag
                        ' and visited.
                        If valid_size(temp_picbox.Height, temp_picbox.Width) And visited_index < 0 Then
                            visited.Items.Add(tlist.Items(listptr).ToString)
                            ' visited holds at most 1000 entries; the oldest goes first.
                            If visited.Items.Count > 1000 Then
                                visited.Items.RemoveAt(0)
                            End If
                            write_outbox("got " & tlist.Items(listptr).ToString & " (" & temp_picbox.Width & "x" & temp_picbox.Height & ")")
                            stats.accepts += 1
                            hist_pi(g_curhpb).pb.Image = temp_picbox.Image
                            hist_pi(g_curhpb).pb.Size = temp_picbox.Size
                            ' The Tag format url ::: WxH is parsed back by get_url_from_tag,
                            ' pic_cmenu_saveas_Click, pic_cmenu_filterhost_Click and
                            ' logo_menu_Popup, and pic_MouseDown matches slots by it.
                            hist_pi(g_curhpb).pb.Tag = tlist.Items(listptr).ToString & " ::: " & temp_picbox.Width & "x" & temp_picbox.Height
                            ' A picture within SCREEN_PADDING of the form width sits at 0;
                            ' otherwise Left is random from SCREEN_PADDING up to the form width
                            ' less the picture width, for example 10 to 479 for an 800-pixel
                            ' picture on a 1280-pixel form.
                            If (hist_pi(g_curhpb).pb.Width + SCREEN_PADDING) >= Me.Width Then
                                hist_pi(g_curhpb).pb.Left = 0
                            Else
                                hist_pi(g_curhpb).pb.Left = rando.Next(SCREEN_PADDING, Me.Width - hist_pi(g_curhpb).pb.Width)
                            End If
                            If (hist_pi(g_curhpb).pb.Height + SCREEN_PADDING) >= Me.Height Then
                                hist_pi(g_curhpb).pb.Top = 0
                            Else
                                ' Top is chosen the same way from the form height.
                                hist_pi(g_curhpb).pb.Top = rando.Next(SCREEN_PADDING, Me.Height - hist_pi(g_curhpb).pb.Height)
                            End If
                            hist_pi(g_curhpb).pb.BringToFront()
                            hist_pi(g_curhpb).pb.Visible = True
                            If Len(g_tfn) = 0 Then
                                write_outbox("blank g_tfn?")
                            End If
                            ' The slot now owns the temp file; hide_pictures deletes it when the
                            ' slot is cleared.
                            hist_pi(g_curhpb).filename = g_tfn
                            hist_pi(g_curhpb).pb.Visible = True
                            g_tfn = ""

                            g_curhpb = g_curhpb + 1
                            ' One picture per round: after a success the pump rests in STATE_SLEEP
                            ' before rolling a new start page.
                            g_state = pump_states.STATE_SLEEP
                        Else
                            ' Rejected by size or as already visited: the stream and file are
                            ' dropped and another candidate from the same page is tried.
                            stats.rejects += 1
                            hist_pi(g_curhpb).stream.Close()
                            File.Delete(g_tfn)
                            write_outbox("rejecting " & tlist.Items(listptr).ToString & " (" _
                                & temp_picbox.Width & "x" & temp_picbox.Height & ")")
                            tries = tries + 1
                            tlist.Items.RemoveAt(listptr)
                            g_state = pump_states.STATE_GET_IMAGE
                        End If
                    End If

                ' tlist is emptied and the pump idles for 81 passes, about 4 seconds at 50 ms
                ' each, before returning to INIT; did_sleep counts the passes.
                Case pump_states.STATE_SLEEP
                    tlist.Items.Clear()
                    If did_sleep < 80 Then
                        did_sleep = did_sleep + 1
                    Else
                        g_state = pump_states.STATE_INIT
                        did_sleep = 0
                    End If

                Case Else
                    write_outbox("pump: invalid state " & g_state)
                    g_state = pump_states.STATE_INIT
            End Select

            ' The newest byte-count line goes to the top of bytesbox on every pass, whatever the
            ' state.
            setbytes(Format(Now(), "HH:mm:ss.f") & " read " & Format(g_bytesread, "###,##0") & " bytes")

            Thread.Sleep(50)
            dim_logo()
            On Error Resume Next
            ' DoEvents runs queued UI work, including clicks, menus, the Closing event and the log
            ' lines the callbacks hand over with BeginInvoke; an error raised from it is logged
            ' and the loop continues.
            Application.DoEvents()
            If (Err.Number > 0) Then
                write_outbox("pump: error " & Err.Number & ", " & Err.Description)
            End If
            On Error GoTo 0
        Loop
    End Sub 'pump

    'web protocol stuff

    Private Sub get_url(ByVal url As String)
        ' Starts an asynchronous GET whose completion goes to response_callback with a fresh
        ' RequestState. Results reach the pump only through the shared fields and g_state; any
        ' failure here is only logged, and the waiting state then ends by its timeout.
        On Error GoTo handle_err
        Dim request As HttpWebRequest = get_request(url)
        Dim request_state As RequestState = New RequestState

        request_state.Request = request
        request.BeginGetResponse(AddressOf response_callback, request_state)

        Exit Sub
handle_err:
        write_outbox("get_url: error " & Err.Number & ", " & Err.Description)
    End Sub

    'check suffix
    Private Function valid_pic(ByVal url As String) As Boolean
        ' Takes the text from the last dot on, lowercased, so .JPG passes but .jpeg, .png or a
        ' suffix followed by a query string do not.
        Dim ret As Boolean = False

        If valid_url(url) Then
            Dim pptr As Integer = url.LastIndexOf(".")
            If pptr >= 0 Then
                Dim suffix As String = LCase(url.Substring(pptr))
                If suffix = ".jpg" OrElse suffix = ".gif" Then
                    ret = True
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Rejects pictures more than three times as wide as high or as high as wide, for example 900
    ''' wide by 250 high since 900 &gt; 750, then applies the minimum and maximum limits. A 0 in
    ''' either dimension of a limit turns that limit off. The reason text is built, but only its
    ''' length decides.
    ''' </summary>
    Private Function valid_size(ByVal h As Integer, ByVal w As Integer) As Boolean
        Dim reason As String = ""

        If w > h * 3 Then
            reason = reason & "AD_IMAGE_HORIZ "
        End If
        If h > w * 3 Then
            reason = reason & "AD_IMAGE_VERT "
        End If
        If opts.min_h = 0 Or opts.min_w = 0 Then
            'do nothing
        Else
            If h < opts.min_h Then reason = reason + "TOO_SHORT "
            If w < opts.min_w Then reason = reason + "TOO_NARROW "
        End If

        ' With the default maximum of 1024x768, a 1000-wide, 800-high picture fails as too high.
        If opts.max_h = 0 Or opts.max_w = 0 Then
            'do nothing
        Else
            If h > opts.max_h Then reason = reason + "TOO_HIGH "
            If w > opts.max_w Then reason = reason + "TOO_WIDE "
        End If

        If reason.Length > 0 Then
            Return False
        End If

        Return True
    End Function

    'check url
    Private Function valid_url(ByVal url As String) As Boolean
        On Error GoTo handle_err
        Dim valid As Boolean = True

        If url Is Nothing Then valid = False
        If valid And Len(url) = 0 Then valid = False
        ' AndAlso skips StartsWith once valid is False, so a Nothing url never reaches it.
        If valid AndAlso Not url.StartsWith("http://") Then valid = False

        ' InStr returns a position, so any match counts as True.
        If valid And InStr(url, "///") Then valid = False
        If valid AndAlso url.IndexOfAny(bad_url_chars) >= 0 Then valid = False

        If valid And opts.use_filters Then
            Dim i As Integer

            For i = 0 To bad_words.Items.Count - 1
                'case insensitive
                If InStr(url, bad_words.Items(i).ToString, CompareMethod.Text) Then
                    valid = False
                End If
            Next i
        End If

        ' Empty or missing URLs, such as an absent Location header polled on each WAIT_HEADER
        ' pass, are not counted.
        If Len(url) <> 0 Then
            If valid Then
                stats.accepts += 1
            Else
                stats.rejects += 1
            End If
        End If

        Return valid

handle_err:
        write_outbox("valid_url: error " & Err.Number & ", " & Err.Description)
        Return False
    End Function

    'geez, ok, and debug and error output
    Private Function get_request(ByVal url) As HttpWebRequest
        ' Builds the request for get_url, or returns Nothing for an invalid URL or a creation
        ' error. Redirects are not followed, so response_callback can read the Location header
        ' itself, and HTTP/1.0 without keep-alive closes the connection after each response.
        If Not valid_url(url) Then
            write_outbox("get_request: invalid url " & url)
            Return Nothing
        End If

        Dim request As HttpWebRequest

        On Error Resume Next
        request = WebRequest.Create(url)
        If Err.Number > 0 Then
            write_outbox("get_request: error " & Err.Number & ", " & _
                Err.Description & " for " & url)
            Return Nothing
        End If

        request.Method = "GET"
        request.Timeout = CONNECT_TIMEOUT
        request.KeepAlive = False
        request.AllowAutoRedirect = False
        request.ProtocolVersion = HttpVersion.Version10
        request.UserAgent = _
        "Mozilla/4.76 [en] (X11; U; Linux 2.2.16-22 i686; Nav)"

        Return request
    End Function

    ''' <summary>
    ''' Runs on a pool thread once the response headers arrive. It resets the idle timer, publishes
    ''' the Location header for STATE_WAIT_HEADER and starts the read chain in read_callback with
    ''' the same RequestState. Errors, such as an error status from the server, are logged and send
    ''' the pump back to INIT.
    ''' </summary>
    Private Sub response_callback(ByVal asyncresult As IAsyncResult)
        On Error GoTo handle_err
        g_starttime = Now()
        Dim request_state As RequestState = CType(asyncresult.AsyncState, RequestState)
        Dim request As HttpWebRequest = request_state.Request
        Dim response As HttpWebResponse = _
            CType(request.EndGetResponse(asyncresult), HttpWebResponse)
        g_global_location_hdr = response.Headers("location")
        Dim resp_stream As Stream = response.GetResponseStream()
        request_state.ResponseStream = resp_stream
        resp_stream.BeginRead(request_state.BufferRead, 0, BUFFER_SIZE, _
            AddressOf read_callback, request_state)
        Exit Sub

handle_err:
        write_outbox("response_callback: error " & Err.Number & ", " & Err.Description)
        g_state = pump_states.STATE_INIT
    End Sub

    ''' <summary>
    ''' Handles one chunk and starts the next read until the stream returns 0 bytes. Where bytes go
    ''' depends on g_state when the chunk arrives: in STATE_WAIT_IMAGE they are appended to the temp
    ''' file, otherwise they are decoded as ASCII into RequestData. At end of stream an image wait
    ''' becomes STATE_GOT_IMAGE and a page's text is added to g_global_data.
    ''' </summary>
    Private Sub read_callback(ByVal asyncresult As IAsyncResult)
        Dim hex_tail As String
        Dim tbuf() As Char
        ReDim tbuf(BUFFER_SIZE)
        Dim fs As FileStream

        On Error GoTo handle_err
        Dim request_state As RequestState = CType(asyncresult.AsyncState, RequestState)
        Dim resp_stream As Stream = request_state.ResponseStream
        Dim read As Integer = resp_stream.EndRead(asyncresult)

        If read > 0 Then
            g_bytesread += read
            g_starttime = Now()
            Select Case (g_state)
                Case pump_states.STATE_WAIT_IMAGE
                    request_state.StreamDecode.GetChars _
                        (request_state.BufferRead, 0, read, tbuf, 0)
                    ' A chunk of at least five bytes that ends in carriage return and line feed
                    ' has its tail bytes logged in hex.
                    If read >= 5 AndAlso (request_state.BufferRead(read - 2) = &HD And request_state.BufferRead(read - 1) = &HA) Then
                        Dim l As Integer = 5
                        Do Until l < 0
                            hex_tail = hex_tail & hexify(request_state.BufferRead(read - l)) & " "
                            l = l - 1
                        Loop
                        write_outbox("read_callback: hmm [" & hex_tail & "]")
                    End If
                    ' The file is opened in append mode and closed for each chunk, so nothing
                    ' holds it open between reads.
                    fs = New FileStream(g_tfn, FileMode.Append, FileAccess.Write)
                    fs.Write(request_state.BufferRead, 0, read)
                    fs.Close()
                    fs = Nothing
                Case Else
                    request_state.StreamDecode.GetChars _
                        (request_state.BufferRead, 0, read, tbuf, 0)
                    request_state.RequestData.Append _
                        (Encoding.ASCII.GetString(request_state.BufferRead, 0, read))
            End Select
            resp_stream.BeginRead(request_state.BufferRead, 0, BUFFER_SIZE, _
                AddressOf read_callback, request_state)
        Else
            Select Case (g_state)
                Case pump_states.STATE_WAIT_IMAGE
                    g_state = pump_states.STATE_GOT_IMAGE
                Case Else
                    ' Page text of one character or less is not passed on, and STATE_WAIT_PAGE
                    ' keeps waiting until its timeout.
                    If request_state.RequestData.Length > 1 Then
                        g_global_data = g_global_data & request_state.RequestData.ToString
                    End If
            End Select

            resp_stream.Close()
        End If

        Exit Sub

handle_err:
        ' Errors are logged under the response_callback name too; the pump returns to INIT, and
        ' the stream is closed if the failure came after it was fetched.
        write_outbox("response_callback: error " & Err.Number & ", " & Err.Description)
        g_state = pump_states.STATE_INIT
        If Not resp_stream Is Nothing Then resp_stream.Close()
    End Sub

    'insert into upper scrolling dropdeck
    Private Sub setbytes(ByVal s As String)
        ' Inserted at index 0, so the top line is the newest and the bottom one is dropped.
        With bytesbox
            .Items.Insert(0, s)
            ' The 10 newest lines are kept.
            If .Items.Count > 10 Then
                .Items.RemoveAt(.Items.Count - 1)
            End If
        End With 'bytesbox
    End Sub

    'persistence

    Private Sub save_options()
        ' Saved under section Options; load_options reads the same keys back.
        SaveSetting("WebSpigot", "Options", "EnableFilters", opts.use_filters)
        SaveSetting("WebSpigot", "Options", "MinPicHeight", opts.min_h)
        SaveSetting("WebSpigot", "Options", "MinPicWidth", opts.min_w)
        SaveSetting("WebSpigot", "Options", "MaxPicHeight", opts.max_h)
        SaveSetting("WebSpigot", "Options", "MaxPicWidth", opts.max_w)
        SaveSetting("WebSpigot", "Options", "DebugMode", IIf(opts.debug_mode, 1, 0))
    End Sub

    Private Sub load_options()
        ' Defaults apply when a key is missing: 70% of the primary screen for the window, a
        ' 1024x768 maximum and 100x100 minimum picture size, filters and debug off. Values come
        ' back as strings and are converted on assignment to opts.
        opts.w = GetSetting("WebSpigot", "Options", "Width", System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width * 0.7)
        opts.h = GetSetting("WebSpigot", "Options", "Height", System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * 0.7)
        opts.l = GetSetting("WebSpigot", "Options", "Left", 0)
        opts.t = GetSetting("WebSpigot", "Options", "Top", 0)

        opts.debug_mode = GetSetting("WebSpigot", "Options", "DebugMode", False)
        menu_debug.Checked = opts.debug_mode

        opts.use_filters = GetSetting("WebSpigot", "Options", "EnableFilters", False)
        pic_cmenu_enablefilts.Checked = opts.use_filters

        opts.max_h = GetSetting("WebSpigot", "Options", "MaxPicHeight", 768)
        opts.max_w = GetSetting("WebSpigot", "Options", "MaxPicWidth", 1024)
        ' The stored maximum width chooses which menu item to check; set_pic_size also writes the
        ' values back to opts. An unlisted width keeps the stored limits but checks the 1024 item.
        Select Case (opts.max_w)
            Case 0 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_any)
            Case 640 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_640)
            Case 800 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_800)
            Case 1024 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_1024)
            Case 1280 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_1280)
            Case 1600 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_1600)
            Case 1900 : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_1900)
            Case Else : set_pic_size("max", opts.max_w, opts.max_h, menu_maxpic_1024)
        End Select

        opts.min_h = GetSetting("WebSpigot", "Options", "MinPicHeight", 100)
        opts.min_w = GetSetting("WebSpigot", "Options", "MinPicWidth", 100)
        Select Case (opts.min_w)
            Case 0 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_any)
            Case 100 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_100)
            Case 200 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_200)
            Case 320 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_320)
            Case 640 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_640)
            Case 800 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_800)
            Case 1024 : set_pic_size("min", opts.min_w, opts.min_h, menu_minpic_1024)
            Case Else : set_pic_size("max", opts.max_w, opts.max_h, menu_minpic_100)
        End Select

        ' The filter words are loaded last, into the bad_words list created in Form1_Load.
        load_badwords()
    End Sub

    Private Sub save_badwords()
        Dim i As Integer = 0

        ' Each word is stored with its list index as the key, from 0 up, which load_badwords walks
        ' in order. Deleting a key that does not exist yet raises an error, which is only logged.
        For i = 0 To bad_words.Items.Count - 1
            On Error Resume Next
            DeleteSetting("WebSpigot", "BadWords", i)
            If Err.Number > 0 Then
                write_outbox("save_badwords: " & Err.Number & ", " & Err.Description)
            End If
            On Error GoTo 0

            SaveSetting("WebSpigot", "BadWords", i, bad_words.Items(i))
        Next i
    End Sub

    Private Sub load_badwords()
        Dim word As String = ""
        Dim i As Integer = 0

        ' Reads keys 0, 1, 2 and so on until one is missing or empty, so the stored words must be
        ' numbered without gaps.
        bad_words.Items.Clear()

        Do
            word = GetSetting("WebSpigot", "BadWords", i, "")
            If Len(word) Then bad_words.Items.Add(word)
            i = i + 1
        Loop Until Len(word) <= 0
    End Sub

    'write to the upper scrolling output deck, the logfile and out debug pipe
    Private Sub write_outbox(ByVal stg As String)
        ' The web callbacks run on pool threads. Their lines are handed to the form's thread, so
        ' the list and the log file are only touched there.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of String)(AddressOf write_outbox), stg)
            Exit Sub
        End If
        ' Each line is prefixed with the time, the next slot, the pass count, the start tag (?
        ' before the first round) and the totals.
        Dim ts As String = Format(Now(), "HH:mm:ss.f ")
        Dim ots As String = ""
        Dim pct As Long = 0

        ots = ts & "[" & g_curhpb & " " & g_passes & " " & _
            IIf(Len(g_start_tag), g_start_tag, "?") & "]"

        If stats.rejects > 0 Then
            ' Reject share of everything counted: with 2 accepts and 1 reject, 100 / 3 is 33.3 and
            ' becomes 33 on assignment to Long.
            pct = (stats.rejects * 100) / (stats.accepts + stats.rejects)
        End If
        ots = ots & " [" & stats.accepts & "a " & stats.rejects & "r " & pct & "%r] " & stg

        'write to the logfile as well
        Dim Out As IO.TextWriter = New IO.StreamWriter(g_logfile, True)
        ' The log file is opened in append mode and closed for each line.
        Out.WriteLine(ots)
        Out.Close()

        'and the on screen debug pipe
        outDrop.Items.Insert(0, ots)
        outDrop.Refresh()
        ' The on-screen list keeps the newest 10000 lines, newest first.
        If (outDrop.Items.Count > 10000) Then
            outDrop.Items.RemoveAt(outDrop.Items.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Upper-case hex of the value, padded to at least two digits: 10 gives 0A, 255 gives FF.
    ''' </summary>
    Private Function hexify(ByVal num As Int64) As String
        Dim tmps As String
        tmps = Hex(num)
        If Len(tmps) < 2 Then tmps = "0" & tmps
        Return tmps
    End Function

    'picture frobbing functions

    Private Sub hide_pictures(Optional ByVal sleepint As Integer = 50)
        ' Clears every slot: hides its picture box, closes the stream its image came from, deletes
        ' its temp file and puts the logo image in it. The pause and DoEvents after each slot make
        ' the pictures vanish one by one, about 1 second for 20 slots at 50 ms. An error is logged
        ' and Resume Next carries on with the next statement.
        On Error GoTo handle_err
        Dim i As Integer
        For i = 0 To UBound(hist_pi)
            If (Not hist_pi(i).pb Is Nothing) Then
                hist_pi(i).pb.Visible = False
                If (Not hist_pi(i).stream Is Nothing) Then
                    hist_pi(i).stream.Close()
                End If

                If Len(hist_pi(i).filename) Then
                    File.Delete(hist_pi(i).filename)
                End If

                hist_pi(i).filename = ""
                hist_pi(i).pb.Image = logo.Image
            End If
            Thread.Sleep(sleepint)
            Application.DoEvents()
        Next i
        Exit Sub
handle_err:
        write_outbox("hide_pictures: error " & Err.Number & _
            ", " & Err.Description & " (i = " & i & ")")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the limits in opts and checks menu_item after unchecking its whole group. A 0, 0 pair
    ''' means no limit in valid_size. Any minmax other than min or max is only logged.
    ''' </summary>
    Private Sub set_pic_size(ByVal minmax As String, ByVal w As Integer, ByVal h As Integer, ByVal menu_item As MenuItem)
        g_menu_up = False
        Select Case (minmax)
            Case "min"
                opts.min_h = h
                opts.min_w = w
                'this is nasty, but I don't want to break anything by trying
                'to do a lookup on menu item and unchecking it
                menu_minpic_any.Checked = False
                menu_minpic_100.Checked = False
                menu_minpic_200.Checked = False
                menu_minpic_320.Checked = False
                menu_minpic_640.Checked = False
                menu_minpic_800.Checked = False
                menu_minpic_1024.Checked = False
                menu_item.checked = True
            Case "max"
                opts.max_h = h
                opts.max_w = w
                menu_maxpic_any.Checked = False
                menu_maxpic_640.Checked = False
                menu_maxpic_800.Checked = False
                menu_maxpic_1024.Checked = False
                menu_maxpic_1280.Checked = False
                menu_maxpic_1600.Checked = False
                menu_maxpic_1900.Checked = False
                menu_item.checked = True
            Case Else
                write_outbox("set_pic_size: invalid minmax '" & minmax & "'")
        End Select
    End Sub 'set_pic_size

    ''' <summary>
    ''' Returns the URL part of the selected slot's Tag, or Nothing while the slot has no Tag. The
    ''' cut stops one character before ::: and so also drops the space in front of it.
    ''' </summary>
    Private Function get_url_from_tag() As String
        Dim url As String
        With hist_pi(g_histptr).pb
            If .Tag Is Nothing Then
                Return Nothing
            Else
                url = .Tag
                url.Replace(" ", "+")
                If url.IndexOf(":::") > 0 Then
                    url = url.Substring(0, url.IndexOf(":::") - 1)
                End If
            End If
        End With
        Return url
    End Function

    ''' <summary>
    ''' Hides the logo that brite_logo shows; both return early when nothing would change, so
    ''' Refresh only runs on a real change.
    ''' </summary>
    Private Sub dim_logo()
        On Error GoTo handle_err
        If logo.Visible = False Then
            Exit Sub
        End If
        logo.Visible = False
        logo.Refresh()
        Exit Sub
handle_err:
        write_outbox("dim_logo: " & Err.Number & ", " & Err.Description)
        Exit Sub
    End Sub

    Private Sub brite_logo()
        On Error GoTo handle_err
        If logo.Visible = True Then
            Exit Sub
        End If
        logo.Visible = True
        logo.Refresh()
        Exit Sub
handle_err:
        write_outbox("brite_logo: " & Err.Number & ", " & Err.Description)
        Exit Sub
    End Sub

    'assume path to GIF, or JPG file
    Private Function looks_like_image(ByVal fn As String) As Boolean
        ' Reads up to 64 bytes of the file, decodes them as UTF-8 and builds a 65-character string
        ' where letters and digits are kept and anything else, including unfilled positions,
        ' becomes a dot. The file passes if that string starts with GIF or JG or contains JFIF or
        ' Exif; otherwise the string is logged and False returned.
        Dim bytesread As Integer = 0
        Dim bytebuf(64) As Byte
        Dim charbuf(64) As Char
        Dim tch As Char
        Dim tstr As String = ""
        Dim ret As Boolean = True

        Dim utf8_decoder As Decoder = _
            System.Text.Encoding.UTF8.GetDecoder()

        Dim reader As System.IO.FileStream = _
            New System.IO.FileStream(fn, FileMode.Open)

        bytesread = reader.Read(bytebuf, 0, 64)
        utf8_decoder.GetChars(bytebuf, 0, bytesread, charbuf, 0)

        Dim i As Integer
        For i = 0 To 64
            tch = charbuf(i)
            If Char.IsLetterOrDigit(tch) Then
                tstr = tstr & tch
            Else
                tstr = tstr & "."
            End If
        Next i

        ' The tests run on the mapped string, so a header beginning GIF89a reads as GIF89a
        ' followed by dots and passes.
        If tstr.IndexOf("GIF") = 0 Or _
            tstr.IndexOf("JFIF") >= 0 Or _
            tstr.IndexOf("Exif") >= 0 Or _
            tstr.IndexOf("JG") = 0 _
            Then
        Else
            write_outbox("looks_like_image: or not, 64 bytes @ 0 [ " & tstr.Substring(0, 64) & "]")
            ret = False
        End If

        reader.Close()

        Return ret
    End Function

    ''' <summary>
    ''' A left click on the background closes the form. A right click opens the context menu at the
    ''' click point.
    ''' </summary>
    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If g_menu_up Then
            g_menu_up = False
            Exit Sub
        End If

        Select Case (e.Button)
            Case MouseButtons.Left : Me.Close()
            Case MouseButtons.Right
                Dim lp As New Point()
                lp.X = e.X
                lp.Y = e.Y

                ' The Picture submenu is disabled when the click is not on a picture.
                menu_picmenu.Enabled = False
                logo_menu.Show(Me, lp)
        End Select
    End Sub

    ''' <summary>
    ''' Finds the slot whose Tag equals the clicked picture's Tag and stores it in g_histptr for the
    ''' menu handlers; it stays -1 when none matches.
    ''' </summary>
    Private Sub pic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If g_menu_up Then
            g_menu_up = False
            Exit Sub
        End If

        Dim i As Integer

        g_histptr = -1
        For i = 0 To UBound(hist_pi)
            If hist_pi(i).pb.Tag = sender.tag Then g_histptr = i
        Next

        Select Case (e.Button)
            Case MouseButtons.Right
                Dim lp As New Point()
                ' e holds coordinates inside the picture; adding its Left and Top puts the menu at
                ' the same point in form coordinates.
                lp.X = e.X + hist_pi(g_histptr).pb.Left
                lp.Y = e.Y + hist_pi(g_histptr).pb.Top

                menu_picmenu.Enabled = True
                logo_menu.Show(Me, lp)
            Case MouseButtons.Left
                ' A left click only raises the picture.
                sender.bringtofront()
        End Select
    End Sub

    'goofy on_hover tooltip feature
    Private Sub pic_hover(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shows the picture's Tag, its URL and size, as the tooltip.
        g_tooltip.SetToolTip(sender, sender.tag)
    End Sub

    Private Sub menu_about_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_about.Click
        Dim f As Form = New about()
        f.ShowDialog()
        ' Focus returns to the form after the modal dialog closes.
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Toggles the debug flag and shows or hides both debug lists; save_options stores the flag on
    ''' exit.
    ''' </summary>
    Private Sub menu_debug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_debug.Click
        g_menu_up = False
        opts.debug_mode = Not opts.debug_mode
        menu_debug.Checked = opts.debug_mode
        outDrop.Visible = opts.debug_mode
        bytesbox.Visible = opts.debug_mode
    End Sub

    ''' <summary>
    ''' Opens the program's web page with the system's default handler.
    ''' </summary>
    Private Sub menu_website_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_website.Click
        System.Diagnostics.Process.Start("http://www.tellaria.com/spigot")
    End Sub

    ''' <summary>
    ''' Each minimum-size item passes itself as sender so set_pic_size can check it; widths and
    ''' heights are fixed pairs, such as 320x240.
    ''' </summary>
    Private Sub menu_minpic_any_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_minpic_any.Click
        set_pic_size("min", 0, 0, sender)
    End Sub

    Private Sub menu_minpic_100_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_100.Click
        set_pic_size("min", 100, 100, sender)
    End Sub

    Private Sub menu_minpic_200_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_200.Click
        set_pic_size("min", 200, 200, sender)
    End Sub

    Private Sub menu_minpic_320_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_320.Click
        set_pic_size("min", 320, 240, sender)
    End Sub

    Private Sub menu_minpic_640_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_640.Click
        set_pic_size("min", 640, 480, sender)
    End Sub

    Private Sub menu_minpic_800_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_800.Click
        set_pic_size("min", 800, 600, sender)
    End Sub

    Private Sub menu_minpic_1024_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_minpic_1024.Click
        set_pic_size("min", 1024, 768, sender)
    End Sub

    ''' <summary>
    ''' The maximum-size items work the same way; this one sets 0, 0, which turns the maximum check
    ''' off.
    ''' </summary>
    Private Sub menu_maxpic_any_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_any.Click
        set_pic_size("max", 0, 0, sender)
    End Sub

    Private Sub menu_maxpic_640_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_640.Click
        set_pic_size("max", 640, 480, sender)
    End Sub

    Private Sub menu_maxpic_800_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_800.Click
        set_pic_size("max", 800, 600, sender)
    End Sub

    Private Sub menu_maxpic_1024_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_1024.Click
        set_pic_size("max", 1024, 768, sender)
    End Sub

    Private Sub menu_maxpic_1600_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_1600.Click
        set_pic_size("max", 1600, 1200, sender)
    End Sub

    Private Sub menu_maxpic_1900_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_1900.Click
        set_pic_size("max", 1900, 1200, sender)
    End Sub

    Private Sub menu_maxpic_1280_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_maxpic_1280.Click
        set_pic_size("max", 1280, 1024, sender)
    End Sub

    ''' <summary>
    ''' Hides only this picture; its slot, stream and temp file stay as they are.
    ''' </summary>
    Private Sub pic_cmenu_hide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_hide.Click
        hist_pi(g_histptr).pb.Visible = False
        g_menu_up = False
    End Sub

    ''' <summary>
    ''' Opens the picture's URL with the system's default handler.
    ''' </summary>
    Private Sub pic_cmenu_browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_browse.Click
        System.Diagnostics.Process.Start(get_url_from_tag)
        g_menu_up = False
    End Sub

    ''' <summary>
    ''' Puts the picture's URL on the clipboard; the True argument keeps it there after the program
    ''' exits.
    ''' </summary>
    Private Sub pic_cmenu_copyloc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_copyloc.Click
        Dim url As String = get_url_from_tag()

        Clipboard.SetDataObject(url.ToString, True)
        g_menu_up = False
    End Sub

    ''' <summary>
    ''' Opens the help page with the system's default handler.
    ''' </summary>
    Private Sub menu_faq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_faq.Click
        System.Diagnostics.Process.Start("http://www.tellaria.com/spigot/help.php")
        g_menu_up = False
    End Sub

    ''' <summary>
    ''' Changes only the selected picture's z-order among the form's controls.
    ''' </summary>
    Private Sub pic_cmenu_lower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_lower.Click
        hist_pi(g_histptr).pb.SendToBack()
        g_menu_up = False
    End Sub

    Private Sub pic_cmenu_raise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_raise.Click
        hist_pi(g_histptr).pb.BringToFront()
        g_menu_up = False
    End Sub

    ''' <summary>
    ''' After the modal Filters dialog, the word list is read back from the stored settings and the
    ''' check mark is synced with opts.use_filters, so valid_url tests what is stored.
    ''' </summary>
    Private Sub pic_cmenu_editfilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_editfilter.Click
        g_menu_up = False
        Dim f As Form = New Filters()
        f.ShowDialog()
        Me.Focus()
        load_badwords()
        pic_cmenu_enablefilts.Checked = opts.use_filters
    End Sub

    ''' <summary>
    ''' Same path as any close: Closing clears g_running and pump returns.
    ''' </summary>
    Private Sub menu_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_exit.Click
        g_menu_up = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides the picture and adds its host to bad_words: the Tag text after the scheme up to the
    ''' first slash, so host h with path /a/x.jpg adds h. The whole list is saved; it blocks new
    ''' URLs only while filters are on.
    ''' </summary>
    Private Sub pic_cmenu_filterhost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_filterhost.Click
        g_menu_up = False
        hist_pi(g_histptr).pb.Visible = False
        Dim host As String = hist_pi(g_histptr).pb.Tag
        host = host.Substring(Len("http://"))
        host = host.Substring(0, host.IndexOf("/"))
        bad_words.Items.Add(host)
        save_badwords()
    End Sub

    ''' <summary>
    ''' Suggests the last path segment of the picture's URL in the last used folder and, on OK,
    ''' copies the slot's temp file there. Errors are logged and focus returns to the form.
    ''' </summary>
    Private Sub pic_cmenu_saveas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_saveas.Click
        Dim filename As String = ""
        Dim sfd As New SaveFileDialog()

        g_menu_up = False
        On Error GoTo handle_err

        With sfd
            .InitialDirectory = g_last_sfdir
            .Filter = "Images (*.jpg, *.gif)|*.jpg;*.gif|All Files (*.*)|*.*"
            .FilterIndex = 1
            .RestoreDirectory = True

            ' The Tag is cut at the space before ::: and then after the last slash, leaving the
            ' file name.
            filename = hist_pi(g_histptr).pb.Tag
            filename = filename.Substring(0, filename.IndexOf(" :::"))
            filename = .InitialDirectory & "\" & filename.Substring(filename.LastIndexOf("/") + 1)
            .FileName = filename

            If (.ShowDialog() = DialogResult.OK) Then
                ' The temp file is copied, so the picture's slot keeps its own file. The dialog
                ' has already asked before an existing file is replaced.
                IO.File.Copy(hist_pi(g_histptr).filename, .FileName, True)
                ' The folder of the chosen file becomes the starting folder for the next save.
                g_last_sfdir = .FileName.Substring(0, .FileName.LastIndexOf("\"))
            End If
        End With
        Me.Focus()

        Exit Sub
handle_err:
        Me.Focus()
        write_outbox("saveas: error " & Err.Number & ", " & Err.Description)
    End Sub

    ''' <summary>
    ''' Flips opts.use_filters, which valid_url reads on every check.
    ''' </summary>
    Private Sub pic_cmenu_enablefilts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_enablefilts.Click
        g_menu_up = False

        opts.use_filters = Not opts.use_filters

        pic_cmenu_enablefilts.Checked = opts.use_filters
    End Sub

    ''' <summary>
    ''' Builds a new-topic posting address for the program's forum, with the HTML-encoded file name
    ''' as subject and the URL-encoded image URL inside img tags as the message, and opens it with
    ''' the default handler.
    ''' </summary>
    Private Sub pic_cmenu_share_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_cmenu_share.Click
        g_menu_up = False
        Dim surl As String = get_url_from_tag()
        Dim qstr As String

        qstr = "http://www.tellaria.com/forums/posting.php?mode=newtopic&f=2&subject=" & _
            System.Web.HttpUtility.HtmlEncode(surl.Substring(surl.LastIndexOf("/") + 1)) & _
            " - posted by WebSpigot&message=[img]" & _
            System.Web.HttpUtility.UrlEncode(surl) & "[/img]"
        System.Diagnostics.Process.Start(qstr)
    End Sub

    ''' <summary>
    ''' Clears all slots at 25 ms each. g_curhpb is left as it is, so filling resumes at the current
    ''' slot.
    ''' </summary>
    Private Sub logo_menu_cls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles logo_menu_cls.Click
        g_menu_up = False
        hide_pictures(25)
    End Sub

    ''' <summary>
    ''' Opens the forum page with the system's default handler.
    ''' </summary>
    Private Sub logo_menu_forums_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles logo_menu_forums.Click
        g_menu_up = False
        System.Diagnostics.Process.Start("http://www.tellaria.com/forums")
    End Sub

    ''' <summary>
    ''' Sets g_menu_up so the click that closes the menu is swallowed, then relabels the Save and
    ''' Filter items for the slot in g_histptr. Nothing is relabelled while that slot has no Tag.
    ''' </summary>
    Private Sub logo_menu_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles logo_menu.Popup
        g_menu_up = True
        Dim tl As String
        Dim stname As Integer
        Dim surl As String = get_url_from_tag()

        If (surl Is Nothing) Then
            Exit Sub
        End If

        tl = surl
        ' The Save label shows the URL-decoded last path segment.
        surl = surl.Substring(surl.LastIndexOf("/") + 1)

        pic_cmenu_enablefilts.Checked = opts.use_filters

        With pic_cmenu_saveas
            .Enabled = False
            .Text = "Save " & System.Web.HttpUtility.UrlDecode(surl)
            .Enabled = True
        End With

        stname = Len("http://")
        ' The search for the next slash starts at index 8, and the length is that slash's index
        ' less 7, so a one-letter host with its slash at index 8 gives a length of 1.
        tl = tl.Substring(stname, tl.IndexOf("/", stname + 1) - stname)

        With pic_cmenu_filterhost
            .Enabled = False
            .Text = "Filter " & tl
            .Enabled = True
        End With
    End Sub

End Class
