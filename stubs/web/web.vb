''' <summary>
''' Stand-in web for WebSpigot (not the real sites): an HTTP/1.0 server on 127.0.0.1 that the
''' program reaches through http_proxy, so each request arrives as "GET http://host/path HTTP/1.0".
''' FOLDER/host/path is the file for http://host/path. The two random-link services answer 302 to
''' one of the folder's .html pages picked at random; the latest-pictures page lists the folder's
''' .jpg and .gif files as img='URL'. Each address served is appended to RECORD.
''' Usage: mono web.exe FOLDER PORT [RECORD]
''' </summary>
Module web
    Private ReadOnly RANDOM_LINKS() As String = {"http://www.altavista.com/image/randomlink", "http://random.yahoo.com/fast/ryl"}
    Private Const LATEST_PICTURES As String = "http://www.livejournal.com/stats/latest-img.bml"
    Private root As String
    Private record As String
    Private ReadOnly rando As New Random()

    Sub Main(ByVal args() As String)
        root = Path.GetFullPath(args(0)).TrimEnd(Path.DirectorySeparatorChar)
        If args.Length > 2 Then record = Path.GetFullPath(args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(1)))
        listener.Start()
        Console.WriteLine("serving " & root & " on port " & args(1))
        Do
            ThreadPool.QueueUserWorkItem(AddressOf serve, listener.AcceptTcpClient())
        Loop
    End Sub

    ''' <summary>Every file of the folder as its address, sorted.</summary>
    Private Function addresses(ByVal ParamArray suffixes() As String) As List(Of String)
        Dim found As New List(Of String)
        For Each f As String In Directory.GetFiles(root, "*", SearchOption.AllDirectories)
            If Array.IndexOf(suffixes, Path.GetExtension(f).ToLower()) >= 0 Then
                found.Add("http://" & f.Substring(root.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c))
            End If
        Next
        found.Sort(StringComparer.Ordinal)
        Return found
    End Function

    Private Sub serve(ByVal state As Object)
        Using client As TcpClient = CType(state, TcpClient)
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim url As String = reader.ReadLine().Split(" "c)(1)
            Do While reader.ReadLine() <> ""
            Loop

            Dim status As String = "200 OK"
            Dim headers As String = ""
            Dim body() As Byte = {}
            If Array.IndexOf(RANDOM_LINKS, url) >= 0 Then
                Dim pages As List(Of String) = addresses(".html")
                status = "302 Found"
                headers = "Location: " & pages(rando.Next(pages.Count)) & vbCrLf
            ElseIf url = LATEST_PICTURES Then
                Dim page As New StringBuilder("<html><body>" & vbLf)
                For Each picture As String In addresses(".jpg", ".gif")
                    page.Append("<lj img='" & picture & "'>" & vbLf)
                Next
                body = Encoding.ASCII.GetBytes(page.Append("</body></html>" & vbLf).ToString())
            Else
                Dim file As String = Path.Combine(root, url.Substring("http://".Length).Replace("/"c, Path.DirectorySeparatorChar))
                If IO.File.Exists(file) Then
                    body = IO.File.ReadAllBytes(file)
                Else
                    status = "404 Not Found"
                End If
            End If

            If record IsNot Nothing Then
                SyncLock rando
                    IO.File.AppendAllText(record, url & vbLf)
                End SyncLock
            End If
            Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & headers & _
                "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            stream.Write(body, 0, body.Length)
        End Using
    End Sub
End Module
