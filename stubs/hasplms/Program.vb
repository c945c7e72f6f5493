' Stand-in for the HASP license manager service (hasplms), which can't be had here: serves on
' localhost:1947 the pages of its web interface that CheckHaspDriver reads. The plugged-in keys and
' the installed drivers come from a keys file (argument 1; stubs/keys.txt is a sample), read again at
' each request; a key blinks from action.html?blinkon=ID to ?blinkoff=ID while this program runs.
'   key|vendor ID|key ID|configuration (may be empty)|product ID (may be empty)
'   driver|field|field|...
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Private ReadOnly blinking As New HashSet(Of String)

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:1947/")
        listener.Start()
        Console.WriteLine("hasplms started on http://localhost:1947/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim request As HttpListenerRequest = context.Request
            Dim rows As String()() = File.ReadAllLines(args(0)).Where(Function(l) l.Contains("|") AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split("|"c)).ToArray()
            Dim keys = rows.Where(Function(r) r(0) = "key").ToArray()
            Dim page As String = Nothing
            Select Case request.Url.AbsolutePath
                Case "/_int_/tab_dev.html"
                    page = DevicePage(keys)
                Case "/_int_/tab_prod.html"
                    page = ProductPage(keys.FirstOrDefault(Function(k) k(2) = request.QueryString("haspid")))
                Case "/_int_/tab_diag2.html"
                    page = "{drivers:""" & String.Join("$", rows.Where(Function(r) r(0) = "driver").Select(Function(r) String.Join("|", r.Skip(1)))) & """}," & vbLf & "{thr:""""}"
                Case "/_int_/action.html"
                    If request.QueryString("blinkon") IsNot Nothing Then blinking.Add(request.QueryString("blinkon"))
                    If request.QueryString("blinkoff") IsNot Nothing Then blinking.Remove(request.QueryString("blinkoff"))
                    page = "OK"
            End Select
            If page Is Nothing Then context.Response.StatusCode = 404 : page = "Not Found"
            Dim body As Byte() = Encoding.UTF8.GetBytes(page)
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ' One detail object a key, separated by "},\n{", then the count object as the page's last {...}.
    Private Function DevicePage(keys As String()()) As String
        Dim details = keys.Select(Function(k, i) "{""ndx"":" & (i + 1) & ",""vid"":" & Quote(k(1)) & ",""haspid"":" & Quote(k(2)) &
                                      ",""bli"":""" & If(blinking.Contains(k(2)), "2", "0") & """,""configuration"":" & Quote(k(3)) & "}," & vbLf)
        Return "[" & String.Concat(details) & "{""cnt"":" & keys.Length & "}]"
    End Function

    ' The product ID stands 6 characters after "prid:" and ends 4 characters before "prname".
    Private Function ProductPage(key As String()) As String
        If key Is Nothing OrElse key.Length < 5 OrElse key(4) = "" Then Return "[]"
        Return "[{haspid:""" & key(2) & """," & vbLf & " prid:""" & key(4) & """," & vbLf & " prname:""""}]"
    End Function

    Private Function Quote(s As String) As String
        Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Module
