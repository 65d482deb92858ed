''' <summary>
''' Derives a per-session key by hashing a session id with the shared salt, and maps a license count
''' to a multiplier factor, where test keys always get 1.
''' </summary>
Public Class Helpers
    Public Shared Function GenerateEncryptionKey(ByVal sessionId As String) As String
        ' The result is the hex MD5 of sessionId followed by the salt, so the same session id
        ' always yields the same key.
        Return HelpersObnorelPublic.Crypt.MD5.MD5Hash(sessionId & Consts.Security.RequestSaltKey, HelpersObnorelPublic.Crypt.MD5.MD5Format.Hex)
    End Function

    ''' <summary>
    ''' 2018-02-02
    ''' </summary>
    Public Shared Function GetFactor(isTestKey As Boolean, licenseCounter As Integer) As Double
        Dim _factor As Double = 1

        ' A test key skips every band and keeps the initial 1.
        If Not isTestKey Then
            ' Each bound is exclusive: counts 0 to 2 give 2, 3 to 5 give 1.5, 6 to 10 give 1.35,
            ' 11 to 20 give 1.2, and 21 or more give 1.1. A negative count also lands in the first
            ' band.
            If (licenseCounter < 3) Then
                _factor = 2
            ElseIf (licenseCounter < 6) Then
                _factor = 1.5
            ElseIf (licenseCounter < 11) Then
                _factor = 1.35
            ElseIf (licenseCounter < 21) Then
                _factor = 1.2
            Else
                _factor = 1.1
            End If
        End If

        Return _factor
    End Function
End Class
