Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Shared registry helpers for the current-user, local-machine and classes-root hives. The first
''' region uses the managed RegistryKey API. The rest calls Advapi32 directly so that a 32-bit or
''' 64-bit view can be chosen explicitly. Because this class is itself named Registry, every use of
''' the framework class is written as Microsoft.Win32.Registry to avoid resolving to this type.
''' </summary>
Public Class Registry
    ''' <summary>
    ''' Initial capacity of the name buffers used when enumerating subkey and value names.
    ''' </summary>
    Private Const MAX_KEY_LENGTH = 255
#If Not TMCONSOLE Then
    ''' <summary>
    ''' GetKey, SetKey, GetLocalKey and SetLocalKey prepend this prefix to their folder argument.
    ''' The trailing backslash lets a plain folder name be appended directly. A compile-time symbol
    ''' selects which of the two prefixes is built in. Because the field is public, shared and
    ''' writable, changing it affects every later call.
    ''' </summary>
    Public Shared Base_KeyName As String = "Software\Eldetia GmbH\"
#Else
    Public Shared Base_KeyName As String = "Software\Eldetia GmbH\TMConsole\"
#End If
    ''' <summary>
    ''' Predefined root handles passed unchanged as the hive argument of the Advapi32 calls.
    ''' ConvertHiveFromEnum reaches only these two.
    ''' </summary>
    Private Shared HKEY_LOCAL_MACHINE As UIntPtr = New UIntPtr(&H80000002UI)
    Private Shared HKEY_CURRENT_USER As UIntPtr = New UIntPtr(&H80000001UI)
    ''' <summary>
    ''' Chooses the WOW64 view flag that the public Advapi32 wrappers OR into the access mask.
    ''' Registry32 is the default in every wrapper.
    ''' </summary>
    Public Enum View
        Registry32 = 0
        Registry64 = -1
    End Enum
#Region "High Level RegKey Functions"
    ''' <summary>
    ''' Gets a Registry Value from a folder with default value (read from CurrentUser)
    ''' </summary>
    ''' <param name="AddFolderName">String that is appended to Base_KeyName</param>
    ''' <param name="Name">Name of Key </param>
    ''' <param name="DefaultValue">Defaultvalue if Nothing found</param>
    ''' <returns>value from registry</returns>
    ''' <remarks></remarks>
    Public Shared Function GetKey(ByVal AddFolderName As String, ByVal Name As String, ByVal DefaultValue As Object, Optional ByVal BaseKeyName As String = "") As Object
        ' An empty BaseKeyName falls back to the shared prefix; a non-empty one replaces it
        ' completely. For example, GetKey("Settings", "Port", 80) opens Base_KeyName & "Settings"
        ' read-only and returns 80 if either the key or the value is missing.
        If BaseKeyName = "" Then BaseKeyName = Base_KeyName
        ' OpenSubKey returns Nothing for a missing key rather than throwing. Using releases the
        ' handle after either Return.
        Using rk As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(BaseKeyName & AddFolderName)
            If Not rk Is Nothing Then
                ' GetValue returns DefaultValue when the value name is absent. Otherwise it
                ' returns the stored data as an Object (Integer for a DWORD, String for a string
                ' value), so callers must convert it themselves.
                Return rk.GetValue(Name, DefaultValue)
            Else
                Return DefaultValue
            End If
        End Using
    End Function
    ''' <summary>
    ''' Sets a Registry Key to the specified value
    ''' </summary>
    ''' <param name="AddFolderName">String that is appended to Base_KeyName</param>
    ''' <param name="Name">Name of Key</param>
    ''' <param name="Value">Value of key</param>
    ''' <remarks></remarks>
    Public Shared Sub SetKey(ByVal AddFolderName As String, ByVal Name As String, ByVal Value As Object, Optional ByVal BaseKeyName As String = "")
        ' Failures are logged rather than thrown, so a caller cannot tell whether the value was
        ' written.
        Dim rk As RegistryKey = Nothing
        If BaseKeyName = "" Then BaseKeyName = Base_KeyName
        Try
            ' The key is opened writable first. Only when it does not exist is it created and then
            ' reopened.
            rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(BaseKeyName & AddFolderName, True)
            If Not rk Is Nothing Then
                rk.SetValue(Name, Value)
            Else
                ' CreateSubKey also creates any missing parent keys. Its handle is closed at once
                ' so that rk is the only open handle left for the Finally block to release.
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(BaseKeyName & AddFolderName, RegistryKeyPermissionCheck.ReadWriteSubTree).Close()
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(BaseKeyName & AddFolderName, True)
                ' SetValue without a value kind infers the registry type from the .NET type of
                ' Value.
                rk.SetValue(Name, Value)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in Reg Key-Setting", AddFolderName & " " & Name, ex)
        Finally
            ' Runs on both the success and the logged-failure paths, so the writable handle is
            ' never left open.
            If Not rk Is Nothing Then rk.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Searches key in LOCALMACHINE registry
    ''' </summary>
    ''' <param name="AddFolderName">String that is appended to Base_KeyName</param>
    ''' <param name="Name">Name of Key </param>
    ''' <param name="DefaultValue">Defaultvalue if Nothing found</param>
    ''' <returns>value from registry</returns>
    ''' <remarks></remarks>
    Public Shared Function GetLocalKey(ByVal AddFolderName As String, ByVal Name As String, ByVal DefaultValue As Object) As Object
        ' Same lookup as GetKey, but under the local-machine hive, always with Base_KeyName and no
        ' override parameter.
        Using rk As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & AddFolderName)
            If Not rk Is Nothing Then
                Return rk.GetValue(Name, DefaultValue)
            Else
                Return DefaultValue
            End If
        End Using
    End Function
    ''' <summary>
    ''' Sets a Registry Key to the specified value
    ''' </summary>
    ''' <param name="AddFolderName">String that is appended to Base_KeyName</param>
    ''' <param name="Name">Name of Key</param>
    ''' <param name="Value">Value of key</param>
    ''' <remarks></remarks>
    Public Shared Sub SetLocalKey(ByVal AddFolderName As String, ByVal Name As String, ByVal Value As Object)
        Dim rk As RegistryKey = Nothing
        Try
            ' Writing under the local-machine hive usually needs elevated rights. An access-denied
            ' failure ends in the Catch below and is only logged.
            rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & AddFolderName, True)
            If Not rk Is Nothing Then
                rk.SetValue(Name, Value)
            Else
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Base_KeyName & AddFolderName, RegistryKeyPermissionCheck.ReadWriteSubTree).Close()
                rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Base_KeyName & AddFolderName, True)
                rk.SetValue(Name, Value)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in Reg Key-Setting ", AddFolderName & " " & Name, ex)
        Finally
            If Not rk Is Nothing Then rk.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Kreiert den Class Root Command für eine neue Url Klasse
    ''' </summary>
    ''' <param name="ClassName">Name der Registry Klasse unter HKEY_CLASSES_ROOT</param>
    ''' <param name="Command">Command: "myapp.exe" "%1"</param>
    ''' <returns>Exception wann fehlgeschlagen, Nothing wenn ok</returns>
    ''' <remarks></remarks>
    Public Shared Function SetClassRootOpenCommand(ClassName As String, Command As String) As Exception
        Try
            ' The merged classes-root view is checked first. When the open command already equals
            ' Command, nothing is written, so repeated calls are cheap. A missing key yields the
            ' "" default, which differs from any non-empty Command and so triggers the writes. The
            ' empty value name addresses the key's default value.
            If GetClassesRootKey(ClassName & "\shell\open\command", "", "") <> Command Then
                'Kreiert einen benutzerspezifische Klasse in HKEY_CURRENT_USER
                'Der HKEY_CLASSES_ROOT ist ummer die Summe aus HKEY_LOCAL_MACHINE & HKEY_CURRENT_USER
                'Da wir keine Admin-Rechte für HKEY_LOCAL_MACHINE habe,
                'probieren wirs doch so einfach :-)
                Call SetUserClassesKey(ClassName, "EditFlags", New Byte() {2, 0, 0, 0}, RegistryValueKind.Binary)
                Call SetUserClassesKey(ClassName, "URL Protocol", "", RegistryValueKind.String)
                Call SetUserClassesKey(ClassName & "\shell\open", "EditFlags", New Byte() {2, 0, 0, 0}, RegistryValueKind.Binary)
                ' The command string is written last, after the protocol marker and flags on the
                ' class key and its shell\open subkey.
                Call SetUserClassesKey(ClassName & "\shell\open\command", "", Command, RegistryValueKind.String)
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
            ' The exception is returned rather than rethrown. Nothing means the command was either
            ' already present or written successfully.
            Return ex
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' CreateSubKey opens the key if it exists and creates it, with any parents, if not. Exceptions
    ''' are not caught here; they reach SetClassRootOpenCommand's Catch, so values written before
    ''' the failing step remain in place.
    ''' </summary>
    Private Shared Sub SetUserClassesKey(ByVal FolderName As String, ByVal Name As String, ByVal Value As Object, ByVal ValueKind As RegistryValueKind)
        Using rk As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Classes\" & FolderName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            rk.SetValue(Name, Value, ValueKind)
        End Using
    End Sub
    ''' <summary>
    ''' Sets a Registry Key to the specified value under classesroot
    ''' </summary>
    ''' <param name="FolderName">String that is appended to keysubkey CLASSES_ROOT</param>
    ''' <param name="Name">Name of Key</param>
    ''' <param name="Value">Value of key</param>
    ''' <remarks></remarks>
    Public Shared Sub SetClassesRootKey(ByVal FolderName As String, ByVal Name As String, ByVal Value As Object, ByVal ValueKind As RegistryValueKind)
        ' This open sits outside the Try, so an exception it raises goes to the caller instead of
        ' the log. Calls inside the Try are logged and swallowed.
        Dim rk As RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(FolderName, True)
        Try
            If Not rk Is Nothing Then
                rk.SetValue(Name, Value, ValueKind)
            Else
                Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(FolderName, RegistryKeyPermissionCheck.ReadWriteSubTree).Close()
                rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(FolderName, True)
                rk.SetValue(Name, Value, ValueKind)
            End If
        Catch ex As Exception
            Logging.TraceError("Error in Reg SetClassRootKey ", FolderName & " " & Name, ex)
        Finally
            If Not rk Is Nothing Then rk.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Read-only lookup in the merged classes-root view. A missing key or value returns
    ''' DefaultValue, and an empty Name reads the key's default value.
    ''' </summary>
    Public Shared Function GetClassesRootKey(ByVal FolderName As String, ByVal Name As String, ByVal DefaultValue As Object) As Object
        Using rk As RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(FolderName)
            If Not rk Is Nothing Then
                Return rk.GetValue(Name, DefaultValue)
            Else
                Return DefaultValue
            End If
        End Using
    End Function
#End Region

    ''' <summary>
    ''' Neue am meisten vertrauensvolle 64bit Mode Detection Methode
    ''' </summary>
    Public Shared Function Is64BitOperatingSystem() As Boolean
        Dim isWow64 As Boolean
        ' A pointer size of 8 means the process itself is 64-bit, so the answer is True at once.
        ' Otherwise AndAlso first confirms that IsWow64Process exists and only then calls it. The
        ' result is True only when the call succeeds and reports WOW64; a 32-bit process on a
        ' 32-bit system yields False.
        Return If(IntPtr.Size = 8, True, DoesWin32MethodExist("kernel32.dll", "IsWow64Process") AndAlso WinAPI.Kernel32.IsWow64Process(WinAPI.Kernel32.GetCurrentProcess, isWow64) AndAlso isWow64) ''Die schnellste Antwort, falls unsere Anwendung schon in 64bit läuft
        ''Diese Methode gibt uns keinen Aufschluss, ob unsere 32bit Anewndung auf einem 64bit System im WOW (Windows on Windows) läuft
    End Function
    ''' <summary>
    ''' GetModuleHandle looks only at modules already loaded in the process and does not load one. A
    ''' zero handle, or a zero procedure address, means the export is unavailable.
    ''' </summary>
    Private Shared Function DoesWin32MethodExist(ByVal moduleName As String, ByVal methodName As String) As Boolean
        Dim moduleHandle As System.IntPtr = WinAPI.Kernel32.GetModuleHandle(moduleName)
        If moduleHandle = IntPtr.Zero Then
            Return False
        End If
        Return (WinAPI.Kernel32.GetProcAddress(moduleHandle, methodName) <> IntPtr.Zero)
    End Function
    ''' <summary>
    ''' These values are plain ordinals, not registry handles; ConvertHiveFromEnum translates them.
    ''' </summary>
    Public Enum RegistryHive As Integer
        HKEY_LOCAL_MACHINE = 0
        HKEY_CURRENT_USER = 1
    End Enum
    Public Enum RegPath
        CurrentUser = &H0
        LocalMachine = &H1
    End Enum
    ''' <summary>
    ''' Opens the key with the read access mask ORed with the view flag, then queries the value into
    ''' a 1024-character buffer. Any non-zero status from the open or the query returns Nothing.
    ''' phKey stays 0 when the open fails, so the Finally block closes a handle only if one was
    ''' obtained. The buffer is read as text, so this is meant for string values.
    ''' </summary>
    Private Shared Function GetRegKey(ByVal inHive As UIntPtr, ByVal inKeyName As String, ByVal in32or64key As WinAPI.Advapi32.RegSAM, ByVal inPropertyName As String) As String
        ' Open the desired RegKey
        Dim phKey As Integer = 0
        Try
            Dim hResult As UInteger = WinAPI.Advapi32.RegOpenKeyEx(inHive, inKeyName, 0, &H20019 Or in32or64key, phKey)
            If hResult <> 0 Then Return Nothing

            Dim lpType As UInt32 = 0
            Dim lpData As New Text.StringBuilder(1024)
            Dim lpcbData As UInt32 = 1024
            If WinAPI.Advapi32.RegQueryValueEx(phKey, inPropertyName, 0, lpType, lpData, lpcbData) <> 0 Then Return Nothing

            Return lpData.ToString
        Finally
            If phKey <> 0 Then WinAPI.Advapi32.RegCloseKey(phKey)
        End Try
    End Function


    ''' <summary>
    ''' Enumerates subkeys by index from 0 until RegEnumKeyEx returns a non-zero status, which ends
    ''' the loop. It returns Nothing if the key cannot be opened and an empty array if the key has
    ''' no subkeys. The early Return still passes through the Finally block.
    ''' </summary>
    Private Shared Function GetSubKeyNames(ByVal inHive As UIntPtr, ByVal keyName As String, ByVal in32or64key As WinAPI.Advapi32.RegSAM) As String()
        Dim subKeyNames As New System.Collections.Generic.List(Of String)
        Dim phKey As Integer = 0
        Try
            Dim hResult As UInteger = WinAPI.Advapi32.RegOpenKeyEx(inHive, keyName, 0, &H20019 Or in32or64key, phKey)
            If hResult <> 0 Then Return Nothing

            Dim i As Integer = 0
            Dim lpcName As UInt32 = MAX_KEY_LENGTH
            Dim lpName As New Text.StringBuilder(MAX_KEY_LENGTH)
            Dim result As Integer


            Do
                result = WinAPI.Advapi32.RegEnumKeyEx( _
                    phKey, i, lpName, lpcName, Nothing, Nothing, Nothing, Nothing)

                If result = 0 Then
                    subKeyNames.Add(lpName.ToString())
                    i += 1
                    ' The length argument is in/out: each call overwrites it with the length of
                    ' the returned name, so it must be reset before the next index.
                    lpcName = 255
                End If
            Loop Until result <> 0
        Finally
            If phKey <> 0 Then WinAPI.Advapi32.RegCloseKey(phKey)
        End Try

        Return subKeyNames.ToArray
    End Function

    ''' <summary>
    ''' Same index-driven loop as GetSubKeyNames, but over value names via RegEnumValue. It returns
    ''' Nothing when the key cannot be opened.
    ''' </summary>
    Private Shared Function GetValueNames(ByVal inHive As UIntPtr, ByVal keyName As String, ByVal in32or64key As WinAPI.Advapi32.RegSAM) As String()
        Dim valueNames As New System.Collections.Generic.List(Of String)
        Dim phKey As Integer = 0
        Try
            Dim hResult As UInteger = WinAPI.Advapi32.RegOpenKeyEx(inHive, keyName, 0, &H20019 Or in32or64key, phKey)
            If hResult <> 0 Then Return Nothing

            Dim i As Integer = 0
            Dim lpcName As UInt32 = MAX_KEY_LENGTH
            Dim lpValueName As New Text.StringBuilder(MAX_KEY_LENGTH)
            Dim result As Integer

            Do
                result = WinAPI.Advapi32.RegEnumValue( _
                    phKey, i, lpValueName, lpcName, Nothing, Nothing, Nothing, Nothing)

                If result = 0 Then
                    valueNames.Add(lpValueName.ToString())
                    i += 1
                    ' Resets the in/out buffer length that the previous RegEnumValue call
                    ' overwrote.
                    lpcName = 255
                End If
            Loop Until result <> 0
        Finally
            If phKey <> 0 Then WinAPI.Advapi32.RegCloseKey(phKey)
        End Try

        Return valueNames.ToArray
    End Function

    ''' <summary>
    ''' Opens the key with the write access mask used by SetValue. If the key cannot be opened, it
    ''' returns silently. The status of RegDeleteValue is not reported to the caller.
    ''' </summary>
    Private Shared Sub DeleteValue(ByVal inHive As UIntPtr, ByVal keyName As String, ByVal in32or64key As WinAPI.Advapi32.RegSAM, ByVal propertyName As String)
        Dim phKey As Integer = 0

        Try
            Dim hResult As UInteger = WinAPI.Advapi32.RegOpenKeyEx(inHive, keyName, 0, &H20006 Or in32or64key, phKey)
            If hResult <> 0 Then Return

            WinAPI.Advapi32.RegDeleteValue(phKey, propertyName)
        Finally
            If phKey <> 0 Then WinAPI.Advapi32.RegCloseKey(phKey)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the key for writing. If that fails, RegCreateKeyEx creates it, with hDummy receiving
    ''' the create disposition. When creation also fails, nothing is written. The value is always
    ''' stored as a string (REG_SZ).
    ''' </summary>
    Private Shared Sub SetValue(ByVal inHive As UIntPtr, ByVal keyName As String, ByVal in32or64key As WinAPI.Advapi32.RegSAM, ByVal propertyName As String, ByVal propertyValue As String)
        Dim phKey As Integer = 0
        Dim hResult As UInteger

        Try
            hResult = WinAPI.Advapi32.RegOpenKeyEx(inHive, keyName, 0, &H20006 Or in32or64key, phKey)
            If hResult <> 0 Then
                Dim regSecAttr As New WinAPI.Advapi32.SECURITY_ATTRIBUTES
                Dim hDummy As Integer
                Dim errval As UInteger = WinAPI.Advapi32.RegCreateKeyEx(inHive, keyName, 0, Nothing, 0, &H20006 Or in32or64key, regSecAttr, phKey, hDummy)

                If (errval <> 0) Then Return
            End If

            hResult = WinAPI.Advapi32.RegSetValueEx(phKey, propertyName, 0, WinAPI.Advapi32.REG_SZ, propertyValue, propertyValue.Length)
        Finally
            If phKey <> 0 Then WinAPI.Advapi32.RegCloseKey(phKey)
        End Try
    End Sub


    ''' <summary>
    ''' Maps the ordinal enum to the matching predefined handle. Any other value falls through to
    ''' Nothing, i.e. a zero handle, which the following open call is handed as its hive.
    ''' </summary>
    Private Shared ReadOnly Property ConvertHiveFromEnum(ByVal hive As RegistryHive) As UIntPtr
        Get
            Select Case hive
                Case RegistryHive.HKEY_CURRENT_USER
                    Return HKEY_CURRENT_USER
                Case RegistryHive.HKEY_LOCAL_MACHINE
                    Return HKEY_LOCAL_MACHINE
            End Select
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Translates View into the WOW64 flag, so a 32-bit or 64-bit process can read either view. For
    ''' example, GetRegKey(RegistryHive.HKEY_LOCAL_MACHINE, "SOFTWARE\X", "Path", View.Registry64)
    ''' reads the 64-bit view. Without the argument, the 32-bit view is read. A View value outside
    ''' both cases returns Nothing.
    ''' </summary>
    Public Shared Function GetRegKey(ByVal hive As RegistryHive, ByVal keyName As String, ByVal propertyName As String, Optional view As View = View.Registry32) As String
        Select Case view
            Case view.Registry32
                Return GetRegKey(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_32Key, propertyName)
            Case view.Registry64
                Return GetRegKey(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_64Key, propertyName)
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Same view dispatch as GetRegKey. The result is Nothing for an unopenable key or an unknown
    ''' View, and an empty array for a key without subkeys.
    ''' </summary>
    Public Shared Function GetSubKeyNames(ByVal hive As RegistryHive, ByVal keyName As String, Optional view As View = View.Registry32) As String()
        Select Case view
            Case view.Registry32
                Return GetSubKeyNames(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_32Key)
            Case view.Registry64
                Return GetSubKeyNames(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_64Key)
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' View dispatch for value-name enumeration; the results follow the same pattern as
    ''' GetSubKeyNames.
    ''' </summary>
    Public Shared Function GetValueNames(ByVal hive As RegistryHive, ByVal keyName As String, Optional view As View = View.Registry32) As String()
        Select Case view
            Case view.Registry32
                Return GetValueNames(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_32Key)
            Case view.Registry64
                Return GetValueNames(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_64Key)
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' View dispatch for deletion. An unknown View value does nothing.
    ''' </summary>
    Public Shared Sub DeleteValue(ByVal hive As RegistryHive, ByVal keyName As String, ByVal propertyName As String, Optional view As View = View.Registry32)
        Select Case view
            Case view.Registry32
                DeleteValue(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_32Key, propertyName)
            Case view.Registry64
                DeleteValue(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_64Key, propertyName)
        End Select
    End Sub
    ''' <summary>
    ''' View dispatch for writing a string value; the key is created in the chosen view if it is
    ''' missing. An unknown View value does nothing.
    ''' </summary>
    Public Shared Sub SetValue(ByVal hive As RegistryHive, ByVal keyName As String, ByVal propertyName As String, ByVal propertyValue As String, Optional view As View = View.Registry32)
        Select Case view
            Case view.Registry32
                SetValue(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_32Key, propertyName, propertyValue)
            Case view.Registry64
                SetValue(ConvertHiveFromEnum(hive), keyName, WinAPI.Advapi32.RegSAM.WOW64_64Key, propertyName, propertyValue)
        End Select
    End Sub

End Class
''' <summary>
''' Creates a shell shortcut file through the late-bound WScript.Shell COM object. Member calls on
''' it are resolved at run time, so a misspelt property only fails when executed. That failure, like
''' any COM error, is logged and not rethrown.
''' </summary>
Public Class ShortcutCreator
    ''' <summary>
    ''' Erstellt ein Windows Shortcut
    ''' </summary>
    ''' <param name="ShortcutFileNameName">eg C:\Users\Administrator\Desktop\Shortcut2.lnk</param>
    ''' <param name="TagetPath">\\server\c$\TMConsole\TMConsole.exe</param>
    ''' <param name="Arguments">-latency 15000</param>
    ''' <param name="IconLocation">C:\Users\Administrator\Desktop\TMConsole.ico</param>
    ''' <param name="Description">Eldetia Management Console</param>
    ''' <param name="WorkingDirectory">C:\Users\Administrator\Desktop</param>
    ''' <param name="Hotkey">Strg+Alt+R</param>
    ''' <remarks></remarks>
    Public Shared Sub CreateShortcut(ByVal ShortcutFileNameName As String, TagetPath As String, Arguments As String, IconLocation As String, Description As String, WorkingDirectory As String, Hotkey As String)
        Try
            Dim shortcutItem = CreateObject("WScript.Shell")
            ' CreateShortcut returns a shortcut object in memory. Nothing reaches disk until Save
            ' is called after all properties are set.
            Dim creatingShortcut = shortcutItem.CreateShortcut(ShortcutFileNameName)
            With creatingShortcut
                .TargetPath = TagetPath
                .WindowStyle = 1
                .Arguments = Arguments
                .Hotkey = Hotkey
                .IconLocation = IconLocation
                .Description = Description
                .WorkingDirectory = WorkingDirectory
                .Save()
            End With
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
End Class

''' <summary>
''' XML (XmlSerializer) and SOAP (SoapFormatter) serialization to and from files and strings. The
''' string-input deserializers first write the text to a temporary file and then reuse the
''' file-based routines. Errors are logged and reported to callers as Nothing or False rather than
''' thrown.
''' </summary>
Public Class xml_Serializer
    ''' <summary>
    ''' Serialisiert ein Objekt in ein Xml-File
    ''' </summary>
    ''' <param name="obj">Objekt z.b. MyEmail</param>
    ''' <param name="Filename">C:\test\myemail.xml</param>
    ''' <remarks></remarks>
    Public Shared Sub Serializer(ByVal obj As Object, ByVal Filename As String, ByVal UseClassNameAsNamespace As Boolean, Optional ByVal namespaceToUse As String = "", Optional ByVal Encoding As Text.Encoding = Nothing)
        Try
            Dim xmlSer As System.Xml.Serialization.XmlSerializer
            ' With UseClassNameAsNamespace set, the type's full name becomes the default namespace
            ' and namespaceToUse is ignored. Otherwise a non-empty namespaceToUse is used, or no
            ' namespace at all. The reader must make the same choice, or CanDeserialize in
            ' Deserializer rejects the root element.
            If UseClassNameAsNamespace = False Then
                If String.IsNullOrEmpty(namespaceToUse) Then
                    xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType)
                Else
                    xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType, namespaceToUse)
                End If
            Else
                xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType, obj.GetType.FullName)
            End If

            Dim objSW As IO.StreamWriter
            If Encoding Is Nothing Then
                ' Both constructors overwrite an existing file. Without an explicit Encoding,
                ' StreamWriter writes UTF-8.
                objSW = New IO.StreamWriter(Filename)
            Else
                objSW = New IO.StreamWriter(Filename, False, Encoding)
            End If
            Try
                xmlSer.Serialize(objSW, obj)
            Finally
                ' Closing flushes and releases the file even when Serialize throws. The outer
                ' Catch then logs the failure.
                objSW.Close()
            End Try
        Catch ex As Exception
            Logging.TraceError("Fehler bei der Erstellung von " + Filename + vbCrLf, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Serialisiert ein Objekt in ein Xml-String
    ''' </summary>
    ''' <param name="obj">Objekt z.b. MyEmail</param>
    ''' <remarks></remarks>
    Public Shared Function Serializer(ByVal obj As Object, ByVal UseClassNameAsNamespace As Boolean, Optional ByVal namespaceToUse As String = "") As String
        Dim tt As String = Nothing
        ' Exit Function here returns Nothing, the default of the String result.
        If obj Is Nothing Then Exit Function
        Try
            Dim xmlSer As System.Xml.Serialization.XmlSerializer
            If UseClassNameAsNamespace = False Then
                If String.IsNullOrEmpty(namespaceToUse) Then
                    xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType)
                Else
                    xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType, namespaceToUse)
                End If

            Else
                xmlSer = New System.Xml.Serialization.XmlSerializer(obj.GetType, obj.GetType.FullName)
            End If

            Dim objMS As New System.IO.MemoryStream
            ' XmlSerializer writes UTF-8 bytes when given a Stream. A UTF-8-to-UTF-8 Convert
            ' leaves valid input unchanged.
            xmlSer.Serialize(objMS, obj)
            Dim hh As Byte() = objMS.ToArray
            'Extrakode für UTF-8-Problem in .Net
            Dim rSource As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim rTarget As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim rBuff As Byte() = System.Text.Encoding.Convert(rSource, rTarget, objMS.ToArray)
            ' VB array bounds are upper indices, so an array declared with GetCharCount over
            ' Length - 1 bytes holds one more element. For 100 single-byte characters, the count
            ' is 99 and the array has 100 slots, enough for GetChars to decode all 100 bytes.
            Dim rChar(rTarget.GetCharCount(rBuff, 0, rBuff.Length - 1)) As Char
            rTarget.GetChars(rBuff, 0, rBuff.Length, rChar, 0)
            objMS.Close()
            tt = New String(rChar)
        Catch ex As Exception
            Logging.TraceError("Fehler bei der Serialisierung von " & obj.GetType.ToString, ex)
        End Try

        Return tt

    End Function
    ''' <summary>
    ''' Deserialisiert ein Objekt eines Typen
    ''' </summary>
    ''' <param name="TYPE">z.b. MyEmail.GetType</param>
    ''' <param name="Filename">C:\test\myemail.xml</param>
    ''' <remarks></remarks>
    Public Shared Function Deserializer(ByVal TYPE As Type, ByVal Filename As String, ByVal UseClassNameAsNamespace As Boolean, Optional ByVal namespaceToUse As String = "") As Object
        Try
            Dim obj As Object = Nothing
            ' A missing file returns Nothing without logging. Any other failure is logged and also
            ' returns Nothing.
            If IO.File.Exists(Filename) = False Then Return Nothing
            Dim reader As New StreamReader(Filename)
            Dim x As New Xml.XmlTextReader(reader)
            ' A Nothing resolver stops the reader from fetching external resources referenced by
            ' the document.
            x.XmlResolver = Nothing
            Dim xmlSer As System.Xml.Serialization.XmlSerializer
            If UseClassNameAsNamespace = False Then
                If String.IsNullOrEmpty(namespaceToUse) Then
                    xmlSer = New System.Xml.Serialization.XmlSerializer(TYPE)
                Else
                    xmlSer = New System.Xml.Serialization.XmlSerializer(TYPE, namespaceToUse)
                End If


            Else
                xmlSer = New System.Xml.Serialization.XmlSerializer(TYPE, TYPE.FullName)
            End If

            Try
                ' CanDeserialize checks that the root element matches the expected name and
                ' namespace. On a mismatch obj stays Nothing, and no error is logged.
                If xmlSer.CanDeserialize(x) Then
                    obj = xmlSer.Deserialize(x)
                End If
            Finally
                reader.Close()
                x.Close()
            End Try
            Return obj
        Catch ex As Exception
            Logging.TraceError("Fehler bei der Einlesen von " & Filename, ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deserialisiert ein Objekt eines Typen
    ''' </summary>
    ''' <param name="TYPE">z.b. MyEmail.GetType</param>
    ''' <param name="ASCIIText">"<?xml version="1.0" encoding="utf-8"?>\r\n<RF version="1" xmlns="">\r\n <header>\r\n GLIR to <etc. der String aus dem File></param>
    ''' <remarks></remarks>
    Public Shared Function Deserializer(ByVal ASCIIText As String, ByVal TYPE As Type, ByVal UseClassNameAsNamespace As Boolean) As Object
        ' The string is encoded as UTF-8 into a temporary file, which is then read by the
        ' file-based Deserializer with no custom namespace. Only the type-name namespace or none
        ' is available here.
        Try
            Dim obj As Object = Nothing
            Dim h() As Char = ASCIIText.ToCharArray
            Dim s() As Byte
            Dim rSource As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim rTarget As System.Text.Encoding = System.Text.Encoding.Default
            s = rSource.GetBytes(h, 0, h.Length)
            Dim tempf As String = My.Computer.FileSystem.GetTempFileName
            ' GetTempFileName has already created an empty file, so FileMode.Open succeeds and
            ' writing starts at offset zero.
            Dim fs As New IO.FileStream(tempf, IO.FileMode.Open)
            fs.Write(s, 0, s.Length)
            fs.Close()
            obj = Deserializer(TYPE, tempf, UseClassNameAsNamespace)
            ' The file-based Deserializer catches its own errors and returns normally, so the
            ' temporary file is deleted after a read failure as well.
            Kill(tempf)
            Return obj
        Catch ex As Exception
            ' Only the first 1000 characters of the input are logged, which keeps large documents
            ' out of the log.
            Logging.TraceError("DE", "Fehler bei der Einlesen von " & Left(ASCIIText, 1000), ex, Log.TraceMessage.DisplayTypes.Log_Only)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Liest einen mit der Funktion SerializeSoap als Text serialisierten String ein.
    ''' </summary>
    ''' <param name="ASCIIText">Text</param>
    ''' <returns>deserialisiertes Objekt</returns>
    ''' <remarks></remarks>
    Public Shared Function DeserializeSoapFromText(ByVal ASCIIText As String) As Object
        ' Reverses SerializeSoap(obj): the text is written as UTF-8 into a truncated temporary
        ' file, passed to DeserializeSoap, and the file is deleted afterwards. DeserializeSoap
        ' logs its own errors and returns Nothing.
        Try
            Dim fi As New IO.FileInfo(My.Computer.FileSystem.GetTempFileName)
            Dim fs As IO.FileStream = fi.Open(IO.FileMode.Create)
            Dim h() As Char = ASCIIText.ToCharArray
            Dim s() As Byte
            Dim rSource As System.Text.Encoding = System.Text.Encoding.UTF8
            s = rSource.GetBytes(h, 0, h.Length)
            fs.Write(s, 0, s.Length)
            fs.Close()
            Dim obj As Object = DeserializeSoap(fi.FullName)
            fi.Delete()
            Return obj
        Catch ex As Exception
            Logging.TraceWarning(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Serialisiert ein Objekt als Soap in ein String
    ''' </summary>
    ''' <param name="obj">das Objekt</param>
    ''' <returns>String im Hardcodierten</returns>
    ''' <remarks>der Objekttyp muss [Serializable()] besitzen </remarks>
    Public Shared Function SerializeSoap(ByVal obj As Object) As String
        ' Serializes to a temporary file, reads it back as text and deletes it. It returns Nothing
        ' when serialization reports failure or the file is gone.
        Dim fi As New IO.FileInfo(My.Computer.FileSystem.GetTempFileName)
        If SerializeSoap(obj, fi.FullName) = True Then
            If fi.Exists Then
                Dim Sr As IO.StreamReader
                Dim tts As String
                Sr = fi.OpenText
                tts = Sr.ReadToEnd
                Sr.Close()
                fi.Delete()
                Return tts
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Serialisiert ein Objekt als Soap in ein File (kann nur noch für bestehende Laufzeiten eingesetzt werden)
    ''' </summary>
    ''' <param name="obj">das Objekt</param>
    ''' <param name="Filename">C:\Temp\email.txt</param>
    ''' <returns>True wenn erfolgreich</returns>
    ''' <remarks>Ersetzt durch xml_Serializer.Serialize</remarks>
    Public Shared Function SerializeSoap(ByVal obj As Object, ByVal Filename As String) As Boolean
        ' FileMode.Create truncates an existing file. Any error, such as a type lacking the
        ' serializable attribute, is traced, and the method returns False. Finally closes the
        ' stream in both cases.
        Dim strm As Stream = Nothing
        Try
            Dim formatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
            strm = IO.File.Open(Filename, FileMode.Create, FileAccess.ReadWrite)
            formatter.Serialize(strm, obj)
        Catch ex As Exception
            Trace.TraceError("Fehler beim Serialisieren (SOAP) des E-Mail Objektes nach: " & Filename & " (" & ex.Message & ")")
            Return False
        Finally
            If Not strm Is Nothing Then strm.Close()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deserialisiert ein Objekt als Soap aus einem File (kann nur noch für bestehende Laufzeiten eingesetzt werden)
    ''' </summary>
    ''' <param name="Filename">C:\Temp\email.txt</param>
    ''' <returns>Objekt</returns>
    ''' <remarks>Ersetzt durch xml_Serializer.Deserialize</remarks>
    Public Shared Function DeserializeSoap(ByVal Filename As String) As Object
        ' Opens the file read-only. A missing file or unreadable content is traced and yields
        ' Nothing.
        Dim obj As Object = Nothing
        Dim strm As Stream = Nothing
        Try
            Dim formatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
            strm = IO.File.Open(Filename, FileMode.Open, FileAccess.Read)
            obj = formatter.Deserialize(strm)
        Catch ex As Exception
            Trace.TraceError("Fehler beim Deserialisieren (SOAP) des E-Mail Objektes von: " & Filename & " (" & ex.Message & ")")
            Return Nothing
        Finally
            If Not strm Is Nothing Then strm.Close()
        End Try
        Return obj
    End Function
End Class
