''' <summary>
''' Checks that each licensing call of the GET and SET classes posts one encrypted request to the
''' server and maps the server's answer into its result. Post opens a one-shot loopback HttpListener
''' on a free port and runs the call against it on the test thread. It then decodes the captured
''' body with the shared salt key so each test can check the request's fields. Most tests let the
''' listener answer 403 with no body and check how each call reports refusal. List calls give
''' Nothing, Boolean calls give False, and code calls give an empty LicenseCode that carries the
''' status and exception. The last test answers 200 with a body that cannot be decrypted.
''' </summary>
Public Class LicenserTests
    ''' <summary>
    ''' Runs call against a loopback listener that answers once with status and answer, checks the
    ''' posted path and time stamp, and hands back the decoded request and the call's result.
    ''' </summary>
    Private Shared Function Post(Of TResult)(ByVal [call] As Func(Of String, TResult),
                                             Optional ByVal trailingSlash As Boolean = True,
                                             Optional ByVal status As Integer = 403,
                                             Optional ByVal answer As Byte() = Nothing) As (Request As Structures.Licensing.Request, Result As TResult)
        ' Binding port 0 lets the OS pick a free port. The socket is stopped at once so the
        ' HttpListener can take that port.
        Dim portFinder As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        portFinder.Start()
        Dim serverURI As String = "http://127.0.0.1:" & CType(portFinder.LocalEndpoint, Net.IPEndPoint).Port
        portFinder.Stop()

        Using listener As New Net.HttpListener
            listener.Prefixes.Add(serverURI & "/")
            listener.Start()
            ' The listener serves exactly one request on a background task, because the call under
            ' test blocks the test thread until it gets an answer. The body is read in full before
            ' the status is set.
            Dim served = Task.Run(Function()
                                      Dim context As Net.HttpListenerContext = listener.GetContext()
                                      Dim body As New IO.MemoryStream
                                      context.Request.InputStream.CopyTo(body)
                                      context.Response.StatusCode = status
                                      ' Without an answer the response body is empty, which is
                                      ' what a refusing server sends.
                                      If answer IsNot Nothing Then context.Response.OutputStream.Write(answer, 0, answer.Length)
                                      context.Response.Close()
                                      Return (Path:=context.Request.RawUrl, Body:=body.ToArray())
                                  End Function)

            Dim result As TResult = [call](If(trailingSlash, serverURI & "/", serverURI))

            ' This waits up to ten seconds. If the call never posts, GetContext never returns and
            ' the test fails with this message instead of hanging.
            Assert.True(served.Wait(10000), "nothing was posted")
            Assert.Equal("/services.aspx?phone_licensing_x", served.Result.Path)
            ' The body is AES-CBC data whose key is the SHA-256 of the salt key, with the 16-byte
            ' IV in front. A body sent without the same key fails to decode here.
            Dim request = HelpersObnorelPublic.Data.DeserializeObject(Of Structures.Licensing.Request)(served.Result.Body, True, Consts.Security.RequestSaltKey)
            ' The library stamps each request. Only the presence of a time stamp is checked, not
            ' its value.
            Assert.NotEqual(DateTime.MinValue, request.TimeStamp)
            Return (request, result)
        End Using
    End Function

    ''' <summary>
    ''' A refused code call keeps the 403 status and carries the exception from the non-success
    ''' check. It hands back a LicenseCode whose key is Nothing rather than a Nothing result.
    ''' </summary>
    Private Shared Sub AssertRefused(ByVal result As Licenser.RespObjects.LicenseCode)
        Assert.Equal(Net.HttpStatusCode.Forbidden, result.StatusCode)
        Assert.NotNull(result.Ex)
        Assert.Null(result.LicenseCode.LicenseKey)
    End Sub

    <Fact>
    Public Sub ClearRedondantLicenseCodes_PostsTheCustomer()
#Disable Warning BC40008
        ' ClearRedondantLicenseCodes returns nothing, so the lambda returns True only to fit
        ' Func(Of String, TResult). BC40008 is the obsolete-member warning, which this call
        ' raises.
        Dim posted = Post(Function(uri)
                              Call New Licenser.CustomerLicenseCodes.GET(uri).ClearRedondantLicenseCodes("cust-1", 5000)
                              Return True
                          End Function)
#Enable Warning BC40008

        Assert.Equal(Structures.Licensing.RequestType.ClearRedondantLicenseCodes, posted.Request.RequestType)
        Assert.Equal("cust-1", posted.Request.ShopCustomerGUID)
    End Sub

    <Fact>
    Public Sub GetLicenseCodes_IsRefusedWithNothing()
        ' This also covers a base URI without a trailing slash. A refused list call yields
        ' Nothing, not an empty list.
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetLicenseCodes("cust-1", 5000), trailingSlash:=False)

        Assert.Equal(Structures.Licensing.RequestType.GetCustomerLicenseCodes, posted.Request.RequestType)
        Assert.Equal("cust-1", posted.Request.ShopCustomerGUID)
        Assert.Null(posted.Result)
    End Sub

    <Fact>
    Public Sub GetLicenseCodesPhoneIDs_IsRefusedWithNothing()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetLicenseCodesPhoneIDs("cust-1", "KEY-1", 5000))

        Assert.Equal(Structures.Licensing.RequestType.GetCustomerLicenseCodesPhoneIDs, posted.Request.RequestType)
        ' Comparing arrays checks both fields in one assert, and their order matters.
        Assert.Equal({"cust-1", "KEY-1"}, {posted.Request.ShopCustomerGUID, posted.Request.LicenseKey})
        Assert.Null(posted.Result)
    End Sub

    <Fact>
    Public Sub GetLicenseCode_IsRefusedWithAnEmptyCode()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetLicenseCode("cust-1", "inv-1", "art-1", New DateTime(2026, 3, 1), New ArrayList From {"inv-0"}, 5000))

        Assert.Equal(Structures.Licensing.RequestType.GetCustomerLicenseCode, posted.Request.RequestType)
        Assert.Equal({"cust-1", "inv-1", "art-1"}, {posted.Request.ShopCustomerGUID, posted.Request.ShopInvoiceGUID, posted.Request.ArticleGUID})
        Assert.Equal(New DateTime(2026, 3, 1), posted.Request.LicenseDate)
        Assert.Equal(New ArrayList From {"inv-0"}, posted.Request.invoiceGUIDs)
        AssertRefused(posted.Result)
    End Sub

    <Fact>
    Public Sub GetLicenseCode_v2_IsRefusedWithAnEmptyCode()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetLicenseCode_v2("cust-1", New ArrayList From {"inv-1"}, New ArrayList From {"art-1"}, New DateTime(2026, 3, 1),
                                                                                                      "C-1", "I-1", 3, "scheme-1", 7, "Ada", "Lovelace", "Shop", 5000))
        Dim request = posted.Request

        Assert.Equal(Structures.Licensing.RequestType.GetCustomerLicenseCode_v2, request.RequestType)
        Assert.Equal({"cust-1", "C-1", "I-1", "scheme-1", "Ada", "Lovelace", "Shop"},
                     {request.ShopCustomerGUID, request.CustomerNumber, request.InvoiceNumber, request.SchemeGUID, request.Firstname, request.Lastname, request.Company})
        Assert.Equal(New ArrayList From {"inv-1"}, request.invoiceGUIDs)
        Assert.Equal(New ArrayList From {"art-1"}, request.articleGUIDs)
        Assert.Equal(New DateTime(2026, 3, 1), request.LicenseDate)
        ' In GetLicenseCode_v2 the positional 3 and 7 land in BrandIndex and Quantity, although 7
        ' comes after the scheme here and after the date in GenerateLicenseCode.
        Assert.Equal({3, 7}, {request.BrandIndex, request.Quantity})
        AssertRefused(posted.Result)
    End Sub

    <Fact>
    Public Sub GetAllShopLicenseCodes_IsRefusedWithNothing()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetAllShopLicenseCodes(5000))

        Assert.Equal(Structures.Licensing.RequestType.GetAllShopLicenseCodes, posted.Request.RequestType)
        ' This call takes no customer, so the library fills InternCustomerGUID with a fixed value
        ' of its own.
        Assert.Equal("obnorel_client_shop", posted.Request.InternCustomerGUID)
        Assert.Null(posted.Result)
    End Sub

    <Fact>
    Public Sub GenerateLicenseCode_IsRefusedWithAnEmptyCode()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).GenerateLicenseCode("cust-1", "inv-1", "art-1", "C-1", "I-1", 3, "scheme-1", New DateTime(2026, 3, 1), 7, "Ada", "Lovelace", "Shop", 5000))
        Dim request = posted.Request

        Assert.Equal(Structures.Licensing.RequestType.CreateLicenseCode, request.RequestType)
        Assert.Equal({"cust-1", "inv-1", "art-1", "C-1", "I-1", "scheme-1", "Ada", "Lovelace", "Shop"},
                     {request.ShopCustomerGUID, request.ShopInvoiceGUID, request.ArticleGUID, request.CustomerNumber, request.InvoiceNumber, request.SchemeGUID, request.Firstname, request.Lastname, request.Company})
        Assert.Equal(New DateTime(2026, 3, 1), request.LicenseDate)
        Assert.Equal({3, 7}, {request.BrandIndex, request.Quantity})
        AssertRefused(posted.Result)
    End Sub

    <Fact>
    Public Sub UpdateLicenseKey_IsRefusedWithFalse()
        ' Here the 9 goes to Quantity, and the date goes to LicenseDate.
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).UpdateLicenseKey("cust-1", "inv-1", "art-1", New DateTime(2027, 3, 1), 9, 5000))

        Assert.Equal(Structures.Licensing.RequestType.UpdateLicenseCode, posted.Request.RequestType)
        Assert.Equal({"cust-1", "inv-1", "art-1"}, {posted.Request.ShopCustomerGUID, posted.Request.ShopInvoiceGUID, posted.Request.ArticleGUID})
        Assert.Equal(New DateTime(2027, 3, 1), posted.Request.LicenseDate)
        Assert.Equal(9, posted.Request.Quantity)
        ' Boolean calls report a refusal as False rather than throwing.
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub UnregisterPhone_IsRefusedWithFalse()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).UnregisterPhone("cust-1", "phone-1", 5000))

        Assert.Equal(Structures.Licensing.RequestType.UnregisterPhone, posted.Request.RequestType)
        Assert.Equal({"cust-1", "phone-1"}, {posted.Request.ShopCustomerGUID, posted.Request.PhoneIdGUID})
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub v2018_ModifyQuantity_IsRefusedWithFalse()
        ' The v2018 calls take the timeout first, unlike the older calls. Their values go into the
        ' nested v2018data rather than into the top-level fields.
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).v2018_ModifyQuantity(5000, "cust-1", "lic-1", 12, 1.2))

        Assert.Equal(Structures.Licensing.RequestType.v2018_ModifyQuantity, posted.Request.RequestType)
        Assert.Equal({"cust-1", "lic-1"}, {posted.Request.ShopCustomerGUID, posted.Request.v2018data.LicenseGUID})
        Assert.Equal(12, posted.Request.v2018data.LicenseCounter)
        ' Factor survives the binary round trip exactly, so a plain Double comparison holds.
        Assert.Equal(1.2, posted.Request.v2018data.Factor)
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub v2018_ModifyLicenseDate_IsRefusedWithFalse()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).v2018_ModifyLicenseDate(5000, "cust-1", "lic-1", New DateTime(2027, 3, 1)))

        Assert.Equal(Structures.Licensing.RequestType.v2018_ModifyLicenseDate, posted.Request.RequestType)
        Assert.Equal({"cust-1", "lic-1"}, {posted.Request.ShopCustomerGUID, posted.Request.v2018data.LicenseGUID})
        Assert.Equal(New DateTime(2027, 3, 1), posted.Request.v2018data.LicenseDate)
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub v2018_MergeLicenses_IsRefusedWithFalse()
        ' The last argument, lic-2, becomes OtherLicenseGUID.
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).v2018_MergeLicenses(5000, "cust-1", "lic-1", 12, 1.2, New DateTime(2027, 3, 1), "lic-2"))
        Dim v2018 = posted.Request.v2018data

        Assert.Equal(Structures.Licensing.RequestType.v2018_MergeLicenses, posted.Request.RequestType)
        Assert.Equal({"cust-1", "lic-1", "lic-2"}, {posted.Request.ShopCustomerGUID, v2018.LicenseGUID, v2018.OtherLicenseGUID})
        Assert.Equal(12, v2018.LicenseCounter)
        Assert.Equal(1.2, v2018.Factor)
        Assert.Equal(New DateTime(2027, 3, 1), v2018.LicenseDate)
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub v2018_SetLicenseActivation_IsRefusedWithFalse()
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.SET(uri).v2018_SetLicenseActivation(5000, "cust-1", "lic-1", True))

        Assert.Equal(Structures.Licensing.RequestType.v2018_SetLicenseActivation, posted.Request.RequestType)
        Assert.Equal({"cust-1", "lic-1"}, {posted.Request.ShopCustomerGUID, posted.Request.v2018data.LicenseGUID})
        Assert.True(posted.Request.v2018data.IsActive)
        Assert.False(posted.Result)
    End Sub

    <Fact>
    Public Sub LicenseCodeCall_ReportsAnUndecodableAnswer()
        ' The 23-byte body splits into a 16-byte IV and 7 remaining bytes. That is not a whole
        ' 16-byte block, so decryption throws. Nothing is passed as the invoice list.
        Dim posted = Post(Function(uri) New Licenser.CustomerLicenseCodes.GET(uri).GetLicenseCode("cust-1", "inv-1", "art-1", Today, Nothing, 5000),
                          status:=200, answer:=Text.Encoding.UTF8.GetBytes("not an encrypted object"))

        ' The 200 status is kept, the decode failure is reported through Error, and LicenseKey
        ' stays Nothing.
        Assert.Equal(Net.HttpStatusCode.OK, posted.Result.StatusCode)
        Assert.Equal("Error while trying to deserialize resp-data", posted.Result.Error)
        Assert.Null(posted.Result.LicenseCode.LicenseKey)
    End Sub
End Class
