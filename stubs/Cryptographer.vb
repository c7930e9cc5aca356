' Stand-in for Enterprise Library's Cryptographer, which no package registry here serves. It
' computes the named hash algorithm (e.g. "SHA1Managed") of the text for real and returns it in
' Base64.
Imports System.Security.Cryptography

Namespace Global.Microsoft.Practices.EnterpriseLibrary.Security.Cryptography

    Public Class Cryptographer

        Public Shared Function CreateHash(ByVal hashInstance As String, ByVal plaintext As String) As String
            Using alg As HashAlgorithm = CType(CryptoConfig.CreateFromName("System.Security.Cryptography." & hashInstance), HashAlgorithm)
                Return Convert.ToBase64String(alg.ComputeHash(Text.Encoding.Unicode.GetBytes(plaintext)))
            End Using
        End Function

    End Class
End Namespace
