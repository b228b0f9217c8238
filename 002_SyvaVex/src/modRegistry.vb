''' <summary>
''' Reads and writes Windows registry keys through direct ANSI advapi32 calls that use integer key
''' handles. Each helper opens or creates a key, performs one query, write or delete, and closes any
''' handle it opened with RegCloseKey before returning. Each reports failure through a False or zero
''' result. GetProgramPath chains two lookups under HKEY_LOCAL_MACHINE\Software\Classes to find the
''' executable behind a ProgID: first the ProgID's CLSID, then that CLSID's LocalServer32 command
''' line. String values travel in space-filled buffers that are trimmed at their terminating null.
''' </summary>
Module modRegistry
    ''' <summary>
    ''' VB types these hex literals as negative Integers, which matches the signed hKey parameters
    ''' of the declarations below.
    ''' </summary>
    Public Const HKEY_CLASSES_ROOT = &H80000000
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_USERS = &H80000003
    Public Const REGISTRY_VALUE_STRING = 1
    Public Const REGISTRY_VALUE_LONG = 4

    Public RegistryName As String

    Public Const ERROR_NONE As Short = 0
    Public Const ERROR_SUCCESS As Short = 0
    Public Const KEY_ALL_ACCESS As Short = &H3F
    Public Const REG_OPTION_NON_VOLATILE As Short = 0
    Public Const REG_CREATED_NEW_KEY As Short = 1
    Public Const REG_OPENED_EXISTING_KEY As Short = 2
    Public Const KEY_READ = &H20019
    Public Const REG_SZ = 1
    Public Const EM_GETLINECOUNT As Short = 186

    ''' <summary>
    ''' The "A" entry points exchange ANSI strings, so the size and length arguments count
    ''' single-byte characters, terminating null included. A ByVal String buffer is filled in place
    ''' by the API.
    ''' </summary>
    Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" _
            (ByVal hKey As Integer, _
             ByVal lpSubKey As String, _
             ByVal ulOptions As Integer, _
             ByVal samDesired As Integer, _
             ByRef phkResult As Integer) _
             As Integer
    '--- End of code to open registry key

    '--- Code to close registry key
    Declare Function RegCloseKey Lib "advapi32.dll" _
            (ByVal hKey As Integer) _
            As Integer
    '--- End of code to close registry key

    '--- Code to Create a New registry key
    Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" _
            (ByVal hKey As Integer, _
             ByVal lpSubKey As String, _
             ByVal Reserved As Integer, _
             ByVal lpClass As String, _
             ByVal dwOptions As Integer, _
             ByVal samDesired As Integer, _
             ByVal lpSecurityAttributes As Integer, _
             ByRef phkResult As Integer, _
             ByRef lpdwDisposition As Integer) _
             As Integer
    '--- End of code to Create a New registry key

    '--- Code to delete a registry key
    Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" _
            (ByVal hKey As Integer, _
             ByVal lpSubKey As String) _
             As Integer
    '--- End of code to delete a registry key

    '--- Code to query a value of a registry key
    Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" _
            (ByVal hKey As Integer, _
             ByVal lpValueName As String, _
             ByVal lpReserved As Integer, _
             ByRef lpType As Integer, _
             ByVal lpData As String, _
             ByRef lpcbData As Integer) _
             As Integer
    '--- End of code to query value of a registry key

    '--- Code to set a value of a registry key
    Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" _
             (ByVal hKey As Integer, _
              ByVal lpValueName As String, _
              ByVal Reserved As Integer, _
              ByVal dwType As Integer, _
              ByVal lpValue As String, _
              ByVal cbData As Integer) _
              As Integer
    '--- End of code to set value of a registry key

    Declare Function SendMessage Lib "USER32" Alias "SendMessageA" _
            (ByVal hWnd As Integer, _
             ByVal Wmsg As Integer, _
             ByVal wParam As Integer, _
             ByRef lParam As Object) _
             As Integer

    'Function to get the program and its path given the program progid
    Public Function GetProgramPath(ByRef sProgId As String, ByRef fname As String, ByRef spath As String, ByRef ShowMsg As Boolean) As Boolean
        Dim success As Boolean = False

        'Find the object's CLSID
        Dim Keyhand As Integer
        Dim Ret As Integer
        Dim Size As Integer
        Dim sClsid As String
        ' This is the first lookup, which reads the CLSID stored as the default value under the
        ' ProgID. Any failure returns False.
        Ret = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "Software\Classes\" & sProgId & "\CLSID", _
                           0, KEY_READ, Keyhand)
        If Ret = ERROR_SUCCESS Then
            ' A call with an empty buffer and Size 0 only learns the needed size, which includes
            ' the terminating null.
            Ret = RegQueryValueEx(Keyhand, "", 0, REG_SZ, "", Size)
            If Size = 0 Then
                RegCloseKey(Keyhand)
                Exit Function
            End If
            ' For a braced GUID, Size is 39, so 39 spaces are allocated and the trailing null is
            ' cut to leave 38 characters.
            sClsid = Space(Size)
            Ret = RegQueryValueEx(Keyhand, "", 0, REG_SZ, sClsid, Size)
            sClsid = Left(sClsid, Size - 1)
            RegCloseKey(Keyhand)
        Else
            ' fname is used only in the message text. spath is blanked only when the message is
            ' shown.
            If ShowMsg Then
                MsgBox("Can't find " & fname & _
                 " on this computer.")
                spath = ""
            End If
            Exit Function
        End If

        Ret = RegOpenKeyEx(HKEY_LOCAL_MACHINE, "Software\Classes\CLSID\" & _
           sClsid & "\LocalServer32", 0, KEY_READ, Keyhand)
        If Ret = ERROR_SUCCESS Then
            ' Size still holds the CLSID length and must be reset before asking for the new size.
            Size = 0
            Ret = RegQueryValueEx(Keyhand, "", 0, REG_SZ, "", Size)
            If Size = 0 Then
                RegCloseKey(Keyhand)
                Exit Function
            End If
            spath = Space(Size)
            Ret = RegQueryValueEx(Keyhand, "", 0, REG_SZ, spath, Size)
            spath = Left(spath, Size - 1)
            RegCloseKey(Keyhand)
            ' When the last 11 characters equal /AUTOMATION after UCASEX, they are removed. This
            ' leaves only the executable part of the LocalServer32 command line, with any space
            ' before the switch kept.
            If UCASEX(Right(spath, 11)) = "/AUTOMATION" Then
                spath = Left(spath, Len(spath) - 11)
            End If
        Else
            If ShowMsg Then
                MsgBox("Can't find " & fname & " on this computer.")
                spath = ""
            End If
            Exit Function
        End If
        ' This point is reached only after both lookups succeed and both values are non-empty.
        success = True
        Return success
    End Function

    'Function to create a new key in the registry
    Function RegistryCreateNewKey(ByRef rootkey As Integer, ByRef newkey As String) As Integer
        Dim result As Integer
        Dim retval As Integer
        Dim keyhand2 As Integer
        Dim Reserved As Integer

        ' The result is 0 on failure, 1 when the key was newly made, and 2 when it already
        ' existed. The key is opened and closed again without any values being set.
        RegistryCreateNewKey = ERROR_NONE
        ' The class is a null string, and ERROR_NONE (0) is passed as a null security-attributes
        ' pointer.
        result = RegCreateKeyEx(rootkey, newkey, Reserved, vbNullString, _
                                REG_OPTION_NON_VOLATILE, KEY_ALL_ACCESS, _
                                ERROR_NONE, keyhand2, retval)
        If result <> ERROR_SUCCESS Then Exit Function

        If retval = REG_CREATED_NEW_KEY Then
            RegistryCreateNewKey = REG_CREATED_NEW_KEY
        Else
            RegistryCreateNewKey = REG_OPENED_EXISTING_KEY
        End If
        RegCloseKey(keyhand2)

    End Function

    'Function to get the value of the object progID from the registry
    Function RegistryQueryValue(ByRef rootkey As Integer, ByRef qkey As String, ByRef vname As String, ByRef value As String) As Boolean

        RegistryQueryValue = False

        Dim result As Integer
        Dim keyhand As Integer
        Dim datatype As Integer
        Dim tempVal As String
        Dim tempValType As Integer
        Dim startpos As Integer

        result = RegOpenKeyEx(rootkey, qkey, 0, KEY_ALL_ACCESS, keyhand)

        If result <> ERROR_SUCCESS Then Exit Function
        ' The value is read into a fixed buffer of 512 characters, and the size argument tells the
        ' API that length.
        tempVal = Space(512)           'allocate some room for the value
        tempValType = 512
        result = RegQueryValueEx(keyhand, vname, 0, datatype, tempVal, _
                                 tempValType)
        If result = ERROR_SUCCESS Then

            ' A value that is not a string type returns False and leaves value unchanged.
            If datatype <> REG_SZ Then
                RegCloseKey(keyhand)
                Exit Function
            End If

            ' The text ends at the first null. If none is found, startpos reaches 513 and all 512
            ' characters are kept.
            For startpos = 1 To 512
                If Mid(tempVal, startpos, 1) = vbNullChar Then
                    Exit For
                End If
            Next startpos

            value = Left(tempVal, startpos - 1)
            RegistryQueryValue = True
        End If

        RegCloseKey(keyhand)

    End Function

    'Function to edit a value in the registry
    Function RegistryEditValue(ByRef rootkey As Integer, ByRef ekey As String, ByRef vname As String, ByRef value As String) As Boolean

        RegistryEditValue = False
        Dim result As Integer
        Dim keyhand As Integer

        result = RegOpenKeyEx(rootkey, ekey, 0, KEY_ALL_ACCESS, keyhand)
        If result <> ERROR_SUCCESS Then Exit Function

        ' The length passed is one more than the text so that the terminating null is stored with
        ' the REG_SZ value.
        result = RegSetValueEx(keyhand, vname, 0, REG_SZ, value, Len(value) + 1)
        If result = ERROR_SUCCESS Then RegistryEditValue = True

        RegCloseKey(keyhand)

    End Function

    'Function to delete a key from the registry
    Function RegistryDeleteKey(ByRef rootkey As Integer, ByRef delkey As String) As Boolean

        RegistryDeleteKey = False
        Dim result As Integer
        Dim keyhand As Integer

        ' The root itself is opened with a null subkey, so delkey is a path beneath that root.
        ' RegDeleteKey fails on a key that still has subkeys, which yields False here.
        result = RegOpenKeyEx(rootkey, vbNullString, 0, KEY_ALL_ACCESS, keyhand)
        If result <> ERROR_SUCCESS Then Exit Function
        result = RegDeleteKey(keyhand, delkey)
        If result = ERROR_SUCCESS Then RegistryDeleteKey = True
        RegCloseKey(keyhand)

    End Function
End Module
