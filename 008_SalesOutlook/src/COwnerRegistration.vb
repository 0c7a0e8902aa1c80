Public Class COwnerRegistration
    Const VALID_CHARS As String = "0123456789ABCDEFGHJKLMNPQRTUVWXY"
    Const RANDOM_LOWER As Long = 0
    Const RANDOM_UPPER As Long = 31
 
    Function IsKeyOK(sKey As String, sRegisteredName As String, sAppChars As String) As Boolean

        Dim oCMD5 As New CMD5
        Dim sMD5, sKeyBase As String
        Dim lRand, lPtr As Long

        sMD5 = oCMD5.MD5(UCase(sRegisteredName) + sAppChars)

        sKeyBase = ""

        ' Use each 2 characters to determine a key character
        For lPtr = 1 To 16
            ' Convert each pair of HEX numbers into a random number 
            ' between 0 and 31 inclusive.

            lRand = CLng("&H" + Mid(sMD5, lPtr * 2 - 1, 2)) Mod ( _
                                            RANDOM_UPPER + 1)

            ' Use the random number as a pointer to the list
            ' of key characters
            sKeyBase = sKeyBase + Mid(VALID_CHARS, lRand + 1, 1)
        Next lPtr

        IsKeyOK = (UCase(Trim(sKey)) = sKeyBase) ' Key must match the computed key

    End Function
End Class
