' Stand-in for the SMS gateway: takes the GET of /api/web2sms.php on the prefix given (http://+:PORT/),
' prints each message it takes and answers with the recipient and a running message number.
Module Gateway
    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Dim count = 0
        Do
            Dim context = listener.GetContext()
            Dim query = context.Request.QueryString
            Dim answer = "Unknown request"
            context.Response.StatusCode = 404
            If context.Request.Url.AbsolutePath = "/api/web2sms.php" Then
                count += 1
                Console.WriteLine("SMS {0} from {1} ({2}) to {3}: {4}", count, query("sender"), query("username"), query("to"), query("message"))
                answer = "Sent " & count & " to " & query("to")
                context.Response.StatusCode = 200
            End If
            Dim body = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub
End Module
