Partial Public Class dlgSend
    Inherits Form

    ''' <summary>
    ''' Returns the key names under the DropDownName section of SOFolderDropDowns.ini, sorted. If
    ''' nothing is read, it returns a one-element array holding "No Cache Values".
    ''' </summary>
    Function GetDropDownsCache(ByVal DropDownName As String) As Object

        Dim lpAppName As String
        Dim lpKeyName As String
        Dim lpDefault As String
        Dim lpReturnedString As String
        Dim nSize As Long
        Dim lpValue As Long
        Dim passedArray As Object
        Dim returnArray() As Object
        Dim i As Long
        Dim sINIPath As String

        sINIPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        ' Any runtime error from here on is ignored and execution continues.
        On Error Resume Next

        lpReturnedString = Space(16384)
        nSize = Len(lpReturnedString)
        ' With a null key name, GetPrivateProfileString copies every key name in the section, each
        ' one followed by a null character.
        lpKeyName = vbNullString
        lpDefault = ""

        lpValue = GetPrivateProfileString(DropDownName, lpKeyName, _
            lpDefault, lpReturnedString, nSize, sINIPath & "\" & "SOFolderDropDowns.ini")

        If lpValue > 0 Then
            'Read in the values

            lpReturnedString = Mid(lpReturnedString, 1, lpValue - 1)


            passedArray = Split(lpReturnedString, Chr(0))
            passedArray = SortArray(passedArray)

            ReDim returnArray(UBound(passedArray))
            For i = 0 To UBound(passedArray)
                returnArray(i) = passedArray(i)
            Next i
        Else
            lpReturnedString = "No Cache Values"
            ReDim returnArray(0)
            returnArray(0) = lpReturnedString
        End If

        GetDropDownsCache = returnArray

    End Function

    ''' <summary>
    ''' Bubble sort that works in place and returns the same array. It repeats passes until a pass
    ''' makes no swap, and orders entries by the &gt; comparison.
    ''' </summary>
    Private Function SortArray(ByRef TheArray As Object)
        Dim x As Long
        Dim finished As Boolean
        Dim Hold As String

        On Error Resume Next

        finished = False

        Do Until finished
            finished = True
            ' With one element, UBound - 1 is below 0, so the pass does nothing and the loop ends.
            For x = 0 To UBound(TheArray) - 1
                If TheArray(x) > TheArray(x + 1) Then
                    Hold = TheArray(x + 1)
                    TheArray(x + 1) = TheArray(x)
                    TheArray(x) = Hold
                    finished = False
                End If
            Next x
        Loop
        SortArray = TheArray
    End Function

    Private Sub SearchString_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SearchString.TextChanged

    End Sub
End Class
