' Reads and writes string settings under HKEY_LOCAL_MACHINE at LOCAL_MACHINE_PATH plus an
' application and section key, using the .NET Microsoft.Win32 registry classes. ReadFromRegistry
' falls back to a caller-supplied default, and WriteToRegistry creates the key path as needed. The
' module also exposes the Win32 root-key handle values and declares the ANSI advapi32 registry
' functions.
Option Explicit On 

Module modRegistry

    ' Root keys

    Public Const HKEY_CLASSES_ROOT = &H80000000
    ''' <summary>
    ''' These are the predefined Win32 root-key handle values; with the top bit set, each hex
    ''' literal is a negative Integer.
    ''' </summary>
    Public Const HKEY_CURRENT_CONFIG = &H80000005
    Public Const HKEY_CURRENT_USER = &H80000001
    Public Const HKEY_DYN_DATA = &H80000006
    Public Const HKEY_LOCAL_MACHINE = &H80000002
    Public Const HKEY_PERFORMANCE_DATA = &H80000004
    Public Const HKEY_USERS = &H80000003

    ''' <summary>
    ''' The Alias names bind to the ANSI entry points, so strings are marshalled as single-byte
    ''' characters, and key handles travel as 32-bit Integers.
    ''' </summary>
    Private Declare Function RegCreateKey Lib "advapi32.dll" Alias "RegCreateKeyA" (ByVal lKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Private Declare Function RegDeleteKey Lib "advapi32.dll" Alias "RegDeleteKeyA" (ByVal lKey As Integer, ByVal lpSubKey As String) As Integer
    Private Declare Function RegOpenKey Lib "advapi32.dll" Alias "RegOpenKeyA" (ByVal lKey As Integer, ByVal lpSubKey As String, ByRef phkResult As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal lKey As Integer) As Integer
    Private Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal lKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpData As Object, ByVal cbData As Integer) As Integer
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal lKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Object, ByRef lpcbData As Integer) As Integer
    Private Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal lKey As Integer, ByVal lpValueName As String) As Integer
    Private Declare Function RegEnumKeyEx Lib "advapi32.dll" Alias "RegEnumKeyExA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As String, ByRef lpcbName As Integer, ByVal lpReserved As Integer, ByVal lpClass As String, ByRef lpcbClass As Integer, ByRef lpftLastWriteTime As Object) As Integer
    Private Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Object, ByRef lpcbData As Integer) As Integer

    ' Data types

    Private Const REG_BINARY As Short = 3  'Free form binary
    ''' <summary>
    ''' These codes match the Win32 REG_* value type numbers.
    ''' </summary>
    Private Const REG_DWORD As Short = 4  '32-bit number
    Private Const REG_SZ As Short = 1  'Null terminated string
    Private Const REG_MULTI_SZ As Short = 7

    ' Various specific error value returns

    Private Const ERROR_NO_MORE_ITEMS As Short = 259

    ' Buffer size

    Private Const BUFFER_SIZE = 255

    ' Reg key ROOTS
    Public Const LOCAL_MACHINE_PATH As String = "Software\Ixdalin\"
    ''' <summary>
    ''' Both roots end in a backslash, so the next key name is appended directly without a
    ''' separator.
    ''' </summary>
    Public Const CURRENT_USER_PATH As String = "Software\Ixdalin\RPS\"

    ''' <summary>
    ''' Reads sKey of HKEY_LOCAL_MACHINE\LOCAL_MACHINE_PATH\sAppName\sSection; a missing key or value
    ''' gives sDefault.
    ''' </summary>
    Public Function ReadFromRegistry(ByVal sAppName As String, ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        ' For sAppName "App" and sSection "Main", the opened key is LOCAL_MACHINE_PATH &
        ' "App\Main".
        Dim oKey As Microsoft.Win32.RegistryKey

        ' The default is set first, so a missing key returns sDefault without another branch.
        ReadFromRegistry = sDefault
        ' OpenSubKey opens the key read-only and returns Nothing when any part of the path is
        ' absent.
        oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(LOCAL_MACHINE_PATH & sAppName & "\" & sSection)
        If Not oKey Is Nothing Then
            ' GetValue yields sDefault when the value is absent, and CStr turns a DWORD such as 5
            ' into "5".
            ReadFromRegistry = CStr(oKey.GetValue(sKey, sDefault))
            oKey.Close()
        End If
    End Function

    Public Sub WriteToRegistry(ByVal sAppName As String, ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        Dim oKey As Microsoft.Win32.RegistryKey

        ' CreateSubKey creates any missing keys along the path or opens the existing one for
        ' writing, and it throws when write access is denied.
        oKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LOCAL_MACHINE_PATH & sAppName & "\" & sSection)
        ' A String argument is stored as REG_SZ, replacing any existing value of that name
        ' whatever its type.
        oKey.SetValue(sKey, sValue)
        oKey.Close()
    End Sub

End Module
