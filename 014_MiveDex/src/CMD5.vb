Imports System.Security.Cryptography

' MD5 digest of a string as 32 hex digits, as COwnerRegistration reads it (pairs of "&H" digits).
Public Class CMD5
    Public Function MD5(ByVal sText As String) As String
        Dim hash As Byte()
        Using md As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            hash = md.ComputeHash(System.Text.Encoding.Default.GetBytes(sText))
        End Using
        Return BitConverter.ToString(hash).Replace("-", "")
    End Function
End Class
