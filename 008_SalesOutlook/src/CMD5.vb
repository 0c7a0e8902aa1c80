' The MD5 digest COwnerRegistration.IsKeyOK computes its key from: the hash of the text as 32 hex digits.
Public Class CMD5
    Public Function MD5(ByVal text As String) As String
        Dim hash = System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.Default.GetBytes(text))
        Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
    End Function
End Class
