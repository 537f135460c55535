' Stand-in for the vendor's web services (the two licence services, the products service and the statistics service): serves
' them over HTTP on 127.0.0.1 at the port given as the only argument, until it is stopped. The first
' segment of a request's path names the service.

Module Program

    ''' <summary>Services by path segment. Another service is one more file and one more line here.</summary>
    ReadOnly Services As New Dictionary(Of String, Action(Of HttpListenerContext))(StringComparer.OrdinalIgnoreCase) From {
        {"MinetraLicenseService", AddressOf RefusingService.Serve},
        {"MinetraMxLicenseService", AddressOf RefusingService.Serve},
        {"ProductsService", AddressOf RefusingService.Serve},
        {"Statistics", AddressOf StatisticsService.Serve}
    }

    Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length <> 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: VendorServices <port>")
            Return 2
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        listener.Start()
        Console.WriteLine("listening on http://127.0.0.1:{0}/", port)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim service As Action(Of HttpListenerContext) = Nothing
            Try
                If Services.TryGetValue(context.Request.Url.Segments.ElementAtOrDefault(1)?.TrimEnd("/"c) & "", service) Then
                    service(context)
                Else
                    context.Response.StatusCode = 404
                End If
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                context.Response.StatusCode = 400
            End Try
            context.Response.Close()
        Loop
    End Function

End Module
