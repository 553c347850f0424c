' A stand-in of the site www.videohost.example: its home and setup page, each a small HTML page; anything else is 404.
Public Module Site
    Private ReadOnly Pages As New Dictionary(Of String, String) From {{"/svideo", "home"}, {"/svideo/autosetup-lumia.php", "setup"}}

    Sub Main(args As String())
        Listen(If(args.Length > 0, CInt(args(0)), 8080))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Listens on the port for any host, as requests through http_proxy carry the site's own.</summary>
    Public Function Listen(port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://*:{port}/")
        listener.Start()
        Task.Run(Sub()
                     Do
                         Dim context = listener.GetContext(), page As String = Nothing
                         If context.Request.HttpMethod = "GET" AndAlso Pages.TryGetValue(context.Request.Url.AbsolutePath, page) Then
                             context.Response.OutputStream.Write(Text.Encoding.UTF8.GetBytes($"<html><body><h1>videohost.example {page}</h1></body></html>"))
                         Else
                             context.Response.StatusCode = 404
                         End If
                         context.Response.Close()
                     Loop
                 End Sub)
        Return listener
    End Function
End Module
