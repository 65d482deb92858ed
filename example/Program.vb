' Uses the library as a shop's back end would: example <server URI> [session id] [license counter]
Module Program
    Sub Main(args As String())
        Dim sessionId As String = If(args.Length > 1, args(1), "session-1")
        Dim licenseCounter As Integer = If(args.Length > 2, CInt(args(2)), 4)
        Console.WriteLine("Session key: " & Helpers.GenerateEncryptionKey(sessionId))
        ' The default counter of 4 falls in the 3 to 5 tier, so this prints 1.5. A test key would
        ' print 1.0 instead.
        Console.WriteLine("Factor for " & licenseCounter & " licenses: " & Helpers.GetFactor(False, licenseCounter))

        Dim customerGUID As String = "customer-1"
        ' The setter and getter share one server URI. Each call posts its own encrypted request
        ' and waits up to the 5000 ms timeout passed to it.
        Dim setter As New Licenser.CustomerLicenseCodes.SET(args(0))
        Dim getter As New Licenser.CustomerLicenseCodes.GET(args(0))

        Print("GenerateLicenseCode", setter.GenerateLicenseCode(customerGUID, "invoice-1", "article-1", "C-100", "I-200", 1, "scheme-1", Today, licenseCounter, "Ada", "Lovelace", "Shop", 5000))
        Print("GetLicenseCode", getter.GetLicenseCode(customerGUID, "invoice-1", "article-1", Today, New ArrayList, 5000))
        ' This asks for one more license and a date one year on. A refused or failed update prints
        ' False.
        Console.WriteLine("UpdateLicenseKey: " & setter.UpdateLicenseKey(customerGUID, "invoice-1", "article-1", Today.AddYears(1), licenseCounter + 1, 5000))
    End Sub

    Private Sub Print(ByVal callName As String, ByVal result As Licenser.RespObjects.LicenseCode)
        ' A refused call leaves Ex set and LicenseKey Nothing, so only Ex needs the Nothing check
        ' before its Message is read.
        Console.WriteLine(callName & ": StatusCode " & result.StatusCode.ToString() & ", Error " & result.Error &
                          ", Ex " & If(result.Ex Is Nothing, "", result.Ex.Message) & ", LicenseKey " & result.LicenseCode.LicenseKey)
    End Sub
End Module
