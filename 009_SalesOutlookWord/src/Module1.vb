' Declares Win32 entry points for INI files, window handling and the registry, together with
' shared state and helpers that query ADO data sources, probe an Outlook application object and
' read registry values. GetKeyValueEx opens a key, hands it to QueryValueEx to fetch string or
' DWORD data, then trims any trailing null character. The three data routines each open a
' connection by data source name, open a static recordset on a query built from their argument,
' and then close both. IsOutlookRunning relies on golapp being assigned before it is called.
#Region " Imports "

Imports Microsoft.Office.Interop

#End Region

Public Class Module1

#Region " API Definitions "

#Region " Declarations "

    ' Declaration for Sleep() function to pause execution of the code
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    Public Structure OSVERSIONINFO
        Public dwOSVersionInfoSize As Long
        Public dwMajorVersion As Long
        Public dwMinorVersion As Long
        Public dwBuildNumber As Long
        Public dwPlatformId As Long
        Public szCSDVersion As String
    End Structure

    ''' <summary>
    ''' ANSI variant: the caller passes a pre-sized buffer in lpReturnedString with its capacity in
    ''' nSize, and the return value is the number of characters copied.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
       (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Fills lpReturnBuffer with section names separated by null characters, with an extra null at
    ''' the end of the list.
    ''' </summary>
    Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" _
        (ByVal lpReturnBuffer As String, _
         ByVal nSize As Long, _
         ByVal lpName As String) As Long

    ''' <summary>
    ''' Predefined root key handles, meant to be passed as lKey to GetKeyValueEx.
    ''' </summary>
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const REG_SZ As Long = 1
    Public Const REG_DWORD As Long = 4

    Public Const HKEY_CLASSES_ROOT = &H80000000
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_USERS = &H80000003
    ''' <summary>
    ''' Return codes compared against registry API results; QueryValueEx relies on ERROR_NONE for
    ''' success and returns ERROR_BADKEY for unsupported value types.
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
    ''' <summary>
    ''' Edit control message sent through SendMessage; a nonzero wParam makes the control read-only.
    ''' </summary>
    Public Const EM_SETREADONLY As Long = &HCF

    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd1 As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As String) As Long
    Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long
    Public Const GW_HWNDNEXT = 2
    Declare Function GetWindow Lib "user32" (ByVal hwnd As Long, ByVal wCmd As Long) As Long
    Declare Function GetParent Lib "user32" (ByVal hwnd As Long) As Long
    Declare Function GetWindowTextLength Lib "user32" Alias "GetWindowTextLengthA" (ByVal hwnd As Long) As Long
    Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Long, ByVal lpString As String, ByVal cch As Long) As Long

    ''' <summary>
    ''' The opened handle comes back through phkResult and must be released with RegCloseKey.
    ''' </summary>
    Declare Function OSRegOpenKey Lib "advapi32" Alias "RegOpenKeyA" (ByVal hKey As Long, ByVal lpszSubKey As String, ByRef phkResult As Long) As Long
    Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Long) As Long
    ''' <summary>
    ''' The three declarations alias the same RegQueryValueExA and differ only in how lpData is
    ''' passed: a null pointer for a size and type probe, a string buffer, or a numeric value.
    ''' </summary>
    Declare Function RegQueryValueExNULL Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal lpReserved As Long, ByRef lpType As Long, ByVal lpData As Long, ByRef lpcbData As Long) As Long
    Declare Function RegQueryValueExString Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal lpReserved As Long, ByRef lpType As Long, ByVal lpData As String, ByRef lpcbData As Long) As Long
    Declare Function RegQueryValueExLong Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, ByVal lpValueName As String, ByVal lpReserved As Long, ByVal lpType As Long, ByVal lpData As Long, ByVal lpcbData As Long) As Long

    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
  ByVal lpApplicationName As String, ByVal lpKeyName As String, _
  ByVal lpString As String, ByVal lpFileName As String) As Long

    Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" ( _
        ByVal lpApplicationName As String, ByVal lpString As String, _
        ByVal lpFileName As String) As Long

#End Region ' Declarations

#End Region  ' API Definitions

#Region " Public Variables "

    ''' <summary>
    ''' goWordApp, golapp, oFolder and gRecordKey are instance members, while gFileName is Shared
    ''' and is visible without an instance of Module1.
    ''' </summary>
    Public goWordApp As Word.Application
    Public golapp As Object
    Public oFolder As Object
    Public Shared gFileName As String
    Public gRecordKey As Long

#End Region

#Region " Field Load "

    ''' <summary>
    ''' The table name is Schema followed by FolderName, and each ] is doubled so the bracketed
    ''' identifier stays intact; for example A]B gives [SchemaA]]B]. Appending "" turns Nothing into
    ''' an empty string, and On Error Resume Next lets any failure fall through to the next
    ''' statement.
    ''' </summary>
    Sub LoadFields(ByVal FolderName As Object)

        On Error Resume Next

        Dim sSQL As String
        Dim oADORecordset As ADODB.Recordset
        Dim oCon As ADODB.Connection
        ' Each ] is doubled so the bracketed identifier stays intact.
        sSQL = "Select [FieldName] from [Schema" & Replace(FolderName & "", "]", "]]") & "] order by [FieldName]"
        oCon = CreateObject("Adodb.connection")
        oCon.Mode = ADODB.ConnectModeEnum.adModeReadWrite
        oCon.Open("SalesOutlookReports")
        oADORecordset = CreateObject("ADODB.Recordset")
        oADORecordset.CursorType = ADODB.CursorTypeEnum.adOpenStatic
        oADORecordset.Open(sSQL, oCon)
        oADORecordset.Close()
        oCon.Close()
        oADORecordset = Nothing
        oCon = Nothing

    End Sub

#End Region

#Region " LoadDataField "

    ''' <summary>
    ''' The key is embedded as a quoted literal, so pKey 42 produces where [RecordKey] = '42'.
    ''' Because of On Error Resume Next, errors are swallowed and the sub returns normally.
    ''' </summary>
    Public Sub LoadDataField(ByVal pKey As Long)

        On Error Resume Next

        Dim sSQL As String
        Dim oADORecordset As ADODB.Recordset
        Dim oCon As ADODB.Connection
        sSQL = "Select [RecordMemo] from [MapDocument]" & " where [RecordKey] = '" & pKey & "'"
        'Get Doc Link
        oCon = CreateObject("Adodb.connection")
        oCon.Mode = ADODB.ConnectModeEnum.adModeReadWrite
        oCon.Open("SalesOutlookDocuments")
        oADORecordset = CreateObject("ADODB.Recordset")
        oADORecordset.CursorType = ADODB.CursorTypeEnum.adOpenStatic
        oADORecordset.Open(sSQL, oCon)

        oADORecordset.Close()
        oCon.Close()
        oADORecordset = Nothing
        oCon = Nothing
    End Sub

    ''' <summary>
    ''' Has no error handler, so exceptions reach the caller. If opening the connection fails, the
    ''' exception is thrown before the Try; once the connection is open, Finally closes it even when
    ''' the recordset fails.
    ''' </summary>
    Public Sub WriteDataField(ByVal pKey As Long)

        Dim sSQL As String
        Dim oADORecordset As ADODB.Recordset
        Dim oCon As ADODB.Connection
        sSQL = "Select * from [MapDocument]" & " where [RecordKey] = '" & pKey & "'"
        'Get Doc Link
        oCon = CreateObject("Adodb.connection")
        oCon.Mode = ADODB.ConnectModeEnum.adModeReadWrite
        oCon.Open("SalesOutlookDocuments")
        Try
            oADORecordset = CreateObject("ADODB.Recordset")
            oADORecordset.CursorType = ADODB.CursorTypeEnum.adOpenStatic
            oADORecordset.Open(sSQL, oCon)
            oADORecordset.Close()
        Finally
            oCon.Close()
        End Try
        oADORecordset = Nothing
        oCon = Nothing

    End Sub

#End Region

#Region " Is Outlook Running "

    ''' <summary>
    ''' Reading Version from golapp raises an error if golapp is Nothing or no longer responds, and
    ''' any such error makes the result False.
    ''' </summary>
    Public Function IsOutlookRunning() As Boolean
        Dim oTest As Object
        On Error GoTo Err

        ' Try to return this property of the
        ' object. If the App object is not found,
        ' an error is raised.
        oTest = golapp.Version()

        IsOutlookRunning = True
        Exit Function
Err:
        IsOutlookRunning = False
    End Function

#End Region

#Region " Get Register "

    ''' <summary>
    ''' lKey is a root handle such as HKEY_CURRENT_USER. On any error the function returns an empty
    ''' string instead of raising.
    ''' </summary>
    Public Function GetKeyValueEx(ByVal lKey As Long, _
    ByVal sKeyName As String, ByVal sValueName As String) As _
    Object
        On Error GoTo GetKeyValueError

        Dim lAPIReturnValue As Long
        Dim hKey As Long
        Dim vValue As Object
        Dim lDataLen As Long

        vValue = Nothing
        lAPIReturnValue = OSRegOpenKey(lKey, sKeyName, hKey)
        lAPIReturnValue = QueryValueEx(hKey, _
        sValueName, vValue)

        'Get rid of any trailing Chr$(0), which is a null character.
        lDataLen = Len(vValue)
        ' A zero length skips the trim; the registry reports string sizes that include the
        ' terminator, so "abc" arrives as "abc" plus Chr(0) and leaves as "abc".
        If lDataLen Then
            If Right$(vValue, 1) = Chr(0) Then
                vValue = Left$(vValue, Len(vValue) - 1)
            End If
        End If

        GetKeyValueEx = vValue
        RegCloseKey(hKey)

GetKeyValue1:
Exit Function

GetKeyValueError:
        GetKeyValueEx = ""
        Resume GetKeyValue1

    End Function

    ''' <summary>
    ''' Uses two calls: the first passes a null data pointer to learn the value type and its size in
    ''' bytes, and the second reads the data with a buffer of that size. The return value is the API
    ''' result code, and vValue is set only on success.
    ''' </summary>
    Public Function QueryValueEx(ByVal lhKey As Long, _
         ByVal szValueName As String, _
         ByRef vValue As Object) As Long

        On Error GoTo GetValue

        Dim lResult As Long
        Dim lValueType As Long
        Dim lBuffer As Long
        Dim szBuffer As String
        Dim lDataBufferSize As Long

        'Get the Data Size
        lResult = RegQueryValueExNULL(lhKey, szValueName, _
        0&, lValueType, 0&, lDataBufferSize)
        'Returns errors
        If lResult <> ERROR_NONE Then
            ' Jumps to GetValue, where the failing API code still held in lResult becomes the
            ' return value.
            Err.Raise(5)
        End If

        'Retrieve Data
        Select Case lValueType
            Case REG_SZ
                'Collect a string value
                szBuffer = Space(lDataBufferSize)
                lResult = RegQueryValueExString(lhKey, szValueName, _
                0&, lValueType, szBuffer, _
               lDataBufferSize)
                ' After the call, lDataBufferSize holds the bytes actually written, terminator
                ' included; GetKeyValueEx removes the trailing null.
                If lResult = ERROR_NONE Then vValue = Left$(szBuffer, _
                lDataBufferSize)
            Case REG_DWORD
                lResult = RegQueryValueExLong(lhKey, szValueName, _
                0&, lValueType, lBuffer, _
                lDataBufferSize)
                If lResult = ERROR_NONE Then vValue = lBuffer
            ' Other value types, such as binary or multi-string, leave vValue unchanged and report
            ' ERROR_BADKEY.
            Case Else
                lResult = ERROR_BADKEY
        End Select
        'Return the value
        QueryValueEx = lResult
' Normal flow also passes this label, but with Err.Number equal to 0 the result set above is kept.
GetValue:
        If Err.Number <> 0 Then QueryValueEx = If(lResult <> ERROR_NONE, lResult, ERROR_BADKEY)
Exit Function

    End Function

#End Region ' Get Register

End Class
