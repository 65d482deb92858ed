''' <summary>
''' Checks three pieces of shared helper logic: the session encryption key, the price factor tiers
''' and the encrypted round trip of messages. The expected key is computed separately from MD5, so
''' the helper is compared against an independent result. The round-trip test serializes a
''' LicenseCode and a Request with the salt key and reads them back, checking nested lists, enums
''' and the v2018 block. GetFactor is run across every tier edge, with separate cases for test keys.
''' </summary>
Public Class LocalJobsTests
    <Fact>
    Public Sub GenerateEncryptionKey_IsHexMd5OfSessionIdAndSalt()
        ' The session id is followed by the salt, and each MD5 byte is written as two lowercase
        ' hex digits, giving 32 characters.
        Dim expected As String = String.Concat(Security.Cryptography.MD5.HashData(Text.Encoding.UTF8.GetBytes("session-42" & Consts.Security.RequestSaltKey)).Select(Function(b) b.ToString("x2")))

        Assert.Equal(expected, Helpers.GenerateEncryptionKey("session-42"))
    End Sub

    ''' <summary>
    ''' The tiers run as follows: counters up to 2, negatives included, give 2.0; 3 to 5 give 1.5; 6
    ''' to 10 give 1.35; 11 to 20 give 1.2; and 21 up give 1.1. A test key gives 1.0, checked only
    ''' at a counter of 2.
    ''' </summary>
    <Theory>
    <InlineData(False, -1, 2.0)>
    <InlineData(False, 2, 2.0)>
    <InlineData(False, 3, 1.5)>
    <InlineData(False, 5, 1.5)>
    <InlineData(False, 6, 1.35)>
    <InlineData(False, 10, 1.35)>
    <InlineData(False, 11, 1.2)>
    <InlineData(False, 20, 1.2)>
    <InlineData(False, 21, 1.1)>
    <InlineData(True, 2, 1.0)>
    Public Sub GetFactor_FollowsTheTiers(isTestKey As Boolean, licenseCounter As Integer, expected As Double)
        Assert.Equal(expected, Helpers.GetFactor(isTestKey, licenseCounter))
    End Sub

    <Fact>
    Public Sub Messages_TravelEncryptedWithTheSharedKey()
        Dim code As New Structures.LicenseCode With {.GUID = "lc-1", .LicenseKey = "KEY", .IsTestKey = True, .ValidUntil = New DateTime(2027, 1, 31)}
        ' Add is called on a freshly built LicenseCode, so the test relies on LicenseCodesPhoneIDs
        ' already holding a list.
        code.LicenseCodesPhoneIDs.Add(New Structures.LicenseCodesPhoneID With {.PhoneID = "phone-1", .PhoneStatus = Enums.ActivationKey.PhoneActivationStatus.Registered})
        code.LicenseCodesPhoneIDs.Add(New Structures.LicenseCodesPhoneID With {.PhoneID = "phone-2", .PhoneStatus = Enums.ActivationKey.PhoneActivationStatus.Expired})
        Dim request As New Structures.Licensing.Request With {
            .RequestType = Structures.Licensing.RequestType.v2018_MergeLicenses,
            .articleGUIDs = New ArrayList From {"a-1", "a-2"},
            .v2018data = New Structures.Licensing.Request.v2018 With {.LicenseGUID = "l-1", .Factor = 1.35}
        }

        ' A random IV is drawn for each serialization, and decoding reads it back from the first
        ' 16 bytes.
        Dim codeBack = HelpersObnorelPublic.Data.DeserializeObject(Of Structures.LicenseCode)(
            HelpersObnorelPublic.Data.SerializeObject(code, True, Consts.Security.RequestSaltKey), True, Consts.Security.RequestSaltKey)
        Dim requestBack = HelpersObnorelPublic.Data.DeserializeObject(Of Structures.Licensing.Request)(
            HelpersObnorelPublic.Data.SerializeObject(request, True, Consts.Security.RequestSaltKey), True, Consts.Security.RequestSaltKey)

        Assert.Equal({"lc-1", "KEY"}, {codeBack.GUID, codeBack.LicenseKey})
        Assert.True(codeBack.IsTestKey)
        Assert.Equal(code.ValidUntil, codeBack.ValidUntil)
        Assert.Equal({"phone-1", "phone-2"}, codeBack.LicenseCodesPhoneIDs.Select(Function(p) p.PhoneID))
        ' Checking the second entry confirms both the list order and the enum value after the
        ' trip.
        Assert.Equal(Enums.ActivationKey.PhoneActivationStatus.Expired, codeBack.LicenseCodesPhoneIDs(1).PhoneStatus)
        Assert.Equal(Structures.Licensing.RequestType.v2018_MergeLicenses, requestBack.RequestType)
        Assert.Equal(New ArrayList From {"a-1", "a-2"}, requestBack.articleGUIDs)
        Assert.Equal("l-1", requestBack.v2018data.LicenseGUID)
        Assert.Equal(1.35, requestBack.v2018data.Factor)
    End Sub
End Class
