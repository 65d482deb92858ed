' Stand-in for the maker's helper library HelpersObnorelPublic, which can't be had. It holds only
' the members that AutoprovSharedLibs calls and does their work through the .NET framework and
' the System.Runtime.Serialization.Formatters package.
Namespace Crypt
    Public Class MD5
        Public Enum MD5Format
            Hex
        End Enum

        ''' <summary>
        ''' MD5 of the text's UTF-8 bytes, as lowercase hex.
        ''' </summary>
        Public Shared Function MD5Hash(ByVal text As String, ByVal format As MD5Format) As String
            Return Convert.ToHexStringLower(Security.Cryptography.MD5.HashData(Encoding.UTF8.GetBytes(text)))
        End Function
    End Class
End Namespace

Public Class Data
    Shared Sub New()
        AppContext.SetSwitch("System.Runtime.Serialization.EnableUnsafeBinaryFormatterSerialization", True)
    End Sub

    ''' <summary>
    ''' Binary-serializes obj; with encrypt the bytes are AES-encrypted with the SHA-256 of key and
    ''' a random IV in front.
    ''' </summary>
    Public Shared Function SerializeObject(ByVal obj As Object, ByVal encrypt As Boolean, ByVal key As String) As Byte()
        Dim stream As New IO.MemoryStream
        Call New BinaryFormatter().Serialize(stream, obj)
        If Not encrypt Then Return stream.ToArray()

        Using aesAlg As Aes = CreateAes(key)
            aesAlg.GenerateIV()
            Return aesAlg.IV.Concat(aesAlg.EncryptCbc(stream.ToArray(), aesAlg.IV)).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Reverses SerializeObject; Nothing or empty data gives Nothing.
    ''' </summary>
    Public Shared Function DeserializeObject(Of T)(ByVal data As Byte(), ByVal encrypt As Boolean, ByVal key As String) As T
        If data Is Nothing OrElse data.Length = 0 Then Return Nothing

        If encrypt Then
            Using aesAlg As Aes = CreateAes(key)
                data = aesAlg.DecryptCbc(data.AsSpan(16), data.AsSpan(0, 16))
            End Using
        End If

        Return DirectCast(New BinaryFormatter().Deserialize(New IO.MemoryStream(data)), T)
    End Function

    Public Shared Function DeserializeList(Of T)(ByVal data As Byte(), ByVal encrypt As Boolean, ByVal key As String) As List(Of T)
        Return DeserializeObject(Of List(Of T))(data, encrypt, key)
    End Function

    Private Shared Function CreateAes(ByVal key As String) As Aes
        Dim aesAlg As Aes = Aes.Create()
        aesAlg.Key = SHA256.HashData(Encoding.UTF8.GetBytes(key))
        Return aesAlg
    End Function
End Class

Public Class HTTP
    ''' <summary>
    ''' POSTs data to uri (timeout in milliseconds) and fills statusCode and respData from the answer.
    ''' A non-success status or a failed connection is put into ex, not thrown.
    ''' </summary>
    Public Shared Sub RequestPostFromURL(ByVal uri As String, ByVal data As Byte(), ByVal timeout As Integer,
                                         ByRef respData As Byte(), ByRef statusCode As Net.HttpStatusCode, ByRef ex As Exception)
        Try
            Using client As New Net.Http.HttpClient With {.Timeout = TimeSpan.FromMilliseconds(timeout)}
                Using response As Net.Http.HttpResponseMessage = client.PostAsync(uri, New Net.Http.ByteArrayContent(data)).GetAwaiter().GetResult()
                    statusCode = response.StatusCode
                    respData = response.Content.ReadAsByteArrayAsync().GetAwaiter().GetResult()
                    response.EnsureSuccessStatusCode()
                End Using
            End Using
        Catch e As Exception
            ex = e
        End Try
    End Sub
End Class
