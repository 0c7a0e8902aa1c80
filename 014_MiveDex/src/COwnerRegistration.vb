''' <summary>
''' Builds a 16-character registration key from the uppercased registered name joined to an
''' application string, and checks a supplied key against it. The name and string are hashed with
''' CMD5, the result is read as hex pairs, and each pair picks one symbol from a 32-character
''' alphabet. GenerateKey and IsKeyOK each repeat the same derivation, so any change to one must be
''' copied to the other.
''' </summary>
Public Class COwnerRegistration
    Private Const VALID_CHARS As String = "0123456789ABCDEFGHJKLMNPQRTUVWXY"
    Private Const RANDOM_LOWER As Long = 0
    Private Const RANDOM_UPPER As Long = 31

    Public Function GenerateKey(ByVal sRegisteredName As String, ByVal sAppChars As String) As String
        Dim idx As Long
        Dim lMaskedPos As Long
        Dim oMD5 As CMD5
        Dim sTemp As String
        Dim sVal As String

        oMD5 = New CMD5
        sTemp = oMD5.MD5(UCase$(sRegisteredName) & sAppChars)

        oMD5 = Nothing

        sVal = ""
        idx = 1
        Do
            ' Takes the idx-th two-character hex pair, and Mod 32 keeps the index in 0..31. For
            ' example, "C5" is 197, and 197 Mod 32 = 5, which selects "5".
            lMaskedPos = CLng("&H" & Mid$(sTemp, idx * 2 - 1, 2)) Mod (RANDOM_UPPER + 1)
            sVal = sVal & Mid$(VALID_CHARS, lMaskedPos + 1, 1)
            idx = idx + 1
        Loop While idx <= 16

        GenerateKey = sVal
    End Function
    Public Function IsKeyOK(ByVal sKey As String, ByVal sRegisteredName As String, _
                            ByVal sAppChars As String) As Boolean
        Dim idx As Long
        Dim lMaskedPos As Long
        Dim oMD5 As CMD5
        Dim sTemp As String
        Dim sVal As String

        oMD5 = New CMD5
        sTemp = oMD5.MD5(UCase$(sRegisteredName) & sAppChars)
        oMD5 = Nothing

        sVal = ""
        idx = 1
        Do
            lMaskedPos = CLng("&H" & Mid$(sTemp, idx * 2 - 1, 2)) Mod (RANDOM_UPPER + 1)
            sVal = sVal & Mid$(VALID_CHARS, lMaskedPos + 1, 1)
            idx = idx + 1
        Loop While idx <= 16

        ' Only the name is uppercased, so sKey is compared exactly as it is passed in.
        IsKeyOK = (sVal = sKey)
    End Function
End Class
