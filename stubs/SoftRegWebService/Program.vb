' Stand-in for the maker's registration web service (not available): a small HTTP server on this
' machine at CommonData's local address. It reads the form that BuildWebRequest posts to /register
' and answers in the XML that ErrorHandling reads. It is a licence server that holds no licences,
' so it always refuses. Start it with the script "serve" beside this file.
Imports System.IO
Imports System.Net
Imports System.Text

Module Program

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add(If(args.Length > 0, args(0), "http://dalnono.localhost:8888/"))
        listener.Start()
        Console.WriteLine("Registration web service stand-in listening on " & listener.Prefixes.First())
        Do
            Dim context = listener.GetContext()
            Dim request = context.Request
            Dim body = New StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd()
            Dim status = 200
            Dim answer As String
            If request.HttpMethod <> "POST" OrElse request.Url.AbsolutePath.TrimEnd("/"c) <> "/register" Then
                status = 404
                answer = "<error>not found</error>"
            Else
                answer = Refusal(ReadForm(body))
            End If
            Console.WriteLine($"{request.HttpMethod} {request.Url.AbsolutePath} -> {answer}")
            Dim bytes = Encoding.UTF8.GetBytes(answer)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>The fields of the posted form: each pair is split at its first "=" and its value
    ''' URL-decoded, as BuildWebRequest encodes it.</summary>
    Private Function ReadForm(Body As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each pair In Body.Split("&"c)
            Dim i = pair.IndexOf("="c)
            If i > 0 Then fields(pair.Substring(0, i)) = WebUtility.UrlDecode(pair.Substring(i + 1))
        Next
        Return fields
    End Function

    ''' <summary>A request without user id, e-mail or a request key that carries a program id at
    ''' positions 10 to 12 is malformed; any other names a program that is not in this server's
    ''' (empty) licence database.</summary>
    Private Function Refusal(Fields As Dictionary(Of String, String)) As String
        Dim requestKey As String = Nothing
        If Not Fields.TryGetValue("request", requestKey) OrElse requestKey.Length < 13 OrElse
           String.IsNullOrEmpty(If(Fields.ContainsKey("guid"), Fields("guid"), Nothing)) OrElse
           String.IsNullOrEmpty(If(Fields.ContainsKey("email"), Fields("email"), Nothing)) Then
            Return "<error>malformed registration request</error>"
        End If
        Return $"<error>program Not In db: {WebUtility.HtmlEncode(requestKey.Substring(10, 3))}</error>"
    End Function

End Module
