Imports System.Runtime.InteropServices
Imports System.Text

Namespace WinAPI
    ''' <summary>
    ''' user32.dll as PopUpForm, WIZ_Activation, TS_DockedForm and the setup dialogs call it.
    ''' </summary>
    Public NotInheritable Class User32
        ''' <summary>
        ''' Flags lets values be combined with Or, e.g. IgnoreMove Or DoNotActivate gives &amp;H12;
        ''' these are the Win32 SWP_NOMOVE, SWP_NOACTIVATE and SWP_SHOWWINDOW bits.
        ''' </summary>
        <Flags()> _
        Public Enum SetWindowPosFlags As Integer
            IgnoreMove = &H2
            DoNotActivate = &H10
            ShowWindow = &H40
        End Enum

        ''' <summary>
        ''' Win32 SW_HIDE, SW_SHOW and SW_SHOWNA; ShowNA shows the window without activating it.
        ''' </summary>
        Public Enum ShowWindowCommands As Integer
            Hide = 0
            Show = 5
            ShowNA = 8
        End Enum

        ''' <summary>
        ''' Window handles are taken as Integer here, unlike the IntPtr of the next two
        ''' declarations, so callers convert a handle before the call.
        ''' </summary>
        Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As SetWindowPosFlags) As Boolean
        Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
        Public Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As ShowWindowCommands) As Boolean
    End Class

    ''' <summary>
    ''' kernel32.dll as Misc and ThreadTracker call it.
    ''' </summary>
    Public NotInheritable Class Kernel32
        ''' <summary>
        ''' Wow64Process becomes True for a 32-bit process on 64-bit Windows; a False return means
        ''' the call itself failed.
        ''' </summary>
        Public Declare Function IsWow64Process Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByRef Wow64Process As Boolean) As Boolean
        Public Declare Function GetCurrentProcess Lib "kernel32.dll" () As IntPtr
        Public Declare Function GetModuleHandle Lib "kernel32.dll" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As IntPtr
        ''' <summary>
        ''' GetProcAddress returns IntPtr.Zero when the module lacks the named export, so a function
        ''' can be checked for before it is called.
        ''' </summary>
        Public Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
        ''' <summary>
        ''' A native thread ID, not the managed thread ID.
        ''' </summary>
        Public Declare Function GetCurrentThreadId Lib "kernel32.dll" () As Integer
    End Class

    ''' <summary>
    ''' advapi32.dll registry functions with the WOW64 view flags, as Misc.Registry calls them.
    ''' </summary>
    Public NotInheritable Class Advapi32
        ''' <summary>
        ''' Value type passed as dwType to RegSetValueEx for a string value.
        ''' </summary>
        Public Const REG_SZ As Integer = 1

        ''' <summary>
        ''' Or-ed with access rights into samDesired to choose the 64-bit or 32-bit registry view
        ''' whatever the bitness of the process.
        ''' </summary>
        Public Enum RegSAM As Integer
            WOW64_64Key = &H100
            WOW64_32Key = &H200
        End Enum

        ''' <summary>
        ''' Sequential layout matches the native struct; nLength has to hold the structure size
        ''' before the call.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure SECURITY_ATTRIBUTES
            Public nLength As Integer
            Public lpSecurityDescriptor As IntPtr
            Public bInheritHandle As Integer
        End Structure

        ''' <summary>
        ''' The registry functions return 0 on success and a Win32 error code otherwise, without
        ''' throwing; each key opened or created here must be closed with RegCloseKey.
        ''' </summary>
        Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As UIntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
        Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
        ''' <summary>
        ''' lpcbData goes in as the buffer size in bytes and comes back as the bytes written, so the
        ''' StringBuilder capacity must cover it.
        ''' </summary>
        Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As UInt32, ByVal lpData As StringBuilder, ByRef lpcbData As UInt32) As Integer
        ''' <summary>
        ''' Enumeration runs with dwIndex 0, 1, 2 and so on until the call returns
        ''' ERROR_NO_MORE_ITEMS (259).
        ''' </summary>
        Public Declare Function RegEnumKeyEx Lib "advapi32.dll" Alias "RegEnumKeyExA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpName As StringBuilder, ByRef lpcName As UInt32, ByVal lpReserved As IntPtr, ByVal lpClass As IntPtr, ByVal lpcClass As IntPtr, ByVal lpftLastWriteTime As IntPtr) As Integer
        Public Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As StringBuilder, ByRef lpcValueName As UInt32, ByVal lpReserved As IntPtr, ByVal lpType As IntPtr, ByVal lpData As IntPtr, ByVal lpcbData As IntPtr) As Integer
        Public Declare Function RegDeleteValue Lib "advapi32.dll" Alias "RegDeleteValueA" (ByVal hKey As Integer, ByVal lpValueName As String) As Integer
        ''' <summary>
        ''' lpdwDisposition receives 1 for a newly created key and 2 for an existing key that was
        ''' opened.
        ''' </summary>
        Public Declare Function RegCreateKeyEx Lib "advapi32.dll" Alias "RegCreateKeyExA" (ByVal hKey As UIntPtr, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
        ''' <summary>
        ''' cbData counts bytes including the terminating null; with this ANSI alias a 5-character
        ''' string needs 6.
        ''' </summary>
        Public Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByVal lpData As String, ByVal cbData As Integer) As Integer
    End Class

    ''' <summary>
    ''' dnsapi.dll SRV lookup as Dns.GetSrvRecords calls it.
    ''' </summary>
    Public NotInheritable Class DnsApi
        Public Enum QueryTypes As Short
            ''' <summary>
            ''' DNS record type 33, SRV.
            ''' </summary>
            DNS_TYPE_SRV = &H21
        End Enum

        Public Enum QueryOptions As Integer
            ''' <summary>
            ''' Sends the query to the server instead of answering from the resolver cache.
            ''' </summary>
            DNS_QUERY_BYPASS_CACHE = &H8
        End Enum

        ''' <summary>
        ''' Mirrors the DNS_RECORD header followed by the SRV data; records chain through pNext, and
        ''' pNameTarget points to a Unicode host name.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure SRVRecord
            Public pNext As IntPtr
            Public pName As IntPtr
            Public wType As Short
            Public wDataLength As Short
            Public flags As Integer
            Public dwTtl As Integer
            Public dwReserved As Integer
            Public pNameTarget As IntPtr
            Public wPriority As Short
            Public wWeight As Short
            Public wPort As Short
            Public Pad As Short
        End Structure

        ''' <summary>
        ''' Returns 0 on success; the list received in ppQueryResultsSet has to be released with
        ''' DnsRecordListFree.
        ''' </summary>
        Public Declare Unicode Function DnsQuery Lib "dnsapi.dll" Alias "DnsQuery_W" (ByVal lpstrName As String, ByVal wType As QueryTypes, ByVal Options As QueryOptions, ByVal pExtra As Integer, ByRef ppQueryResultsSet As IntPtr, ByVal pReserved As Integer) As Integer
        ''' <summary>
        ''' FreeType 1 frees the whole record list.
        ''' </summary>
        Public Declare Sub DnsRecordListFree Lib "dnsapi.dll" (ByVal pRecordList As IntPtr, ByVal FreeType As Integer)
    End Class
End Namespace
