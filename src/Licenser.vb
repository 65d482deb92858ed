''' <summary>
''' Talks to a license server. Each operation fills a Structures.Licensing.Request with the current
''' time, a RequestType and that operation's fields. It serializes the request with the shared salt
''' and posts it to the address built by BuildServiceURI. Calls that return one license code go
''' through ResponseLicenseCode, which checks the status before decoding. List queries decode
''' whatever bytes come back, and the Boolean calls report success only as the absence of an
''' exception from the post. The GET and SET instances each keep only the server base URI given to
''' their constructor.
''' </summary>
Public Class Licenser

    ''' <summary>
    ''' Appends the fixed service path and query to the base, adding a slash only when the base is
    ''' non-empty and lacks one. For example, base 'srv' and base 'srv/' both give
    ''' 'srv/services.aspx?phone_licensing_x', while an empty or Nothing base gives just
    ''' 'services.aspx?phone_licensing_x'.
    ''' </summary>
    Private Shared Function BuildServiceURI(ByVal licenseServerURI As String) As String
        ' VB string comparison treats Nothing as an empty string, so this test is False for both
        ' Nothing and "" and True for any other text. That keeps a missing base from producing a
        ' leading slash.
        If (licenseServerURI > "") Then
            If Not licenseServerURI.EndsWith("/") Then
                licenseServerURI &= "/"
            End If
        End If

        Return licenseServerURI & "services.aspx?phone_licensing_x"
    End Function

    ''' <summary>
    ''' Used by every method that returns a single license code: it builds the address, serializes
    ''' and posts the request, then decodes the reply into the wrapper's LicenseCode. A failed
    ''' decode is caught and reported through Error, and post failures surface through StatusCode
    ''' and Ex, so callers must inspect those before trusting the code.
    ''' </summary>
    Private Shared Function ResponseLicenseCode(
            ByVal licenseServerURI As String,
            ByVal requData As Structures.Licensing.Request,
            ByVal timeout As Integer) As RespObjects.LicenseCode

        Dim serviceURI As String = BuildServiceURI(licenseServerURI)

        ' Every method in this file passes the same True flag and salt key to SerializeObject and
        ' to the deserializers. Changing either one has to be done everywhere at once, or requests
        ' and replies stop matching.
        Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
            requData,
            True,
            Consts.Security.RequestSaltKey)

        Dim respData As Byte() = Nothing

        ' LicenseCode starts as an empty Structures.LicenseCode, so callers get a non-Nothing
        ' object even when the post fails, decoding is skipped, or decoding throws.
        Dim r As New RespObjects.LicenseCode With {
            .LicenseCode = New Structures.LicenseCode
        }

        ' StatusCode and Ex are properties of r. If the helper takes them ByRef, VB copies them in
        ' and writes them back after the call, which is how the post's status and exception end up
        ' on the result.
        HelpersObnorelPublic.HTTP.RequestPostFromURL(
            serviceURI,
            requestData,
            timeout,
            respData,
            r.StatusCode,
            r.Ex
        )

        ' Decoding runs only on an OK status. Error has not been assigned yet, and VB compares a
        ' Nothing string as equal to "", so the second half of the test holds at this point.
        If (r.StatusCode = Net.HttpStatusCode.OK And r.Error = "") Then
            Try
                ' The reply is decoded with the same flag and salt that encoded the request.
                r.LicenseCode = HelpersObnorelPublic.Data.DeserializeObject(Of Structures.LicenseCode)(respData, True, Consts.Security.RequestSaltKey)
            Catch ex As Exception
                ' The caught exception is discarded and only this fixed message is kept. Ex still
                ' holds whatever the post reported, and LicenseCode stays the empty placeholder.
                r.Error = "Error while trying to deserialize resp-data"
            End Try
        End If

        Return r
    End Function

    ''' <summary>
    ''' These wrappers carry a decoded payload together with the HTTP status, an error message and
    ''' any exception, so a failed call can be told apart from an empty result.
    ''' </summary>
    Public Class RespObjects
        Public Class LicenseCode
            Property LicenseCode As Structures.LicenseCode
            Property StatusCode As Net.HttpStatusCode
            Property [Error] As String
            Property Ex As Exception
        End Class

        Public Class LicenseCodes
            Property LicenseCode As List(Of Structures.LicenseCode)
            Property StatusCode As Net.HttpStatusCode
            Property [Error] As String
            Property Ex As Exception
        End Class
    End Class

    Public Class CustomerLicenseCodes
        Public Class [GET]
            ''' <summary>
            ''' The base address is stored as given. BuildServiceURI adds the slash and service path
            ''' on every call, so the constructor accepts a base with or without a trailing slash.
            ''' </summary>
            Private pLicenseServerURI As String
            Public Sub New(ByVal LicenseServerURI As String)
                pLicenseServerURI = LicenseServerURI
            End Sub

            ''' <summary>
            ''' Sends a ClearRedondantLicenseCodes request for the customer and discards all outputs
            ''' of the post, so the caller cannot learn the outcome. The Obsolete attribute makes
            ''' the compiler warn at each call site.
            ''' </summary>
            <Obsolete()>
            Public Sub ClearRedondantLicenseCodes(ByVal customerGUID As String, ByVal timeout As Integer)
                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.ClearRedondantLicenseCodes,
                    .ShopCustomerGUID = customerGUID
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )
            End Sub

            ''' <summary>
            ''' Fetches the license codes of one customer GUID as a list.
            ''' </summary>
            Public Function GetLicenseCodes(ByVal customerGUID As String, ByVal timeout As Integer) As List(Of Structures.LicenseCode)
                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCodes,
                    .ShopCustomerGUID = customerGUID
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                ' These locals receive the post's status and exception but are never read
                ' afterwards; only respData feeds the return value.
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )

                ' Unlike ResponseLicenseCode, no status test guards this decode. Whatever respData
                ' holds after the post is handed to DeserializeList with the shared flag and salt.
                Return HelpersObnorelPublic.Data.DeserializeList(Of Structures.LicenseCode)(respData, True, Consts.Security.RequestSaltKey)
            End Function

            ''' <summary>
            ''' Follows the same flow as GetLicenseCodes, but the request also carries licenseKey
            ''' and the reply is decoded into LicenseCodesPhoneID items.
            ''' </summary>
            Public Function GetLicenseCodesPhoneIDs(ByVal customerGUID As String, ByVal licenseKey As String, ByVal timeout As Int32) As List(Of Structures.LicenseCodesPhoneID)
                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCodesPhoneIDs,
                    .ShopCustomerGUID = customerGUID,
                    .LicenseKey = licenseKey
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )

                ' The same unguarded decode as in GetLicenseCodes applies here.
                Return HelpersObnorelPublic.Data.DeserializeList(Of Structures.LicenseCodesPhoneID)(respData, True, Consts.Security.RequestSaltKey)
            End Function

            ''' <summary>
            ''' Asks for the code of one invoice and article, also sending the related invoice
            ''' GUIDs. Transport and decoding go through ResponseLicenseCode, so failures come back
            ''' inside the wrapper.
            ''' </summary>
            Public Function GetLicenseCode(ByVal customerGUID As String, ByVal invoiceGUID As String, ByVal articleGUID As String, ByVal invoiceDate As DateTime, ByVal invoiceUpdateGUIDs As ArrayList, ByVal timeout As Int32) As RespObjects.LicenseCode
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCode,
                    .ShopCustomerGUID = customerGUID,
                    .ShopInvoiceGUID = invoiceGUID,
                    .ArticleGUID = articleGUID,
                    .LicenseDate = invoiceDate,
                    .invoiceGUIDs = invoiceUpdateGUIDs
                }

                Return ResponseLicenseCode(pLicenseServerURI, reqDataLicense, timeout)
            End Function

            ''' <summary>
            ''' This variant sends lists of invoice and article GUIDs in place of the single
            ''' ShopInvoiceGUID and ArticleGUID. It adds the customer, invoice, brand, scheme,
            ''' quantity and name fields that GenerateLicenseCode also sends.
            ''' </summary>
            Public Function GetLicenseCode_v2(ByVal customerGUID As String, ByVal invoiceGUIDs As ArrayList, ByVal articleGUIDs As ArrayList, ByVal invoiceDate As DateTime,
                                              ByVal customerNumber As String, ByVal invoiceNumber As String, ByVal brandIndex As Integer, ByVal schemeGUID As String, ByVal quantity As Integer, ByVal firstname As String, ByVal lastname As String, ByVal company As String,
                                              ByVal timeout As Integer) As RespObjects.LicenseCode
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.GetCustomerLicenseCode_v2,
                    .ShopCustomerGUID = customerGUID,
                    .invoiceGUIDs = invoiceGUIDs,
                    .articleGUIDs = articleGUIDs,
                    .LicenseDate = invoiceDate,
                    .CustomerNumber = customerNumber,
                    .InvoiceNumber = invoiceNumber,
                    .BrandIndex = brandIndex,
                    .SchemeGUID = schemeGUID,
                    .Quantity = quantity,
                    .Firstname = firstname,
                    .Lastname = lastname,
                    .Company = company
                }

                Return ResponseLicenseCode(pLicenseServerURI, reqDataLicense, timeout)
            End Function

            ''' <summary>
            ''' Takes no customer argument. The request names its sender only through
            ''' InternCustomerGUID, set to a fixed string, and leaves ShopCustomerGUID unset. The
            ''' reply is decoded exactly as in GetLicenseCodes.
            ''' </summary>
            Public Function GetAllShopLicenseCodes(ByVal timeout As Integer) As List(Of Structures.LicenseCode)
                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.GetAllShopLicenseCodes,
                    .InternCustomerGUID = "obnorel_client_shop"
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )

                Return HelpersObnorelPublic.Data.DeserializeList(Of Structures.LicenseCode)(respData, True, Consts.Security.RequestSaltKey)
            End Function
        End Class

        ''' <summary>
        ''' Holds a base URI the same way GET does. Of its calls, only GenerateLicenseCode returns
        ''' the server's reply; the rest return a Boolean.
        ''' </summary>
        Public Class [SET]
            Private pLicenseServerURI As String
            Public Sub New(ByVal LicenseServerURI As String)
                pLicenseServerURI = LicenseServerURI
            End Sub

            ''' <summary>
            ''' Sends a CreateLicenseCode request with every customer, invoice, article, brand,
            ''' scheme, quantity and name field in one call. Check StatusCode and Error on the
            ''' result before using LicenseCode, which otherwise stays an empty placeholder.
            ''' </summary>
            Public Function GenerateLicenseCode(
                    ByVal customerGUID As String,
                    ByVal invoiceGUID As String,
                    ByVal articleGUID As String,
                    ByVal customerNumber As String,
                    ByVal invoiceNumber As String,
                    ByVal brandIndex As Integer,
                    ByVal schemeGUID As String,
                    ByVal invoiceDate As DateTime,
                    ByVal quantity As Integer,
                    ByVal firstname As String,
                    ByVal lastname As String,
                    ByVal company As String,
                    ByVal timeout As Integer) As RespObjects.LicenseCode

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.CreateLicenseCode,
                    .ShopCustomerGUID = customerGUID,
                    .ShopInvoiceGUID = invoiceGUID,
                    .ArticleGUID = articleGUID,
                    .CustomerNumber = customerNumber,
                    .InvoiceNumber = invoiceNumber,
                    .BrandIndex = brandIndex,
                    .SchemeGUID = schemeGUID,
                    .LicenseDate = invoiceDate,
                    .Quantity = quantity,
                    .Firstname = firstname,
                    .Lastname = lastname,
                    .Company = company
                }

                Return ResponseLicenseCode(pLicenseServerURI, reqDataLicense, timeout)
            End Function

            ''' <summary>
            ''' Identifies the license by customer, invoice and article GUIDs, and sends only the
            ''' new date and quantity with it.
            ''' </summary>
            Public Function UpdateLicenseKey(
                    ByVal customerGUID As String,
                    ByVal invoiceGUID As String,
                    ByVal articleGUID As String,
                    ByVal newLicenseDate As DateTime,
                    ByVal newQuantity As Integer,
                    ByVal timeout As Integer) As Boolean

                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.UpdateLicenseCode,
                    .ShopCustomerGUID = customerGUID,
                    .ShopInvoiceGUID = invoiceGUID,
                    .ArticleGUID = articleGUID,
                    .LicenseDate = newLicenseDate,
                    .Quantity = newQuantity
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )

                ' Success means only that the post reported no exception. The status code and
                ' reply bytes are not examined, so a non-OK status without an exception still
                ' returns True.
                Return (respExeption Is Nothing)
            End Function

            ''' <summary>
            ''' Unregisters one phone ID for the customer, using the same exception-only success
            ''' rule as UpdateLicenseKey.
            ''' </summary>
            Public Function UnregisterPhone(
                    ByVal customerGUID As String,
                    ByVal phoneIdGUID As String,
                    ByVal timeout As Integer) As Boolean

                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim reqDataDevice As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.UnregisterPhone,
                    .ShopCustomerGUID = customerGUID,
                    .PhoneIdGUID = phoneIdGUID
                }

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataDevice,
                    True,
                    Consts.Security.RequestSaltKey)

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI,
                    requestData,
                    timeout,
                    respData,
                    respStatusCode,
                    respExeption
                )

                Return (respExeption Is Nothing)
            End Function

            ''' <summary>
            ''' In the four v2018 calls, timeout is the first parameter instead of the last. License
            ''' fields travel in the nested v2018data object keyed by licenseGUID, while
            ''' ShopCustomerGUID stays on the outer request.
            ''' </summary>
            Public Function v2018_ModifyQuantity(timeout As Int32, ByVal customerGUID As String, ByVal licenseGUID As String, ByVal licenseCounter As Int32, ByVal factor As Double) As Boolean
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.v2018_ModifyQuantity,
                    .ShopCustomerGUID = customerGUID,
                    .v2018data = New Structures.Licensing.Request.v2018 With {
                        .LicenseGUID = licenseGUID,
                        .LicenseCounter = licenseCounter,
                        .Factor = factor
                    }
                }

                ' Building the address after the request object changes nothing, because
                ' BuildServiceURI reads only pLicenseServerURI.
                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey
                )

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI, requestData,
                    timeout, respData,
                    respStatusCode, respExeption
                )

                Return (respExeption Is Nothing)
            End Function


            ''' <summary>
            ''' Only LicenseGUID and LicenseDate are assigned on v2018data; this call leaves the
            ''' counter, factor and other fields unassigned.
            ''' </summary>
            Public Function v2018_ModifyLicenseDate(timeout As Int32, ByVal customerGUID As String, ByVal licenseGUID As String, ByVal licenseDate As DateTime) As Boolean
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.v2018_ModifyLicenseDate,
                    .ShopCustomerGUID = customerGUID,
                    .v2018data = New Structures.Licensing.Request.v2018 With {
                        .LicenseGUID = licenseGUID,
                        .LicenseDate = licenseDate
                    }
                }

                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey
                )

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI, requestData,
                    timeout, respData,
                    respStatusCode, respExeption
                )

                Return (respExeption Is Nothing)
            End Function

            ''' <summary>
            ''' Sends licenseGUID and otherLicenseGUID together with the counter, factor and date in
            ''' one request. Nothing here orders or validates the two GUIDs before they are posted.
            ''' </summary>
            Public Function v2018_MergeLicenses(timeout As Int32, ByVal customerGUID As String, ByVal licenseGUID As String, ByVal licenseCounter As Int32, ByVal factor As Double, ByVal licenseDate As DateTime, ByVal otherLicenseGUID As String) As Boolean
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.v2018_MergeLicenses,
                    .ShopCustomerGUID = customerGUID,
                    .v2018data = New Structures.Licensing.Request.v2018 With {
                        .LicenseGUID = licenseGUID,
                        .OtherLicenseGUID = otherLicenseGUID,
                        .LicenseCounter = licenseCounter,
                        .Factor = factor,
                        .LicenseDate = licenseDate
                    }
                }

                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey
                )

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI, requestData,
                    timeout, respData,
                    respStatusCode, respExeption
                )

                Return (respExeption Is Nothing)
            End Function

            ''' <summary>
            ''' Assigns only LicenseGUID and IsActive on v2018data, so one method both activates and
            ''' deactivates depending on the flag.
            ''' </summary>
            Public Function v2018_SetLicenseActivation(timeout As Int32, ByVal customerGUID As String, ByVal licenseGUID As String, ByVal IsActive As Boolean) As Boolean
                Dim reqDataLicense As New Structures.Licensing.Request With {
                    .TimeStamp = Now,
                    .RequestType = Structures.Licensing.RequestType.v2018_SetLicenseActivation,
                    .ShopCustomerGUID = customerGUID,
                    .v2018data = New Structures.Licensing.Request.v2018 With {
                        .LicenseGUID = licenseGUID,
                        .IsActive = IsActive
                    }
                }

                Dim serviceURI As String = BuildServiceURI(pLicenseServerURI)

                Dim requestData As Byte() = HelpersObnorelPublic.Data.SerializeObject(
                    reqDataLicense,
                    True,
                    Consts.Security.RequestSaltKey
                )

                Dim respData As Byte() = Nothing
                Dim respStatusCode As Net.HttpStatusCode = Net.HttpStatusCode.OK
                Dim respExeption As Exception = Nothing

                HelpersObnorelPublic.HTTP.RequestPostFromURL(
                    serviceURI, requestData,
                    timeout, respData,
                    respStatusCode, respExeption
                )

                ' Like every other Boolean method in SET, this returns True unless the post
                ' reported an exception, whatever the HTTP status.
                Return (respExeption Is Nothing)
            End Function

        End Class
    End Class
End Class
