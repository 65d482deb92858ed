''' <summary>
''' Holds the salt key shared by request serialization and session key derivation.
''' </summary>
Public Class Consts
    Public Class Security
        Public Const RequestSaltKey As String = "REQUEST_SALT_KEY_PLACEHOLDER"
    End Class
End Class
