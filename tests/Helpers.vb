Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers
    Public ReadOnly Bin As String = Path.GetDirectoryName(GetType(Web).Assembly.Location)
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(Bin, "..", "..", "..", "..", "stubs"))

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "spigot-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Runs a command to its end and returns what it printed.</summary>
    Public Function Run(ByVal command As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Public Function Mono(ByVal exe As String, ByVal ParamArray args() As Object) As ProcessStartInfo
        Dim quoted As String = String.Join(" ", args.Select(Function(a) """" & a.ToString() & """"))
        Return New ProcessStartInfo("mono", """" & exe & """ " & quoted) With {.UseShellExecute = False}
    End Function

    Public Sub Wait(ByVal condition As Func(Of Boolean), ByVal what As String, Optional ByVal seconds As Integer = 40)
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Throw New TimeoutException("waited " & seconds & " s for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    Public Function Proxy(ByVal web As Web) As String
        Return "http://" & Net.IPAddress.Loopback.ToString() & ":" & web.Port
    End Function

    ''' <summary>The first window of that title, once it is there.</summary>
    Public Function Window(ByVal title As String) As String
        Dim found As String = ""
        Wait(Function()
                 found = Run("xdotool", "search --name ""^" & title & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                 Return found IsNot Nothing
             End Function, "window " & title)
        Return found
    End Function

    Public Sub Xdotool(ByVal arguments As String)
        Run("xdotool", arguments)
    End Sub

    ''' <summary>A field or property of an object, private ones included.</summary>
    Public Function Member(ByVal target As Object, ByVal name As String) As Object
        Const ANY As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim p As PropertyInfo = target.GetType().GetProperty(name, ANY)
        Return If(p IsNot Nothing, p.GetValue(target), target.GetType().GetField(name, ANY).GetValue(target))
    End Function

    Public Function [Call](ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' <summary>A shared field of the program's Module common.</summary>
    Public Function Common(ByVal name As String) As Reflection.FieldInfo
        Return GetType(Form1).Assembly.GetType("spigot.common").GetField(name)
    End Function
End Module

''' <summary>The stand-in web (stubs/web) serving a folder of the test's own.</summary>
Friend Class Web
    Implements IDisposable
    Public ReadOnly Folder As String = NewFolder()
    Public ReadOnly Record As String = Folder & ".served"
    Public ReadOnly Port As Integer
    Private ReadOnly server As Process

    Public Sub New()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim info As ProcessStartInfo = Mono(Path.Combine(Bin, "web.exe"), Folder, Port, Record)
        info.RedirectStandardOutput = True
        server = Process.Start(info)
        server.StandardOutput.ReadLine()
    End Sub

    Private Function FileFor(ByVal address As String) As String
        Dim file As String = Path.Combine(Folder, address.Substring("http://".Length))
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Return file
    End Function

    Public Sub Put(ByVal address As String, ByVal text As String)
        File.WriteAllText(FileFor(address), text)
    End Sub

    Public Sub Page(ByVal address As String, ByVal ParamArray links() As String)
        Put(address, "<html><body>" & vbLf & String.Concat(links.Select(Function(l) "<img src=""" & l & """>" & vbLf)) & "</body></html>")
    End Sub

    Public Sub Picture(ByVal address As String, ByVal w As Integer, ByVal h As Integer, Optional ByVal color As String = "Teal")
        Using b As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Drawing.Color.FromName(color))
            End Using
            b.Save(FileFor(address), If(address.EndsWith(".gif"), Imaging.ImageFormat.Gif, Imaging.ImageFormat.Jpeg))
        End Using
    End Sub

    Public Function Served() As String()
        Return If(File.Exists(Record), File.ReadAllLines(Record), {})
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
    End Sub
End Class

''' <summary>
''' spigot.exe run as a user runs it: under Mono, with a HOME and temp folder of its own, the
''' stand-in web through http_proxy, and stubs/ first on PATH.
''' </summary>
Friend Class Spigot
    Implements IDisposable
    Public Shared ReadOnly LogFile As String = Path.Combine(Bin, "spigot.log")
    Public ReadOnly Home As String = NewFolder()
    Public ReadOnly Temp As String = NewFolder()
    Public Process As Process

    Public Function Start(ByVal web As Web, ByVal ParamArray args() As Object) As Spigot
        If File.Exists(LogFile) Then File.Delete(LogFile)
        Dim info As ProcessStartInfo = Mono(Path.Combine(Bin, "spigot.exe"), args)
        info.EnvironmentVariables("HOME") = Home
        info.EnvironmentVariables("TMPDIR") = Temp
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("PATH") = Stubs & ":" & Environment.GetEnvironmentVariable("PATH")
        If web IsNot Nothing Then info.EnvironmentVariables("http_proxy") = Proxy(web)
        Process = Process.Start(info)
        Return Me
    End Function

    Public Function Log() As String
        If Not File.Exists(LogFile) Then Return ""
        Using reader As New StreamReader(New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Function WaitLog(ByVal pattern As String, Optional ByVal seconds As Integer = 40) As Match
        Dim found As Match = Nothing
        Wait(Function()
                 found = Regex.Match(Log(), pattern)
                 Return found.Success
             End Function, "log line " & pattern & vbLf & Log(), seconds)
        Return found
    End Function

    Public Sub Key(ByVal name As String)
        Xdotool("key --window " & Window("WebSpigot") & " " & name)
    End Sub

    ''' <summary>Right-clicks the background, then clicks the menu items at these points ("X Y") in turn.</summary>
    Public Sub Menu(ByVal ParamArray points() As String)
        Xdotool("mousemove 300 300 click 3")
        For Each xy As String In points
            Thread.Sleep(700)
            Xdotool("mousemove " & xy & " click 1")
        Next
        Thread.Sleep(700)
    End Sub

    Private Function Store(ByVal section As String) As String
        Return Path.Combine(Home, ".mono", "registry", "CurrentUser", "software", "vb and vba program settings", "webspigot", section.ToLower(), "values.xml")
    End Function

    ''' <summary>A value of the settings store, as Mono keeps GetSetting's values; Nothing where absent.</summary>
    Public Function Setting(ByVal section As String, ByVal name As String) As String
        If Not File.Exists(Store(section)) Then Return Nothing
        Dim value As XElement = XElement.Load(Store(section)).Elements("value").FirstOrDefault(Function(v) v.Attribute("name").Value = name)
        Return value?.Value
    End Function

    Public Sub SetSetting(ByVal section As String, ByVal name As String, ByVal value As Object)
        Dim file As String = Store(section)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim values As XElement = If(IO.File.Exists(file), XElement.Load(file), New XElement("values"))
        values.Add(New XElement("value", New XAttribute("name", name), New XAttribute("type", "string"), value.ToString()))
        values.Save(file)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Process IsNot Nothing AndAlso Not Process.HasExited Then Process.Kill()
    End Sub
End Class

''' <summary>
''' The real Form1 run in this process as common.Main runs it, on a thread of its own, with the
''' stand-in web as the proxy. Do runs a step on that thread, inside pump's DoEvents. A second Form1
''' in one runner gets no answers from the web, so each test that runs one gets a runner of its own.
''' </summary>
Friend Class Running
    Implements IDisposable
    Public Form As Form1
    Private ReadOnly ui As Thread

    ''' <summary>Starts with an empty settings store, then what settings writes to it.</summary>
    Public Sub New(ByVal web As Web, Optional ByVal settings As Action = Nothing)
        Try
            DeleteSetting("WebSpigot")
        Catch ex As ArgumentException
        End Try
        settings?.Invoke()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy(Proxy(web))
        Common("args").SetValue(Nothing, New String() {})
        ui = New Thread(Sub()
                            Form = New Form1()
                            Try
                                Application.Run(Form)
                            Catch ex As NullReferenceException
                            End Try
                        End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Wait(Function() Form IsNot Nothing AndAlso Form.IsHandleCreated, "Form1")
        [Do](Sub() Return)
    End Sub

    Public Sub [Do](ByVal action As Action)
        Form.Invoke(action)
    End Sub

    Public Function [Get](Of T)(ByVal f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Function Item(ByVal name As String) As MenuItem
        Return CType(Member(Form, name), MenuItem)
    End Function

    ''' <summary>Clicks a menu item on the form's thread; later does not wait for it, as a dialog may open.</summary>
    Public Sub Click(ByVal name As String, Optional ByVal later As Boolean = False)
        Dim menu As MenuItem = Item(name)
        If later Then
            Form.BeginInvoke(New Action(AddressOf menu.PerformClick))
        Else
            [Do](AddressOf menu.PerformClick)
        End If
    End Sub

    ''' <summary>The picture box and temp file of each filled slot, in slot order.</summary>
    Public Function Slots() As List(Of Tuple(Of PictureBox, String))
        Return [Get](Function() CType(Member(Form, "hist_pi"), Array).Cast(Of Object)().
            Where(Function(s) s.filename <> "").
            Select(Function(s) Tuple.Create(CType(s.pb, PictureBox), CStr(s.filename))).ToList())
    End Function

    Public Function WaitShown(ByVal count As Integer) As List(Of Tuple(Of PictureBox, String))
        Wait(Function() Slots().Count >= count, count & " pictures shown")
        Return Slots()
    End Function

    ''' <summary>The picture box whose URL ends so.</summary>
    Public Function Picture(ByVal ending As String) As PictureBox
        Return Slots().First(Function(s) CStr(s.Item1.Tag).Split(" "c)(0).EndsWith(ending)).Item1
    End Function

    Public Function Front(ByVal pb As PictureBox) As Integer
        Return [Get](Function() Form.Controls.GetChildIndex(pb))
    End Function

    ''' <summary>The filter words the main window holds.</summary>
    Public Function FilterWords() As String()
        Return [Get](Function() CType(Common("bad_words").GetValue(Nothing), ListBox).Items.Cast(Of String)().ToArray())
    End Function

    Public Function Log() As String
        Return [Get](Function() String.Join(vbLf, CType(Member(Form, "outDrop"), ListBox).Items.Cast(Of String)()))
    End Function

    Public Sub WaitLog(ByVal text As String)
        Wait(Function() Log().Contains(text), "log line " & text & vbLf & Log())
    End Sub

    ''' <summary>
    ''' Ends the form's thread. pump returns only to end the process, and its On Error Resume Next
    ''' swallows an abort, so dialogs are closed and its byte counter list is taken away: its next
    ''' pass fails out of Load.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        [Do](Sub()
                 For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToList()
                     dialog.Close()
                 Next
                 Form.Hide()
                 GetType(Form1).GetProperty("bytesbox", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Form, Nothing)
             End Sub)
        ui.Join(10000)
    End Sub
End Class
