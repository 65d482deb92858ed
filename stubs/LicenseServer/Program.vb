' Stand-in for the maker's license server, which can't be had. It always refuses: every request is
' decoded and printed, then answered 403 Forbidden with an empty body. No licence code is made.
Module Program
    Sub Main(args As String())
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("License server stand-in on " & args(0) & ", refusing every request")

        Do
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim body As New IO.MemoryStream
            context.Request.InputStream.CopyTo(body)
            Try
                Dim request As AutoprovSharedLibs.Structures.Licensing.Request =
                    HelpersObnorelPublic.Data.DeserializeObject(Of AutoprovSharedLibs.Structures.Licensing.Request)(body.ToArray(), True, AutoprovSharedLibs.Consts.Security.RequestSaltKey)
                Console.WriteLine(request.RequestType.ToString() & " " & request.ShopCustomerGUID)
            Catch ex As Exception
                Console.WriteLine("could not decode the request: " & ex.Message)
            End Try
            context.Response.StatusCode = Net.HttpStatusCode.Forbidden
            context.Response.Close()
        Loop
    End Sub
End Module
