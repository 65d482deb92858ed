''' <summary>
''' Every public member nested here should keep to CLS-compliant types (no UInteger, ULong or
''' SByte), so other .NET languages can use these messages.
''' </summary>
<CLSCompliant(True)> Public Class Structures
    ''' <summary>
    ''' Licensing is only a grouping container and is never serialized itself; each message class
    ''' inside carries its own Serializable attribute.
    ''' </summary>
    Public Class Licensing
        ''' <summary>
        ''' Binary serialization needs every field type to be serializable too, so anything put into
        ''' invoiceGUIDs or articleGUIDs, and the v2018 class, must be serializable or sending the
        ''' request fails.
        ''' </summary>
        <Serializable> Public Class Request
            ' main data
            ''' <summary>
            ''' indicates which request we will query
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property RequestType As RequestType

            ''' <summary>
            ''' Unset, this is DateTime.MinValue. The value carries only its DateTime.Kind, so
            ''' sender and receiver must agree on local or UTC time.
            ''' </summary>
            Public Property TimeStamp As DateTime
            ''' <summary>
            ''' this is our old and intern customer guid
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property InternCustomerGUID As String
            ''' <summary>
            ''' this is used to find the licenses, in case we are not using the intern guid lookup
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property ShopCustomerGUID As String
            ''' <summary>
            ''' this is used to find the licenses/customer, in case we are not using the intern guid lookup
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property ShopInvoiceGUID As String
            ''' <summary>
            ''' this is used to find the purchases/invoices
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property invoiceGUIDs As ArrayList
            ''' <summary>
            ''' this is used to find the products
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property articleGUIDs As ArrayList
            ''' <summary>
            ''' Currently we support only articles/products for a licensing scheme
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property ArticleGUID As String

            Public Property CustomerNumber As String

            Public Property InvoiceNumber As String

            ''' <summary>
            ''' Defaults to 0 when the sender does not set it.
            ''' </summary>
            Public Property BrandIndex As Integer

            Public Property SchemeGUID As String

            ''' <summary>
            ''' Both quantities default to 0 when unset; a handler cannot tell "not sent" from an
            ''' explicit zero.
            ''' </summary>
            Public Property Quantity As Integer
            Public Property LicenseDate As DateTime
            Public Property UpdateLicenseQuantity As Integer
            ''' <summary>
            ''' An unset UpdateLicenseDate is DateTime.MinValue, not Nothing, because DateTime is a
            ''' value type.
            ''' </summary>
            Public Property UpdateLicenseDate As DateTime
            Public Property LicenseKey As String
            Public Property PhoneIdGUID As String
            Public Property Firstname As String
            Public Property Lastname As String
            Public Property Company As String
            ''' <summary>
            ''' Nothing until a caller creates it, so handlers must check for Nothing before reading
            ''' v2018 fields. The Serializable attribute is not inherited by nested types, which is
            ''' why v2018 carries its own.
            ''' </summary>
            Public Property v2018data As v2018
            ''' <summary>
            ''' data for version 2018
            ''' </summary>
            ''' <remarks></remarks>
            <Serializable> Public Class v2018
                ''' <summary>
                ''' IsActive defaults to False, so a v2018 block that is created but not filled
                ''' reads as a deactivation.
                ''' </summary>
                Public Property IsActive As Boolean
                Public Property LicenseGUID As String
                Public Property OtherLicenseGUID As String
                ''' <summary>
                ''' These GUIDs and LicenseDate are separate from the outer properties of the same
                ''' names; setting one never fills the other.
                ''' </summary>
                Public Property ShopCustomerGUID As String
                Public Property ShopInvoiceGUID As String
                Public Property ShopArticleGUID As String
                ''' <summary>
                ''' Integer and Double fields default to 0, so an unset counter or factor cannot be
                ''' told apart from a real zero.
                ''' </summary>
                Public Property LicenseCounter As Integer
                Public Property Factor As Double
                Public Property LicenseDate As DateTime
            End Class
        End Class
        ''' <summary>
        ''' indicates which request we will query
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum RequestType As Integer
            ''' <summary>
            ''' These numbers travel as the request type, so each must stay unique and unchanged or
            ''' peers built against the old value will mismatch. Member names are kept as written.
            ''' </summary>
            ClearRedondantLicenseCodes = 1011
            GetCustomerLicenseCodes_ALL = 1021
            GetCustomerLicenseCodes = 1022
            GetCustomerLicenseCodesPhoneIDs = 1023
            GetCustomerLicenseCode = 1031
            GetCustomerLicenseCode_v2 = 1033
            GetAllShopLicenseCodes = 1041
            CreateLicenseCode = 1051
            UpdateLicenseCode = 1061
            UnregisterPhone = 1081
            ''' <summary>
            ''' The v2018 operations use the 20xx block; the older operations use 10xx.
            ''' </summary>
            v2018_ModifyQuantity = 2031
            v2018_ModifyLicenseDate = 2041
            v2018_MergeLicenses = 2051
            v2018_SetLicenseActivation = 2091
        End Enum
    End Class
    ''' <summary>
    ''' this object defines the LicenseCode data
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable> Public Class LicenseCode
        ''' <summary>
        ''' this is our internal guid for every license code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property GUID As String
        ''' <summary>
        ''' this is our old and intern customer guid
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property CustomerGUID As String
        ''' <summary>
        ''' this is used to find the licenses, in case we are not using the intern guid lookup
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShopCustomerGUID As String
        ''' <summary>
        ''' this is used to find the licenses/customer, in case we are not using the intern guid lookup
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShopInvoiceGUID As String
        ''' <summary>
        ''' Currently we support only articles/products for a licensing scheme
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShopArticleGUID As String

        Public Property CustomerNumber As String

        Public Property InvoiceNumber As String
        ''' <summary>
        ''' this is used to specify the "distribution" of phone ids and necessary license codes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SchemeGUID As String
        ''' <summary>
        ''' DateTime.MinValue when unset, like the other DateTime fields in this class.
        ''' </summary>
        Public Property RequestedOn As DateTime
        ''' <summary>
        ''' this is our internal license code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LicenseKey As String
        ''' <summary>
        ''' how often was this license code used
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LicenseCounter As Integer
        ''' <summary>
        ''' Brand 1 equals Pureweb, Brand 2 equals E4, Brand 3 equals Activation key or Obnorel App and Brand 4 equals Obnorel Desktop
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BrandID As Integer
        ''' <summary>
        ''' Defaults to 0.0 when not set.
        ''' </summary>
        Public Property Factor As Double
        ''' <summary>
        ''' False by default, so a newly constructed LicenseCode is inactive until this is set.
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' indicates a test license key (without paying)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsTestKey As Boolean
        Public Property LicenseDate As DateTime
        ''' <summary>
        ''' licensekey expiration datetime
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ValidUntil As DateTime
        Public Property Firstname As String
        Public Property Lastname As String
        Public Property Company As String
        Public Property CustomerNumber2 As String
        ' foreign
        Public Property RoboTimeStamp As DateTime
        ''' <summary>
        ''' New instances start with an empty list, so callers can Add without a Nothing check. A
        ''' list explicitly set to Nothing is serialized and received as Nothing.
        ''' </summary>
        Public Property LicenseCodesPhoneIDs As New List(Of LicenseCodesPhoneID)
    End Class
    ''' <summary>
    ''' this object defines the PhoneID with the belonging LicenseCods
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable> Public Class LicenseCodesPhoneID
        ''' <summary>
        ''' this is our internal guid for every license code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property GUID As String
        ''' <summary>
        ''' this is the license code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LicenseKey As String
        ''' <summary>
        ''' this is the phone id
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PhoneID As String
        Public Property MD5 As String
        ''' <summary>
        ''' to find the license key and phone id
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PhoneStatus As Enums.ActivationKey.PhoneActivationStatus
        ''' <summary>
        ''' These strings stay Nothing when the client does not report them.
        ''' </summary>
        Public Property SoftwareVersion As String
        Public Property LocalIP As String
        Public Property WinUser As String
        ''' <summary>
        ''' DateTime.MinValue when no version update has been recorded.
        ''' </summary>
        Public Property LastVersionUpdate As DateTime
        Public Property CreatedDate As DateTime
        ' foreign
        Public Property RoboTimeStamp As DateTime
    End Class
    ''' <summary>
    ''' this class defines request objects for generic lookups, table requests and so on
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Request
        ''' <summary>
        ''' this class defines request objects for license codes
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> Public Class LicenseCodeSet
            ''' <summary>
            ''' this defines the request type
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property RequestType As Request.RequestType
            ''' <summary>
            ''' this defines the request timestamp
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property TimeStamp As DateTime
            ''' <summary>
            ''' this defines the license code
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property LicenseCode As LicenseCode
        End Class
        ''' <summary>
        ''' this class defines request objects to receive all shop licenses
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> Public Class AllShopLicenses
            ''' <summary>
            ''' this defines the request type
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property RequestType As Request.RequestType
            ''' <summary>
            ''' Define the shoppingsystem salt key guid
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property SaltKeyMatch As String
            ''' <summary>
            ''' Define the max limit we will transfer
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Limit As Integer
        End Class
        ''' <summary>
        ''' this enum contains all request types for activation keys
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum RequestType As Integer
            ''' <summary>
            ''' These values are separate from Licensing.RequestType. LicenseCodeSet and
            ''' AllShopLicenses use this enum, so the two must be qualified where both are in scope.
            ''' The numbers are wire identifiers and must not change.
            ''' </summary>
            GetActivationKeySet = 10166021
            GetAllShopLicenses = 10166058
        End Enum
    End Class
    ''' <summary>
    ''' this class defines response objects for generic lookups, table requests and so on
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Response
        ''' <summary>
        ''' this class defines response objects for license codes
        ''' </summary>
        ''' <remarks></remarks>
        Public Class LicenseCodeSet
            ''' <summary>
            ''' this defines the response status
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Status As Response.ResponseStatus
            ''' <summary>
            ''' this defines the response timestamp
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property TimeStamp As DateTime
            ''' <summary>
            ''' this defines the license code
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property LicenseCode As LicenseCode
        End Class
        ''' <summary>
        ''' this class defines response objects for shop licenses
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> Public Class AllShopLicenses
            ''' <summary>
            ''' this defines the response LicenseCodes
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property LicenseCodes As List(Of LicenseCode)
            ''' <summary>
            ''' this defines the response Exception
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Exception As Exception
        End Class
        ''' <summary>
        ''' this enum contains all statuses for activation keys
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum ResponseStatus As Integer
            ''' <summary>
            ''' NotSet is 0, the default of an Integer-based enum, so a response whose Status was
            ''' never assigned reads as NotSet.
            ''' </summary>
            NotSet = 0
            ''' <summary>
            ''' Only the synchronised states are defined; any other integer received will not match
            ''' a named member.
            ''' </summary>
            IsSynchronised = 1
            IsNotSynchronised = 2
        End Enum
    End Class
    ''' <summary>
    ''' this class contains all obnorel admin structures
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ObnorelAdmin
        ''' <summary>
        ''' this class contains all obnorel admin structures
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Request
            ''' <summary>
            ''' switch to enable/disable the p2p encryption for a dedicated customer. They need to enable it on both sides, since both try to auth with the same keys
            ''' </summary>
            ''' <remarks></remarks>
            <Serializable> Public Class RequestEnableP2PEncryption
                ''' <summary>
                ''' the request type
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property RequestType As ObnorelAdmin.Request.RequestType
                ''' <summary>
                ''' the requesttimestamp
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property TimeStamp As DateTime
                ''' <summary>
                ''' the customer which will be enabled/disabled
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property CustomerGUID As String
                ''' <summary>
                ''' the linked invoice to check
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property InvoiceGUID As String
                ''' <summary>
                ''' the linked article to check
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property ArticleGUID As String
            End Class
            ''' <summary>
            ''' this enum contains all request types for obnorel admin
            ''' </summary>
            ''' <remarks></remarks>
            Public Enum RequestType As Integer
                ''' <summary>
                ''' This is the only admin request type so far; its number is a wire identifier and
                ''' must stay unique across these enums.
                ''' </summary>
                CheckEnableP2PEncryption = 20162031
            End Enum
        End Class
        ''' <summary>
        ''' this class contains all obnorel admin structures
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Response
            ''' <summary>
            '''  switch to enable/disable the p2p encryption for a dedicated customer. They need to enable it on both sides, since both try to auth with the same keys
            ''' </summary>
            ''' <remarks></remarks>
            <Serializable> Public Class ResponseEnableP2PEncryption
                ''' <summary>
                ''' the response/requesttimestamp
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property TimeStamp As DateTime
                ''' <summary>
                ''' the customer which was enabled/disabled
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property CustomerGUID As String
                ''' <summary>
                ''' the state value
                ''' </summary>
                ''' <value></value>
                ''' <returns></returns>
                ''' <remarks></remarks>
                Public Property EnableP2PEncryption As Boolean
            End Class
        End Class
    End Class
End Class
