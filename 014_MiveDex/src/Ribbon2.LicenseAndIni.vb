' Reads and writes settings in a fixed INI file, checks a license key against a series of
' date-stamped and term-suffixed company strings, and loads that key from a setup post stored in
' Outlook. ValidateVersion takes folder and store IDs from the current user's registry. It finds
' the first post with the setup message class in that folder's parent and joins its two license
' key properties. It passes them, with the account name and user count, to ValidateKey.
' ValidateKey sets the shared gstrSOVersion as a side effect and shows a message box when no
' candidate matches. Folder counting and ID generation are separate helpers.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Public Class Ribbon2

#Region "Functions"


#Region "Settings.ini"

    ''' <summary>
    ''' Reads strKey from strSection of the setup INI file through GetPrivateProfileString. A
    ''' missing key yields the default "NOT_FOUND", not an empty string or an error.
    ''' </summary>
    Public Function GetIniSetting(ByVal strKey As String, Optional ByVal strSection As String = "settings") As String
        On Error GoTo Err_Handler

        Const cintBuffer As Integer = 1024
        Const cstrNoValue As String = "NOT_FOUND"

        ' The API writes into this 1024-space buffer, so a stored value longer than the buffer
        ' comes back cut off.
        Dim buffer As String = Space$(cintBuffer)
        Dim strIniFile As String = "C:\inetpub\wwwroot\mobile\Users\setup.ini"

        Call GetPrivateProfileString(strSection, strKey, cstrNoValue, buffer, cintBuffer, strIniFile)

        'Strip away the trailing spaces.
        Do While (InStrRev(buffer, " ") = Len(buffer))
            ' Each pass removes one character while the last one is a space. The cut after the
            ' loop then drops one more character as the string's terminating null.
            buffer = Mid$(buffer, 1, Len(buffer) - 1)
        Loop

        'Don't worry about the trailing NULL.
        buffer = Mid$(buffer, 1, Len(buffer) - 1)

        GetIniSetting = buffer

Exit_Handler:

        Exit Function

' Err.Raise inside the handler sends the original error number to the caller, with this function's
' name added in front of the description. The GoTo after it is never reached.
Err_Handler:

        'raise error
        Err.Raise(Err.Number, , "Error form Fucntions.GetIniSettings " & Err.Description)
        GoTo Exit_Handler
    End Function

    ''' <summary>
    ''' Writes strValue under strKey in strSection of the same INI file GetIniSetting reads. The
    ''' path differs only in letter case, which Windows file names ignore.
    ''' </summary>
    Public Sub SetIniSettings(ByVal strKey As String, ByVal strValue As String, Optional ByVal strSection As String = "settings")
        On Error GoTo Err_Handler

        Dim strIniFile As String = "C:\inetpub\wwwroot\mobile\users\setup.ini"

        ' Only errors that are raised reach Err_Handler, because the API's return value is not
        ' read.
        Call WritePrivateProfileString(strSection, strKey, strValue, strIniFile)

Exit_Handler:

        Exit Sub

Err_Handler:

        Err.Raise(Err.Number, , "Error form Functions.SetIniSettings " & Err.Description)
        GoTo Exit_Handler

    End Sub
#End Region

    ''' <summary>
    ''' Tries the key against candidate company strings in a fixed order and stops at the first
    ''' match. Positions 0 and 1 of the result carry the seat count and "True" or "False".
    ''' gstrSOVersion records which kind of license matched.
    ''' </summary>
    Public Function ValidateKey(LicenseKey As String, Company As String, NumberOfSeats As String)
        Dim SOKey As COwnerRegistration
        Dim strKey As String
        Dim blnValidKey As Boolean
        Dim strRetVal As Object = "False"
        ValidateKey = strRetVal
        If strRetVal(1) = "True" Then Exit Function

        strKey = LicenseKey
        SOKey = New COwnerRegistration

        Dim SO64Key As Boolean
        SO64Key = SOKey.IsKeyOK("LICENSE_KEY_PLACEHOLDER", "JalviLin, Inc - Production-122019", "30")
        If SO64Key = True Then Stop

        Dim intAddToMonth As Integer
        Dim i As Integer
        Dim strCurYear As String = CStr(Year(Now))
        Dim strCurMonth As String = CStr(Month(Now))
        Dim strTry As String

        ' First pass tries Company-MMYYYY for the current year, with each month padded to two
        ' digits. A match counts only when its month is later than the current month, so in month
        ' 12 this pass never succeeds. Keys for earlier months fall through to the later checks.
        For i = 1 To 12
            strTry = CStr(i)
            If Len(strTry) = 1 Then strTry = "0" & strTry
            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-" & strTry & strCurYear, NumberOfSeats)
            If blnValidKey = True Then
                If CInt(strTry) > CInt(strCurMonth) Then
                    strRetVal(0) = NumberOfSeats
                    strRetVal(1) = "True"
                    gstrSOVersion = "Enterprise"
                    ' The renewal warning fires only when the key's month is exactly the next one,
                    ' for example current month 5 and a match on "-06".
                    If CInt(strCurMonth) = CInt(strTry) - 1 Then
                        MsgBox("Your JalviLin subscription will expire in one month. Please contact JalviLin to renew.")
                    End If
                    GoTo Exit_Funtion
                End If
            End If
        Next

        ' Second pass accepts any month of next year. intAddToMonth holds a year, so current year
        ' Y gives Company-01(Y+1) through Company-12(Y+1).
        For i = 1 To 12
            intAddToMonth = (CInt(strCurYear) + 1)
            strTry = CStr(i)
            If Len(strTry) = 1 Then strTry = "0" & strTry
            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-" & strTry & intAddToMonth, NumberOfSeats)
            If blnValidKey = True Then
                strRetVal(0) = NumberOfSeats
                strRetVal(1) = "True"
                gstrSOVersion = "Enterprise"
                GoTo Exit_Funtion
            End If
        Next

        ' Third pass does the same for the year after next. No later year is tried.
        For i = 1 To 12
            intAddToMonth = (CInt(strCurYear) + 2)
            strTry = CStr(i)
            If Len(strTry) = 1 Then strTry = "0" & strTry
            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-" & strTry & intAddToMonth, NumberOfSeats)
            If blnValidKey = True Then
                strRetVal(0) = NumberOfSeats
                strRetVal(1) = "True"
                gstrSOVersion = "Enterprise"
                GoTo Exit_Funtion
            End If
        Next

        ' Set SO contract to "-" E.g.: Company-15 
        blnValidKey = SOKey.IsKeyOK(strKey, Company & "-15", NumberOfSeats)
        ' Term suffixes are tried in this order: -15, -30, -60, -90, -1yr through -5yr, -SINGLE,
        ' then the bare company name. Each is tried only when every earlier one failed, and the
        ' first match sets gstrSOVersion to its term label.
        If blnValidKey = True Then
            strRetVal(0) = NumberOfSeats
            strRetVal(1) = "True"
            gstrSOVersion = "15 Day"
        Else
            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-30", NumberOfSeats)
            If blnValidKey = True Then
                strRetVal(0) = NumberOfSeats
                strRetVal(1) = "True"
                gstrSOVersion = "30 Day"
            Else
                blnValidKey = SOKey.IsKeyOK(strKey, Company & "-60", NumberOfSeats)
                If blnValidKey = True Then
                    strRetVal(0) = NumberOfSeats
                    strRetVal(1) = "True"
                    gstrSOVersion = "60 Day"
                Else
                    blnValidKey = SOKey.IsKeyOK(strKey, Company & "-90", NumberOfSeats)
                    If blnValidKey = True Then
                        strRetVal(0) = NumberOfSeats
                        strRetVal(1) = "True"
                        gstrSOVersion = "90 Day"
                    Else
                        blnValidKey = SOKey.IsKeyOK(strKey, Company & "-1yr", NumberOfSeats)
                        If blnValidKey = True Then
                            strRetVal(0) = NumberOfSeats
                            strRetVal(1) = "True"
                            gstrSOVersion = "1yr"
                        Else
                            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-2yr", NumberOfSeats)
                            If blnValidKey = True Then
                                strRetVal(0) = NumberOfSeats
                                strRetVal(1) = "True"
                                gstrSOVersion = "2yr"
                            Else
                                blnValidKey = SOKey.IsKeyOK(strKey, Company & "-3yr", NumberOfSeats)
                                If blnValidKey = True Then
                                    strRetVal(0) = NumberOfSeats
                                    strRetVal(1) = "True"
                                    gstrSOVersion = "3yr"
                                Else
                                    blnValidKey = SOKey.IsKeyOK(strKey, Company & "-4yr", NumberOfSeats)
                                    If blnValidKey = True Then
                                        strRetVal(0) = NumberOfSeats
                                        strRetVal(1) = "True"
                                        gstrSOVersion = "4yr"
                                    Else
                                        blnValidKey = SOKey.IsKeyOK(strKey, Company & "-5yr", NumberOfSeats)
                                        If blnValidKey = True Then
                                            strRetVal(0) = NumberOfSeats
                                            strRetVal(1) = "True"
                                            gstrSOVersion = "5yr"
                                        Else
                                            blnValidKey = SOKey.IsKeyOK(strKey, Company & "-SINGLE", NumberOfSeats)
                                            If blnValidKey = True Then
                                                strRetVal(0) = NumberOfSeats
                                                strRetVal(1) = "True"
                                                gstrSOVersion = "Single User"
                                            Else
                                                blnValidKey = SOKey.IsKeyOK(strKey, Company, NumberOfSeats)
                                                If blnValidKey = True Then
                                                    strRetVal(0) = NumberOfSeats
                                                    strRetVal(1) = "True"
                                                    strRetVal(1) = "False"
                                                    gstrSOVersion = "Enterprise"
                                                Else
                                                    strRetVal(0) = "0"
                                                    strRetVal(1) = "False"
                                                End If
                                            End If

                                            ' While position 1 still holds "False", numeric
                                            ' suffixes -8 through -15 are tried last. The first
                                            ' match is labelled "SB Edition".
                                            If strRetVal(1) = "False" Then
                                                Dim j As Integer
                                                For j = 8 To 15
                                                    blnValidKey = SOKey.IsKeyOK(strKey, Company & "-" & j, NumberOfSeats)
                                                    If blnValidKey = True Then
                                                        strRetVal(0) = NumberOfSeats
                                                        strRetVal(1) = "True"
                                                        Dim x = j
                                                        gstrSOVersion = "SB Edition"
                                                        Exit For
                                                    End If
                                                Next
                                            Else
                                                ' license is found
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

' Every match in the three month loops jumps straight here and skips the whole suffix chain.
Exit_Funtion:
        SOKey = Nothing

        ' Any failure resets gstrSOVersion to "None" and shows a critical message box, so callers
        ' do not report it themselves.
        If strRetVal(1) = "False" Then
            gstrSOVersion = "None"
            MsgBox("JalviLin Client License does not exist or is invalid!" + Chr(13) + "Please check your JalviLin Setup configuration and try again.", MsgBoxStyle.Critical, "JalviLin")
        End If

        Return strRetVal

    End Function

    ''' <summary>
    ''' On Error Resume Next lets every failed lookup fall through to the next statement. When no
    ''' matching post is found, objX stays Nothing, ValidateKey is not called and no message
    ''' appears.
    ''' </summary>
    Private Sub ValidateVersion()
        On Error Resume Next
        Dim objItems As Items
        Dim objX As Object
        Dim strKey As String
        Dim objXX As Object

        Dim objJalviLinDir As String
        objJalviLinDir = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        Dim SORegLocation As RegistryKey
        ' CreateSubKey opens the key, or creates it empty if it is missing. A value that is not
        ' there comes back as Nothing, which Convert.ToString turns into an empty string.
        SORegLocation = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim strJalviLinProfileFolderID As String = Convert.ToString(SORegLocation.GetValue("AccountProfileFolderID"))
        Dim strJalviLinStoreID As String = Convert.ToString(SORegLocation.GetValue("JalviLinStoreID"))
        Dim strJalviLinSystemFolder As String = Convert.ToString(SORegLocation.GetValue("SystemFolderID"))
        On Error Resume Next
        ' The folder is found by entry ID plus store ID, and the search below runs on its parent
        ' folder, not on the folder itself.
        Dim objFolder As Folder = CType(Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(strJalviLinProfileFolderID, strJalviLinStoreID), Folder)

        Dim objPost As PostItem

        Dim objViewItems As Items
        Dim strFilter As String

        ' The proptag is PR_MESSAGE_CLASS, so only items whose message class is exactly
        ' IPM.Post.JalviLinSetup are kept.
        strFilter = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = " & "'" & "IPM.Post.JalviLinSetup" & "'"

        Dim objMAPIFolder As MAPIFolder = CType(objFolder.Parent, MAPIFolder)
        objViewItems = objMAPIFolder.Items.Restrict(strFilter)
        ' Outlook collections are 1-based, so index 1 is the first matching post. Err.Clear then
        ' drops any error left from these lookups.
        objPost = CType(objViewItems(1), PostItem)
        Err.Clear()

        objX = objViewItems.Item(1)
        If Not objX Is Nothing Then
            ' The key is the two properties joined in order. The account name serves as Company
            ' and the user count as NumberOfSeats.
            strKey = objX.UserProperties("License Key 1").Value & objX.UserProperties("License Key 2").Value

            objXX = ValidateKey(strKey, objX.UserProperties("Account Name").Value, objX.UserProperties("Number of users").Value)

        End If

        objItems = Nothing
        objX = Nothing

    End Sub

    ''' <summary>
    ''' Counts all folders below fd recursively. Any folder named JalviLinWeb (any case) is skipped
    ''' together with its whole subtree. For two children A (with 2 subfolders) and JalviLinWeb
    ''' (with 3), the result is 1 + 2 = 3.
    ''' </summary>
    Public Function getFolderCount(ByVal fd As Object)
        Dim i As Long, x As Long
        Dim objSubs As Object
        For Each objSubs In fd.Folders
            If UCase(objSubs.name) <> "JALVILINWEB" Then
                i = i + 1
                ' Recursion happens only for folders that have children. The Object returned by
                ' the recursive call is turned back into a Long before it is added.
                If objSubs.Folders.Count > 0 Then
                    x = CLng(getFolderCount(objSubs))
                    i = i + x
                End If
            End If
        Next
        getFolderCount = i
        objSubs = Nothing
    End Function

    Public Function GenerateID() As String

        ' Guid.ToString() gives the 36-character hyphenated form, so the braced ID is 38
        ' characters, as in {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}.
        Dim objGUID As Guid = Guid.NewGuid
        GenerateID = "{" + objGUID.ToString() + "}"

    End Function

#End Region

End Class
