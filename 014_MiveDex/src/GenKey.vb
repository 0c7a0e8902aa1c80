Imports System.Security.Cryptography
Imports System.Text

Public Class GenKey

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim input As String
        Dim hash As String
        input = Company.Text & Licenses.Text & Expiration.Text
        hash = getMd5Hash(input)
        key.Text = hash
    End Sub


    Private Sub GenKey_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub
    Public Function getMd5Hash(ByVal input As String) As String

        ' Create a new instance of the MD5 object.
        Dim md5Hasher As MD5 = MD5.Create()

        ' Convert the input string to a byte array and compute the hash.
        Dim data As Byte() = md5Hasher.ComputeHash(Encoding.Default.GetBytes(input))

        ' Create a new Stringbuilder to collect the bytes
        ' and create a string.
        Dim sBuilder As New StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer
        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()

    End Function 'getMd5Hash

    ' Verify a hash against a string.
    Public Function verifyMd5Hash(ByVal input As String, ByVal hash As String) As Boolean
        ' Hash the input.
        Dim hashOfInput As String = getMd5Hash(input)

        ' Create a StringComparer an compare the hashes.
        Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase

        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        Else
            Return False
        End If

    End Function 'verifyMd5Hash

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim input As String
        input = Company.Text & Licenses.Text & Expiration.Text
        Dim hash As String
        hash = getMd5Hash(input)
        Dim yesorno As Boolean
        yesorno = verifyMd5Hash(input, key.Text)
        MsgBox(yesorno)
    End Sub
End Class
