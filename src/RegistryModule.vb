Imports System.Runtime.InteropServices

''' <summary>
''' Wraps the Coredll registry API. Handles travel as Integers, and every string is passed ByRef as
''' VBByRefStr, as the CE declare rules below require.
''' </summary>
Module RegistryModule
    ' * This function creates a new key in the system registry using the well-defined 
    ' * key found in the list of DECLARED CONSTANTS.
    Public Function CreateNewKey(ByVal lSection As Integer, ByVal sNewKeyName As String) As Integer
        Dim lRetVal As Integer
        Dim lphkResult As Integer
        ' Zeros pass no class, options, access or security attributes. The status code is dropped,
        ' so success is judged only by the handle.
        lRetVal = RegCreateKeyEx(lSection, sNewKeyName, 0&, 0&, 0&, 0&, 0&, lphkResult, lRetVal)
        CreateNewKey = lphkResult
        

        ' The handle is closed before return, so the returned value can't be used for further
        ' calls; callers reopen the key by path.
        Call RegCloseKey(lphkResult)

    End Function
    ' * This funciton queries the value for the given subkey and valuename
    ' * It will not set any values.
    Public Function QueryValue(ByVal lSection As Integer, ByVal sKeyName As String, ByVal sValueName As String) As String
        Dim lRetVal As Integer
        Dim lhKey As Integer
        Dim vValue As String

        ' The open status is ignored. If the key is missing, lhKey stays 0, the query fails and
        ' vValue stays Nothing, which callers test with IsNothing.
        lRetVal = RegOpenKeyEx(lSection, sKeyName, 0&, 0&, lhKey)
        lRetVal = QueryValueEx(lhKey, sValueName, vValue)

        QueryValue = vValue

        Call RegCloseKey(lhKey)
    End Function

    ' * This funciton does the general setting of a key's value in the given
    ' * section of the registry to the value as given by the passed-in parameters.
    Private Function SetValueEx(ByVal hkey As Integer, ByVal sValueName As String, ByVal lType As Integer, ByVal vValue As String) As Integer
        Dim RetVal As Integer
        Dim strToValue As String
        Dim lTempLong As Integer
        Dim lTempLongSize As Integer

        ' Only REG_SZ and REG_DWORD are written; any other type writes nothing and still returns
        ' 0.
        Select Case lType
            Case REG_SZ
                ' cbData counts bytes including the terminating null, two per UTF-16 char: "abc"
                ' becomes 4 chars, 8 bytes.
                strToValue = vValue & vbNullChar
                RetVal = _
                         RegSetValueExString(hkey, sValueName, 0&, lType, strToValue, Len(strToValue) * 2)
            Case REG_DWORD
                ' Non-numeric text throws here instead of writing a value.
                lTempLong = CLng(vValue)
                ' A DWORD is always 4 bytes.
                lTempLongSize = 4

                RetVal = RegSetValueExInt32(hkey, sValueName, 0&, lType, lTempLong, lTempLongSize)
        End Select

        SetValueEx = RetVal
    End Function

    ' * This funciton does the generic querying of a key value in the given
    ' * section with the passed-in parameters.
    Private Function QueryValueEx(ByVal lhKey As Integer, ByVal szValueName As String, ByRef vValue As String) As Integer
        Dim cch As Integer
        Dim lrc As Integer
        Dim lType As Integer
        Dim lValue As Integer

        '
        ' Determine the size and type of data to be read
        '
        lrc = RegQueryValueEx(lhKey, szValueName, 0&, lType, 0&, cch)

        Select Case lType
                ' For strings
            Case REG_SZ:
                ' cch is a byte count, at least the char count, so the buffer always fits; 10
                ' spare chars are added.
                Dim sValue As String = New String(" "c, cch + 10)
                lrc = RegQueryValueExString(lhKey, szValueName, 0&, lType, sValue, cch)
                If (lrc = ERROR_NONE) Then
                    ' The value ends at its terminating null; the padding after it is dropped.
                    vValue = sValue.Split(vbNullChar)(0)
                Else
                    vValue = ""
                End If

            Case REG_DWORD:
                lrc = RegQueryValueExInt32(lhKey, szValueName, 0&, lType, lValue, cch)
                If lrc = ERROR_NONE Then
                    vValue = lValue
                Else
                    vValue = ""
                End If
            Case Else
                ' Failed size query or unsupported type: vValue is left untouched and -1 is
                ' returned.
                lrc = -1

        End Select

        QueryValueEx = lrc
    End Function


    ' * This function stores a private profile value in the system registry
    Public Sub SetKeyValue(ByVal lSection As Integer, ByVal sKeyName As String, ByVal sValueName As String, ByVal vValueSetting As String, ByVal lValueType As Integer)

        Dim lRetVal As Integer
        Dim lhKey As Integer

        ' The key must already exist; callers create it first with CreateNewKey.
        lRetVal = RegOpenKeyEx(lSection, sKeyName, 0&, 0&, lhKey)
        lRetVal = SetValueEx(lhKey, sValueName, lValueType, vValueSetting)

        Call RegCloseKey(lhKey)

    End Sub
    ' Return values
    Public Const NO_ERROR = 0
    ''' <summary>
    ''' ERROR_NONE and NO_ERROR are both 0, the API's success code.
    ''' </summary>
    Public Const ERROR_NONE = 0
    Public Const REG_SZ = 1
    Public Const KEY_ALL_ACCESS = &H3F
    Public Const REG_OPTION_NON_VOLATILE = 0
    Public Const REG_DWORD = 4

    ' Values for Windows CE
    Public Const HKEY_CURRENT_USER = &H80000001
    ''' <summary>
    ''' Predefined root handles, the same values as on desktop Windows.
    ''' </summary>
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    ' Windows CE doesn't support full DECLARE statements in code modules.
    ' Supported syntax is:
    ' Declare Function/Sub Name Lib "Module" [Alias Yourname] (arglist) [As Type]
    '
    ' And of course, argument lists generally suffer the biggest change, since
    ' CE only supports Integers and Strings (and user defined types with Integers
    ' and Strings only - no nested UDTs, no arrays).  Also there are no ByVal strings,
    ' all strings are ByRef.
    '
    ' The following Declare statements are Windows Registry API Declarations:
    Public Declare Function RegOpenKeyEx Lib _
     "Coredll" Alias "RegOpenKeyExW" (ByVal hkey As Integer, _
                   <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpSubKey As String, _
                   ByVal ulOptions As Integer, _
                   ByVal samDesired As Integer, _
                   ByRef phkResult As Integer) As Integer

    Public Declare Function RegCreateKeyEx Lib _
     "Coredll" Alias "RegCreateKeyExW" ( _
                    ByVal hkey As Integer, _
                    <MarshalAs(UnmanagedType.VBByRefStr)> _
     ByRef lpSubKey As String, _
     ByVal Reserved As Integer, _
     ByVal lpClass As Integer, _
     ByVal dwOptions As Integer, _
     ByVal samDesired As Integer, _
     ByVal lpSecurityAttributes As Integer, _
     ByRef phkResult As Integer, _
     ByVal lpdwDisposition As Integer) As Integer

    Public Declare Function RegDeleteKey Lib _
     "Coredll" Alias "RegDeleteKeyW" ( _
                        ByVal hkey As Integer, _
                        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpSubKey As String) As Integer

    Public Declare Function RegSetValueExString Lib _
     "Coredll" Alias "RegSetValueExW" ( _
                            ByVal hkey As Integer, _
                            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValueName As String, _
                            ByVal Reserved As Integer, _
                            ByVal dwType As Integer, _
                            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValue As String, _
                            ByVal cbData As Integer) As Integer

    Public Declare Function RegSetValueExInt32 Lib _
     "Coredll" Alias "RegSetValueExW" ( _
                            ByVal hkey As Integer, _
                            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValueName As String, _
                            ByVal Reserved As Integer, _
                            ByVal dwType As Integer, _
                            ByRef lpValue As Integer, _
                            ByVal cbData As Integer) As Integer

    ''' <summary>
    ''' lpData is ByVal Integer so 0 can be passed as a null pointer for the size-only query.
    ''' </summary>
    Public Declare Function RegQueryValueEx Lib _
     "Coredll" Alias "RegQueryValueExW" ( _
                                      ByVal hkey As Integer, _
                                      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValueName As String, _
                                      ByVal lpReserved As Integer, _
                                      ByRef lpType As Integer, _
                                      ByVal lpData As Integer, _
                                      ByRef lpcbData As Integer) As Integer

    Public Declare Function RegQueryValueExString Lib _
     "Coredll" Alias "RegQueryValueExW" ( _
                                ByVal hkey As Integer, _
                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValueName As String, _
                                ByVal lpReserved As Integer, _
                                ByRef lpType As Integer, _
                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpData As String, _
                                ByRef lpcbData As Integer) As Integer

    Public Declare Function RegQueryValueExInt32 Lib _
        "Coredll" Alias "RegQueryValueExW" ( _
                                ByVal hkey As Integer, _
                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpValueName As String, _
                                ByVal lpReserved As Integer, _
                                ByRef lpType As Integer, _
                                ByRef lpData As Integer, _
                                ByRef lpcbData As Integer) As Integer

    ''' <summary>
    ''' Every handle from RegOpenKeyEx or RegCreateKeyEx must be closed here; each public routine
    ''' does so before returning.
    ''' </summary>
    Public Declare Function RegCloseKey Lib "Coredll" (ByVal hkey As Integer) As Integer
End Module
