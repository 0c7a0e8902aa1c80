' Holds shared state and Win32 declarations for the add-in, and wraps two kinds of lookup: ADO
' queries against the SalesOutlookReports and SalesOutlookDocuments sources, and registry reads.
' GetKeyValueEx opens a key and hands the handle to QueryValueEx, which asks the registry for the
' value's type and size before reading it as a string or DWORD. GetKeyValueEx then trims a
' trailing null and closes the handle. The ADO methods each build a query, open a new connection,
' create a recordset and release both before returning.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools.Excel

Public Class Module1
 Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)
 ''' <summary>
 ''' Field order follows the Win32 OSVERSIONINFO layout, where dwOSVersionInfoSize is expected to
 ''' hold the structure's size before the call.
 ''' </summary>
 Public Structure OSVERSIONINFO
  Dim dwOSVersionInfoSize As Long
  Dim dwMajorVersion As Long
  Dim dwMinorVersion As Long
  Dim dwBuildNumber As Long
  Dim dwPlatformId As Long
  Dim szCSDVersion As String
 End Structure
 Public goWordApp As Microsoft.Office.Interop.Excel.Application
 Public golapp As Object
 Public oFolder As Object
 ''' <summary>
 ''' ANSI entry point; lpReturnedString must be a preallocated buffer of at least nSize characters.
 ''' </summary>
 Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
 Public Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpReturnBuffer As String, ByVal nSize As Long, ByVal lpName As String) As Long
 Public Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long
 Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd1 As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As String) As Long
 Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long
 Public Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As Long, ByVal wCmd As Long) As Long
 Public Declare Function GetParent Lib "user32" Alias "GetParent" (ByVal hwnd As Long) As Long
 Public Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Long) As Long
 Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Long, ByVal lpString As String, ByVal cch As Long) As Long
 '================================================================================
 'List all the registry data types
 '--------------------------------------------------------------------------------
 Public Const HKEY_CURRENT_USER = &H80000001
 Public Const REG_SZ As Long = 1
 Public Const REG_DWORD As Long = 4
 Public Const HKEY_CLASSES_ROOT = &H80000000
 Public Const HKEY_LOCAL_MACHINE = &H80000002
 Public Const HKEY_USERS = &H80000003
 ''' <summary>
 ''' Registry calls return 0 on success; QueryValueEx compares each result against ERROR_NONE.
 ''' </summary>
 Public Const ERROR_NONE = 0
 Public Const ERROR_BADDB = 1
 Public Const ERROR_BADKEY = 2
 Public Const ERROR_CANTOPEN = 3
 Public Const ERROR_CANTREAD = 4
 Public Const ERROR_CANTWRITE = 5
 Public Const ERROR_OUTOFMEMORY = 6
 Public Const ERROR_INVALID_PARAMETER = 7
 Public Const ERROR_ACCESS_DENIED = 8
 Public Const ERROR_INVALID_PARAMETERS = 87
 Public Const ERROR_NO_MORE_ITEMS = 259
 'Window Message region
 Public Const EM_SETREADONLY = &HCF&
 Public Const GW_HWNDNEXT = 2
 Public Shared gFileName As String 'Preserves the name of the currently loaded map file
 Public gRecordKey As Long
 Public Shared a1, a2, a3, a4, a5, a6, a7, a8, a9, a10, a11, a12, a13, a14, a15 As Object
 Public Shared a16, a17, a18, a19, a20, a21, a22, a23, a24, a25, a26, a27, a28, a29, a30, a31, a32, a33, a34 As Object
 Public Shared MySelectedButton As String = "" 'Tells the form whether Save or Save As was clicked
 Public Declare Function OSRegOpenKey Lib "advapi32" Alias "RegOpenKeyA" (ByVal hKey As Long, _
 ByVal lpszSubKey As String, phkResult As Long) As Long
 ''' <summary>
 ''' The three declarations bind the same RegQueryValueExA entry point with different lpData types;
 ''' the NULL form is called with 0 so only the type and size come back.
 ''' </summary>
 Public Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias _
 "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, _
 ByVal lpReserved As Long, lpType As Long, ByVal lpData As Long, _
 lpcbData As Long) As Long
 Public Declare Function RegQueryValueExString Lib "advapi32.dll" Alias _
 "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, _
 ByVal lpReserved As Long, lpType As Long, ByVal lpData As String, _
 lpcbData As Long) As Long
 Public Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias _
 "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, _
 ByVal lpReserved As Long, lpType As Long, ByVal lpData As Long, _
 lpcbData As Long) As Long
 Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey _
 As Long) As Long
 Public Shared columncount As Integer
 Public Sub LoadFields(FolderName)
 ' Any failure, such as an unknown data source or missing table, is skipped and the following
 ' lines still run.
 On Error Resume Next
 Dim cmd As String, p1 As ADODB.Connection, r1 As ADODB.Recordset
 ' Doubling "]" keeps the name inside the bracketed identifier; a folder "A]B" gives [SchemaA]]B].
 cmd = "Select [FieldName] from [Schema" & Replace(Convert.ToString(FolderName), "]", "]]") & "] order by [FieldName]"
 p1 = CreateObject("Adodb.connection")
 p1.Mode = ADODB.ConnectModeEnum.adModeReadWrite
 p1.Open("SalesOutlookReports")
 r1 = CreateObject("ADODB.Recordset")
 ' A static cursor is a snapshot that can be scrolled both ways.
 r1.CursorType = ADODB.CursorTypeEnum.adOpenStatic
 r1.Open(cmd, p1)
 r1.Close()
 p1.Close()
 r1 = Nothing
 p1 = Nothing
 End Sub
 Public Sub LoadDataField(pKey As Long)
 On Error Resume Next
 Dim cmd As String, p1 As ADODB.Connection, r1 As ADODB.Recordset
 ' The key is embedded in quotes, so it is compared as text; pKey 42 yields where [RecordKey] =
 ' '42'.
 cmd = "Select [RecordMemo] from [MapDocument] where [RecordKey] = '" & pKey & "'"
 p1 = CreateObject("Adodb.connection")
 p1.Mode = ADODB.ConnectModeEnum.adModeReadWrite
 p1.Open("SalesOutlookDocuments")
 r1 = CreateObject("ADODB.Recordset")
 r1.CursorType = ADODB.CursorTypeEnum.adOpenStatic
 r1.Open(cmd, p1)
 r1.Close()
 p1.Close()
 r1 = Nothing
 p1 = Nothing
 End Sub
 ''' <summary>
 ''' There is no error handler here, so a failure opening the connection propagates to the caller.
 ''' </summary>
 Public Sub WriteDataField(pKey As Long)
 Dim cmd As String, p1 As ADODB.Connection, r1 As ADODB.Recordset
 cmd = "Select * from [MapDocument] where [RecordKey] = '" & pKey & "'"
 p1 = CreateObject("Adodb.connection")
 p1.Mode = ADODB.ConnectModeEnum.adModeReadWrite
 p1.Open("SalesOutlookDocuments")
 ' Finally guarantees the connection is closed even if creating the recordset throws.
 Try
 r1 = CreateObject("ADODB.Recordset")
 ' State 0 means closed, so Close is only called on an open recordset.
 If r1.State <> 0 Then r1.Close()
 Finally
 p1.Close()
 End Try
 r1 = Nothing
 p1 = Nothing
 End Sub
 Public Function IsOutlookRunning() As Boolean
     On Error GoTo Err_Routine
     Return True
Err_Routine:
     Return False
 End Function
 '-------------------------------------------------------------------------------
 'Name   : GetKeyValueEx - This function reads a keys value based
 '         the Long hKey containing the key handle.
 '
 'Inputs : lKey = Registry key, sKeyName = the key path,
 '         sValueName = Value's name to read
 'Returns : The value of the key if successful or an empty string
 '          if not.
 '-------------------------------------------------------------------------------
 Public Function GetKeyValueEx(lKey As Long, _
 sKeyName As String, _
 sValueName As String) As Object
 On Error GoTo Err_GetKeyValueEx
 Dim hKey As Long, lResult As Long
 Dim vKeyValue As Object
 ' If the query fails, the value stays empty, Len is 0 and the null trim is skipped.
 vKeyValue = vbNullString
 'Open the requested key
 lResult = OSRegOpenKey(lKey, sKeyName, hKey)
 'Get the value
 lResult = QueryValueEx(hKey, _
 sValueName, _
 vKeyValue)
 'Do we have a null String, if so then strip null
 If Len(vKeyValue) Then
 ' REG_SZ data is counted with its terminating null; "abc" comes back with cch 4 as "abc" plus a
 ' null and is trimmed to "abc".
 If (Right(vKeyValue, 1) = vbNullChar) Then
 vKeyValue = Left(vKeyValue, Len(vKeyValue) - 1)
 End If
 End If
 GetKeyValueEx = vKeyValue
 'Close the handle
 lResult = RegCloseKey(hKey)
Err_GetKeyValueEx_Done:
 Exit Function
' Any runtime error returns "" and resumes past RegCloseKey.
Err_GetKeyValueEx:
 GetKeyValueEx = ""
 Resume Err_GetKeyValueEx_Done
End Function
 Public Function QueryValueEx(ByVal lhKey As Long, ByVal szValueName As String, _
 vValue As Object) As Long
 On Error GoTo Err_QueryValueEx
 Dim cch As Long
 Dim lrc As Long
 Dim lType As Long
 Dim lValue As Long
 Dim sValue As String = ""
 'Determine the size and type of data to be read
 lrc = RegQueryValueExNULL(lhKey, szValueName, 0&, lType, 0&, cch)
 ' Error 5 jumps to the handler, which returns the nonzero registry code in lrc.
 If lrc <> ERROR_NONE Then Error 5
 Select Case lType
 Case REG_SZ
 'For strings
 sValue = Space(CInt(cch))
 lrc = RegQueryValueExString(lhKey, szValueName, 0&, lType, sValue, cch)
 If lrc = ERROR_NONE Then
 ' cch is rewritten by the second call, so Left keeps just the bytes actually returned.
 vValue = Left(sValue, CInt(cch))
 Else
 vValue = ""
 End If
 Case REG_DWORD
 'For DWORDS
 lrc = RegQueryValueExLong(lhKey, szValueName, 0&, lType, lValue, cch)
 If lrc = ERROR_NONE Then vValue = lValue
 Case Else
 'All other data types not supported
 lrc = -1
 End Select
Err_QueryValueEx_Done:
 QueryValueEx = lrc
 Exit Function
Err_QueryValueEx:
 ' Resuming at the Done label returns whatever lrc held when the error occurred.
 Resume Err_QueryValueEx_Done
End Function
End Class
