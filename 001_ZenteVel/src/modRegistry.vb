Option Explicit On

Module modRegistry
    ' modRegistry
    ' Subroutines to read or edit the computer system registry

    Public RegistryName As String 'exporter name

    ''' <summary>
    ''' These predefined root handles are what callers pass as rootkey.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT = &H80000000
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_USERS = &H80000003

    'registry value types
    Public Const REGISTRY_VALUE_STRING = 1
    Public Const REGISTRY_VALUE_LONG = 4

    'registry function return codes
    Public Const ERROR_NONE As Short = 0
    Public Const ERROR_SUCCESS As Short = 0

    ' KEY_ALL_ACCESS is too much for MS Access 2000
    ' or > security if not running under admin
    ' use KEY_READ instead
    Public Const KEY_ALL_ACCESS As Short = 63 'for Win98/XP (KEY_READ for Win95)

    Public Const REG_OPTION_NON_VOLATILE As Short = 0

    Public Const REG_CREATED_NEW_KEY As Short = 1 'for REG_CreateKeyEx
    Public Const REG_OPENED_EXISTING_KEY As Short = 2

    Public Const KEY_READ As Integer = &H20000 Or &H1 Or &H8 Or &H10
    '
    ' The above constant value was taken from WINNT.h:
    '
    '#define KEY_READ     (STANDARD_RIGHTS_READ       |\
    '                         KEY_QUERY_VALUE            |\
    '                         KEY_ENUMERATE_SUB_KEYS     |\
    '                         KEY_NOTIFY)
    ' which is equivalent to:
    '(STANDARD_RIGHTS_READ (&H20000)
    '    KEY_QUERY_VALUE (&H1)
    '    KEY_ENUMERATE_SUB_KEYS (&H8)
    '    KEY_NOTIFY (&H10)

    Public Const REG_SZ = 1 'Unicode nul terminated string

    Public Const EM_GETLINECOUNT As Short = &HBA

    ''' <summary>
    ''' The ANSI ("A") entry points are used, so strings are marshalled as ANSI and key handles are
    ''' held as 32-bit Integers.
    ''' </summary>
    Public Declare Ansi Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer,
             ByRef phkResult As Integer) As Integer

    Public Declare Ansi Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer

    Public Declare Ansi Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer,
          ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer,
          ByVal lpSecurityAttributes As Integer, ByRef phkResult As Integer,
          ByRef lpdwDisposition As Integer) As Integer

    Public Declare Ansi Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal hKey As Integer, ByVal lpSubKey As String) As Integer

    Public Declare Ansi Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As _
            Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer

    Public Declare Ansi Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As _
             Integer, ByVal lpValue As String, ByVal cbData As Integer) As Integer

    Public Declare Ansi Function SendMessage Lib "USER32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal Wmsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer

    'Key to find dir: HKEY_LOCAL_MACHINE/Software/Classes/ProgId/CLSID
    'Value to find dir: Default
    'Key to find program name: HKEY_LOCAL_MACHINE/Software/Classes/CLSID/ClsID/LocalServer32
    'value to find program name: Default
    'Program Name will End in /AUTOMATION
    Function GetProgramPath(ByRef sProgId As String, ByRef fname As String, ByRef spath As String, ByRef ShowMsg As Boolean) _
               As Boolean

        Dim retval As Boolean
        Dim iKeyVal As Integer
        Dim iKeyLoc As Integer
        Dim ProgramPath As String
        Dim sTemp As String
        Dim iRet As Integer
        Dim lDataBufferSize As Integer

        retval = False
        iKeyLoc = HKEY_LOCAL_MACHINE

        ' Step one reads the default value of the ProgId's CLSID key. That class id then names the
        ' LocalServer32 key read in step two.
        sTemp = "Software\Classes\" & sProgId & "\CLSID"
        iRet = RegOpenKeyEx(iKeyLoc, sTemp, 0, KEY_READ, iKeyVal)

        If iRet = ERROR_SUCCESS Then
            ' The first query uses an empty buffer to learn the size in lDataBufferSize. The
            ' second query fills a buffer of exactly that size.
            iRet = RegQueryValueEx(iKeyVal, "", 0, REG_SZ, "", lDataBufferSize)
            ProgramPath = Space(lDataBufferSize)
            iRet = RegQueryValueEx(iKeyVal, "", 0, REG_SZ, ProgramPath, lDataBufferSize)
            If iRet <> ERROR_SUCCESS Or lDataBufferSize < 1 Then
                RegCloseKey(iKeyVal)
                GoTo GetFileRevitExit
            End If
            ' The size returned includes the terminating null, which is cut off here.
            ProgramPath = Left(ProgramPath, lDataBufferSize - 1)
            RegCloseKey(iKeyVal)
        Else
            ' spath is cleared only when ShowMsg is set, and otherwise keeps its passed value. The
            ' function returns False either way.
            If ShowMsg Then
                MsgBox("Can't find " & fname & " on this computer.")
                spath = ""
            End If
            GoTo GetFileRevitExit
        End If

        iKeyLoc = HKEY_LOCAL_MACHINE

        sTemp = "Software\Classes\CLSID\" & ProgramPath & "\LocalServer32"
        iRet = RegOpenKeyEx(iKeyLoc, sTemp, 0, KEY_READ, iKeyVal)

        If iRet = ERROR_SUCCESS Then
            iRet = RegQueryValueEx(iKeyVal, "", 0, REG_SZ, "", lDataBufferSize)
            spath = Space(lDataBufferSize)
            iRet = RegQueryValueEx(iKeyVal, "", 0, REG_SZ, spath, lDataBufferSize)
            If iRet <> ERROR_SUCCESS Or lDataBufferSize < 1 Then
                RegCloseKey(iKeyVal)
                GoTo GetFileRevitExit
            End If
            spath = Left(spath, lDataBufferSize - 1)
            RegCloseKey(iKeyVal)
            ' "/AUTOMATION" is 11 characters. "C:\p\prog.exe /AUTOMATION" becomes "C:\p\prog.exe
            ' ", with the space before the switch kept.
            If UCASEX(Right(spath, 11)) = "/AUTOMATION" Then
                spath = Left(spath, Len(spath) - 11)
            End If
        Else
            If ShowMsg Then
                MsgBox("Can't find " & fname & " on this computer.")
                spath = ""
            End If
            GoTo GetFileRevitExit
        End If

        retval = True
GetFileRevitExit:
        GetProgramPath = retval

    End Function

    ' ********************************************************************
    ' creates a new key under the passed rootkey as specified by user
    '  return:  0 - error
    '           1 - key already there--not created
    '           2 - key created
    Function RegistryCreateNewKey(ByRef rootkey As Integer, ByRef newkey As String) As Integer

        Dim lSecurity As Integer
        Dim nResultKey As Integer
        Dim lResult As Integer
        Dim lDisposition As Integer

        RegistryCreateNewKey = 0  'default result  = error

        lSecurity = 0
        lResult = RegCreateKeyEx(rootkey, newkey, 0, vbNullString, 0, KEY_ALL_ACCESS, lSecurity, nResultKey, lDisposition)
        If lResult = ERROR_SUCCESS Then
            ' The disposition distinguishes a new key from an existing one. The handle is closed
            ' in both cases. On failure no handle was opened, and 0 is returned.
            If lDisposition = REG_CREATED_NEW_KEY Then
                RegistryCreateNewKey = 2
            Else
                RegistryCreateNewKey = 1
            End If
            RegCloseKey(nResultKey)
        End If

    End Function

    ' **********************************************************************
    ' ERASES KEY IN REGISTRY
    '  TRUE = key erased
    Function RegistryDeleteKey(ByRef rootkey As Integer, ByRef delkey As String) As Boolean

        Dim lResult As Integer
        Dim nKeyHandle As Integer

        RegistryDeleteKey = False

        ' The root itself is opened with no subkey, so delkey is deleted relative to it.
        ' RegDeleteKey does not remove a key that still has subkeys, and the function then returns
        ' False.
        lResult = RegOpenKeyEx(rootkey, vbNullString, 0, KEY_ALL_ACCESS, nKeyHandle)

        If lResult = ERROR_SUCCESS Then
            lResult = RegDeleteKey(nKeyHandle, delkey)
            If lResult = ERROR_SUCCESS Then
                RegistryDeleteKey = True
            End If
            RegCloseKey(nKeyHandle)
        End If

    End Function

    ' ******************************************************************
    'gets a string "value" for a "variable" (vname) under a passed "key" (qkey)
    '  RETURN:  TRUE if value obtained
    '           FALSE otherwise
    Function RegistryQueryValue(ByRef rootkey As Integer, ByRef qkey As String, ByRef vname As String, ByRef value As String) As _
             Boolean

        Dim lResult As Integer
        Dim nKeyHandle As Integer
        Dim lValueType As Integer
        Dim strBuffer As String ' variable length string
        Dim lDataSize As Integer
        Dim intZeroPos As Integer

        RegistryQueryValue = False ' default returned value

        'open db registry key
        lResult = RegOpenKeyEx(rootkey, qkey, 0, KEY_READ, nKeyHandle)

        If lResult = ERROR_SUCCESS Then
            ' read buffer value
            strBuffer = Space(512) ' allocate string space
            ' The buffer holds 512 characters. lDataSize passes that capacity in, and a longer
            ' value makes the query fail, returning False.
            lDataSize = 512
            lResult = RegQueryValueEx(nKeyHandle, vname, 0, lValueType, strBuffer, lDataSize)

            If lResult = ERROR_SUCCESS Then
                ' Only REG_SZ values are accepted. Any other type returns False and leaves value
                ' unchanged.
                If lValueType = REG_SZ Then
                    intZeroPos = 1
                    ' The scan stops at the first null. If none is found in 512 characters, the
                    ' whole buffer is returned.
                    Do
                        If Mid(strBuffer, intZeroPos, 1) = Chr(0) Then Exit Do
                        intZeroPos = intZeroPos + 1
                    Loop While intZeroPos <= 512
                    value = Left(strBuffer, intZeroPos - 1)
                    RegistryQueryValue = True
                End If
            End If
            RegCloseKey(nKeyHandle)

        End If

    End Function

    ' ****************************************************************
    'ALTERS VALUE FOR KEY VARIABLE
    '  NOTE:  this would fail if the key and variable does not exists
    Function RegistryEditValue(ByRef rootkey As Integer, ByRef ekey As String, ByRef vname As String, ByRef value As String) As _
             Boolean

        Dim lResult As Integer
        Dim nKeyHandle As Integer

        RegistryEditValue = False 'default returned value

        ' The key is opened, not created, so a missing key returns False without writing anything.
        lResult = RegOpenKeyEx(rootkey, ekey, 0, KEY_ALL_ACCESS, nKeyHandle)

        If lResult = ERROR_SUCCESS Then
            lResult = RegSetValueEx(nKeyHandle, vname, 0, REG_SZ, value, System.Text.Encoding.Default.GetByteCount(value) + 1)
            If lResult = ERROR_SUCCESS Then RegistryEditValue = True
            RegCloseKey(nKeyHandle)
        End If

    End Function

End Module
