Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security.Principal
Imports SyteTra.Log

Namespace Setup
''' <summary>
''' Shared helpers that tell whether the current process has admin rights under UAC and start
''' programs elevated.
''' </summary>
Public Class UacHelper

#Region "Windows API Stuff"

#Region "Token Information ENUM"

    ''' <summary>
    ''' Members must keep the native TOKEN_INFORMATION_CLASS numbering starting at 1, because the
    ''' value goes unchanged to GetTokenInformation. TokenElevationType is 18, so do not reorder or
    ''' insert members.
    ''' </summary>
    Public Enum TOKEN_INFORMATION_CLASS
        TokenUser = 1
        TokenGroups
        TokenPrivileges
        TokenOwner
        TokenPrimaryGroup
        TokenDefaultDacl
        TokenSource
        TokenType
        TokenImpersonationLevel
        TokenStatistics
        TokenRestrictedSids
        TokenSessionId
        TokenGroupsAndPrivileges
        TokenSessionReference
        TokenSandBoxInert
        TokenAuditPolicy
        TokenOrigin
        TokenElevationType
        TokenLinkedToken
        TokenElevation
        TokenHasRestrictions
        TokenAccessInformation
        TokenVirtualizationAllowed
        TokenVirtualizationEnabled
        TokenIntegrityLevel
        TokenUIAccess
        TokenMandatoryPolicy
        TokenLogonSid
        MaxTokenInfoClass
    End Enum

#End Region

#Region "Token Elevation Type ENUM"

    ''' <summary>
    ''' Default=1, Full=2, Limited=3, matching the native values read from the token.
    ''' </summary>
    Public Enum TOKEN_ELEVATION_TYPE
        TokenElevationTypeDefault = 1
        TokenElevationTypeFull
        TokenElevationTypeLimited
    End Enum

#End Region

#Region "Windows API Calls"

    ''' <summary>
    ''' Api call to get the token for specific process
    ''' </summary>
    ''' <param name="ProcessHandle">The handle to the proces for which you want the token</param>
    ''' <param name="DesiredAccess">Read or Write</param>
    ''' <param name="TokenHandle">The output of the Token</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("advapi32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Int32, ByRef TokenHandle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Api call to get the token information
    ''' </summary>
    ''' <param name="TokenHandle"></param>
    ''' <param name="TokenInformationClass"></param>
    ''' <param name="TokenInformation"></param>
    ''' <param name="TokenInformationLength"></param>
    ''' <param name="ReturnLength"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DllImport("advapi32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function GetTokenInformation(ByVal TokenHandle As IntPtr, ByVal TokenInformationClass As TOKEN_INFORMATION_CLASS, ByVal TokenInformation As IntPtr, ByVal TokenInformationLength As UInt32, ByRef ReturnLength As UInt32) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

#End Region

#End Region

    Private Const uacRegistryKey As String = "Software\\Microsoft\\Windows\\CurrentVersion\\Policies\\System"
    Private Const uacRegistryValue As String = "EnableLUA"

    ' Log file of elevated process
    Private Shared elevatedProcessLogFile As String = Nothing

    Private Shared STANDARD_RIGHTS_READ As UInt32 = &H20000
    Private Shared TOKEN_QUERY As UInt32 = &H8
    ''' <summary>
    ''' 0x20000 Or 0x8 = 0x20008, which is standard read access plus query rights.
    ''' </summary>
    Private Shared TOKEN_READ As UInt32 = (STANDARD_RIGHTS_READ Or TOKEN_QUERY)

    ''' <summary>
    ''' Returns True if UAC is enabled; False otherwise.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IsUacEnabled() As Boolean
        Get
            Using uacKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(uacRegistryKey, False)
            ' EnableLUA is read back as a boxed Integer, so Equals(1) is True only for exactly 1.
            ' A missing key or value throws here, and IsProcessElevated turns that into False.
            Return uacKey.GetValue(uacRegistryValue).Equals(1)
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Returns True if the process runs with elevated (admin) rights; False otherwise.
    ''' See the TOKEN_ELEVATION-structure:
    ''' http://msdn.microsoft.com/en-us/library/windows/desktop/bb530717(v=vs.85).aspx
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IsProcessElevated() As Boolean
        Get
            Dim fIsElevated As Boolean = False
            Dim hToken As IntPtr

            'Don't be too smart... We have to check the process 
            'elevation only on Windows >= 6.0 that is >= Vista.
            Try
                ' Before Windows 6.0 the property returns True at once, skipping
                ' StartElevatedProcessLog below.
                If Environment.OSVersion.Platform <> PlatformID.Win32NT OrElse Environment.OSVersion.Version.Major < 6 Then
                    ' No UAC on Windows 2000 and XP
                    Return True
                End If

                ' UAC is enabled in OS ?
                If IsUacEnabled Then
                    ' Open the token of the current process
                    If Not OpenProcessToken(Process.GetCurrentProcess().Handle, CInt(TOKEN_READ), hToken) Then
                        Throw New ApplicationException("Could not get process token.  Win32 Error Code: " & Marshal.GetLastWin32Error().ToString())
                    End If

                    ' Determine whether the process was started elevated
                    ' (TokenElevationTypeFull) or the User Account Control (UAC)
                    ' filtering is not used (TokenElevationTypeDefault).

                    Dim elevationType As TOKEN_ELEVATION_TYPE = TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault
                    ' Four bytes, the size of one Int32, which holds the single
                    ' TOKEN_ELEVATION_TYPE value the native call writes.
                    Dim elevationTypeSize As Integer = Marshal.SizeOf(CType(elevationType, Integer))
                    Dim dwReturnLength As UInt32 = 0

                    ' Allocate a new elevation type object on the heap.
                    Dim pElevationType As IntPtr = Marshal.AllocHGlobal(elevationTypeSize)
                    Try

                    ' Call GetTokenInformation using TokenElevationType information class
                    Dim fSuccess As Boolean = GetTokenInformation( _
                        hToken, _
                        TOKEN_INFORMATION_CLASS.TokenElevationType, _
                        pElevationType, _
                        CUInt(elevationTypeSize), _
                        dwReturnLength)

                    If fSuccess Then
                        ' Marshal the TOKEN_ELEVATION_TYPE enum from native to .NET
                        elevationType = CType(Marshal.ReadInt32(pElevationType), TOKEN_ELEVATION_TYPE)

                        ' A Limited token leaves fIsElevated False.
                        If elevationType = TOKEN_ELEVATION_TYPE.TokenElevationTypeFull Then
                            ' The user is running Windows Vista or later (UAC enabled) and
                            ' "Run as administrator" was used to start the process.
                            fIsElevated = True
                        End If

                        ' No UAC filtering is used for the token,
                        ' so check if the user is an administrator.

                        If elevationType = TOKEN_ELEVATION_TYPE.TokenElevationTypeDefault Then
                            Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
                            If principal.IsInRole(WindowsBuiltInRole.Administrator) Then
                                fIsElevated = True
                            End If
                        End If
                    Else
                        ' Thrown into the Catch below, which turns it into False.
                        Throw New ApplicationException("Unable to determine the current elevation.")
                    End If
                    Finally
                        Marshal.FreeHGlobal(pElevationType)
                    End Try
                Else
                    ' UAC is not enabled. Check if user is Builtin administrator
                    Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
                    Dim principal As New WindowsPrincipal(identity)
                    fIsElevated = principal.IsInRole(WindowsBuiltInRole.Administrator)
                End If
            Catch ex As Exception
                ' Any failure counts as not elevated, so callers cannot tell an error from a
                ' standard user.
                Trace.TraceError("UacHelper::IsProcessElevated | {0}", ex.Message)
                fIsElevated = False
            Finally
                If hToken <> IntPtr.Zero Then
                    CloseHandle(hToken)
                End If
            End Try

            If fIsElevated Then
                ' A new elevated-process log is started each time the property is read and returns
                ' True.
                StartElevatedProcessLog()
            End If

            Return fIsElevated
        End Get
    End Property

    ''' <summary>
    ''' Starts the application 'executable' with optional command line arguments 'arguments'.
    ''' The process is started as new process with elevated (admin) rights.
    ''' 
    ''' We wait for the process to exit.
    ''' </summary>
    ''' <param name="executeable">Full path to the application to start.</param>
    ''' <param name="arguments">Optional parameter. Command line arguments passed to the application</param>
    ''' <remarks></remarks>
    Public Shared Sub StartElevatedProcess(ByVal executeable As String, ByVal arguments As String)
        Using proc As Process = New Process
        proc.StartInfo.FileName = executeable
        ' The runas verb needs shell execution, which is the .NET Framework default for
        ' UseShellExecute.
        proc.StartInfo.Verb = "runas"
        If Not String.IsNullOrEmpty(arguments) Then
            ' The whole argument string is wrapped in quotes and arrives as one argument: a b
            ' becomes "a b".
            proc.StartInfo.Arguments = String.Format("""{0}""", arguments)
        End If
        Try
            proc.Start()
        Catch ex As Exception
            Trace.TraceError("UacHelper::StartElevatedProcess | {0}", ex.Message)
            ' Start throws when the elevation prompt is declined. The error is logged and the
            ' method returns without waiting.
            Return
        End Try

        ' Blocks the caller until the elevated program exits.
        proc.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Starts the process log for the elevated (admin) process
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub StartElevatedProcessLog()
        ' Same per-assembly folder under CommonApplicationData as the installer log.
        Dim logDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & String.Format("\EldeTia\{0}\log\", Assembly.GetExecutingAssembly.GetName.Name)
        Dim logTrace As New LogTraceListener(logDir)
        elevatedProcessLogFile = logTrace.LogFile.FullName
    End Sub

End Class
End Namespace
