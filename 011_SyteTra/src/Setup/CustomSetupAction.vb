Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Security.Principal
Imports SyteTra.Log

Namespace Setup
''' <summary>
''' Installer run by the setup's custom actions. Install picks one product from the setup parameters
''' and prepares only that product's files and settings.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class CustomSetupAction
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Path of the current log file. Each new instance sets it, and it stays empty if creating the
    ''' log failed.
    ''' </summary>
    Public Shared logFile As String = String.Empty

    Private setupParameters As CustomParameters = Nothing

    'Installer overrides the Dispose method to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Ctor - Initializes the component and the log file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        Try
            ' Logs go to a per-assembly folder under CommonApplicationData, so every run of this
            ' installer assembly writes into the same log directory.
            Dim logDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & String.Format("\EldeTia\{0}\log\", Assembly.GetExecutingAssembly.GetName.Name)
            Dim logTrace As New LogTraceListener(logDir)
            logFile = logTrace.LogFile.FullName
        Catch ex As Exception
            ' A failure here only reports the error. The installer is still constructed and runs
            ' without a log file.
            ShowError(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows an error with messagebox and writes it in the log file.
    ''' Without an UI the setup hangs because no one can close the messagebox.
    ''' </summary>
    ''' <param name="msg">Error message.</param>
    ''' <remarks></remarks>
    Private Sub ShowError(ByVal msg As String)
        ' The message box comes first, so the trace entry is only written after the user closes
        ' it.
        MessageBox.Show(msg, "Setup error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Trace.TraceError("CustomSetupAction::ShowError | {0}", msg)
    End Sub

    ''' <summary>
    ''' Processes the installation of a product.
    ''' </summary>
    ''' <param name="stateSaver">A Hashtable to save information needed for the Commit, Rollback, or Uninstall actions.</param>
    ''' <remarks></remarks>
    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        Trace.TraceInformation("CustomSetupAction::Install | Started ...")

        setupParameters = New CustomParameters(Me.Context)

        'Try to parse the ARTICLENR to a product id
        Dim productId As Integer = 0
        ' TryParse sets productId to 0 when ARTICLENR is not a number, and that 0 is still passed
        ' to Configuration below.
        Int32.TryParse(setupParameters.ARTICLENR, productId)
        Dim product As Configuration.ProductEnum = Configuration.ProductEnum.Unknown
        ' Only an Unknown result falls back to the raw article number and TARGETDIR.
        product = setupParameters.GetProduct()

        'Try to pick up a TARGETDIR
        Dim targetDir As String = GetContextParameter("TARGETDIR")
        ' TARGETDIR is Nothing when the setup did not pass it, because GetContextParameter does
        ' not reject missing names.
        Trace.TraceInformation("CustomSetupAction::Install | Creating configuration: ProductId: '{0}'; AppPath: '{1}'", productId, targetDir)
        Dim myConfig As Configuration
        'If we get unknown product, use the ProductID from ARTICLENR and TARGETDIR. AppName will be calculated.
        If product = Configuration.ProductEnum.Unknown Then
            myConfig = New Configuration(productId, targetDir, "")
        Else
            myConfig = New Configuration(product, productId)
        End If

        ' The WiRunSQL file is removed before any product setup. A failed delete is ignored so the
        ' install goes on.
        If System.IO.File.Exists(myConfig.WiRunSQL) Then
            Try
                System.IO.File.Delete(myConfig.WiRunSQL)
            Catch ex As Exception
            End Try
        End If

        Select Case myConfig.Product
            Case Configuration.ProductEnum.EasySuccess
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-EasySuccess")

                ' Runs first in each branch so that <AppName>.config exists, created from
                ' default.config if needed, before any setting is read or saved.
                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage TS_Parameter_data.xml
                'original file default_TS_Parameter_data.xml
                'destination file TS_Parameter_data.xml
                Dim orgXmlFile As String = "default_TS_Parameter_data.xml"
                Dim dstXmlFile As String = "TS_Parameter_data.xml"
                Try
                    ' An existing TS_Parameter_data.xml is kept. The shipped default is renamed
                    ' only when none exists; otherwise it is deleted. Both File.Exists calls
                    ' always run because And does not short-circuit.
                    If Not IO.File.Exists(Path.Combine(myConfig.AppPath, dstXmlFile)) And System.IO.File.Exists(System.IO.Path.Combine(targetDir, orgXmlFile)) Then
                        System.IO.File.Move(System.IO.Path.Combine(targetDir, orgXmlFile), System.IO.Path.Combine(targetDir, dstXmlFile))
                    Else
                        System.IO.File.Delete(System.IO.Path.Combine(targetDir, orgXmlFile))
                    End If
                Catch ex As Exception
                    ' A failure is only logged, and the install continues without the parameter
                    ' file.
                    Trace.TraceError(ex.Message)
                End Try

                'Write Registry-keys for ClickToDial/CallToMe
                Registry.SetClassRootOpenCommand("TS-EASYSUCCESS", """" & myConfig.AppPath & "TS_EasySuccess.exe"" %1")

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                ' Empty input falls back to the CID already in the config, so a reinstall without
                ' CID keeps the old value. Trim is called before the empty check, so CID must not
                ' be Nothing.
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim())

                ' Manage Server
                If String.IsNullOrEmpty(setupParameters.SERVER) Then
                    setupParameters.SERVER = myConfig.GetAppSetting("TS_Sync_Name")
                End If
                ' Manage Port
                If setupParameters.PORT = 0 Then
                    Dim port As String = myConfig.GetAppSetting("TS_Sync_Port")
                    ' TryParse writes 0 back when the stored port is missing or not a number, so
                    ' "0" is then saved.
                    Int32.TryParse(port, setupParameters.PORT)
                End If
                ' Server and port are always written back. Values given to the setup replace the
                ' config, and missing ones rewrite the existing values.
                myConfig.SaveAppSetting("TS_Sync_Name", setupParameters.SERVER)
                myConfig.SaveAppSetting("TS_Sync_Port", CStr(setupParameters.PORT))

                'Manage database connectionstring
                'if no connectionstring was given by MSI, the connectionstring from
                'actual App.config will be used!
                If String.IsNullOrEmpty(setupParameters.CONNECTIONSTRING.Trim) Then
                    ' Without a connection string from the setup, the one from the current config
                    ' is reused for DatabaseSetup.
                    setupParameters.CONNECTIONSTRING = CStr(myConfig.EasySuccessGetConnectionString())
                End If
                myConfig.DatabaseSetup(setupParameters.CONNECTIONSTRING, False)

            Case Configuration.ProductEnum.AgentPanel
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-AgentPanel")

                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim())

                'Manage Server
                If String.IsNullOrEmpty(setupParameters.SERVER.Trim()) Then
                    ' This product stores server and port as ServerName/ServerPort, unlike
                    ' TS_Sync_Name/TS_Sync_Port for EasySuccess.
                    setupParameters.SERVER = myConfig.GetAppSetting("ServerName")
                End If
                ' Manage Port
                If setupParameters.PORT = 0 Then
                    Dim port As String = myConfig.GetAppSetting("ServerPort")
                    Int32.TryParse(port, setupParameters.PORT)
                End If
                myConfig.SaveAppSetting("ServerName", setupParameters.SERVER)
                myConfig.SaveAppSetting("ServerPort", CStr(setupParameters.PORT))

                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                ' TRACELEVEL is neither trimmed before the check nor before saving, unlike CID.
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)

                'Manage LogonType
                myConfig.SaveAppSetting("LogonType", CStr(setupParameters.LOGONTYPE))

            Case Configuration.ProductEnum.DialogCenterSupervisor
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-DialogCenterSupervisor")

                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim())

                'Manage database connectionstring
                If String.IsNullOrEmpty(setupParameters.CONNECTIONSTRING.Trim()) Then
                    setupParameters.CONNECTIONSTRING = myConfig.GetAppSetting("ConnectionString")
                End If
                myConfig.DatabaseSetup(setupParameters.CONNECTIONSTRING, False)

            Case Configuration.ProductEnum.DialogCenterAgent
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-DialogCenterAgent")

                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim())

                'Manage Server
                If String.IsNullOrEmpty(setupParameters.SERVER.Trim()) Then
                    setupParameters.SERVER = myConfig.GetAppSetting("ServerName")
                End If
                ' Manage Port
                If setupParameters.PORT = 0 Then
                    Dim port As String = myConfig.GetAppSetting("ServerPort")
                    Int32.TryParse(port, setupParameters.PORT)
                End If
                myConfig.SaveAppSetting("ServerName", setupParameters.SERVER)
                myConfig.SaveAppSetting("ServerPort", CStr(setupParameters.PORT))

                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)
                'Manage LogonType
                myConfig.SaveAppSetting("LogonType", CStr(setupParameters.LOGONTYPE))
            Case Configuration.ProductEnum.Unified
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-Unified")

                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim)
                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)
                'Manage database connectionstring
                If Not String.IsNullOrEmpty(setupParameters.CONNECTIONSTRING.Trim) Then
                    ' Connection strings are only written when the setup passes one; otherwise the
                    ' existing entries stay untouched. The same string goes to all three names.
                    myConfig.SaveConnectionString("TS_Unified.Properties.Settings.TS_UnifiedConnectionString", setupParameters.CONNECTIONSTRING)
                    myConfig.SaveConnectionString("TS_Unified.Properties.Settings.TS_EasyFaxConnectionString", setupParameters.CONNECTIONSTRING)
                    myConfig.SaveConnectionString("LocalSqlServer", setupParameters.CONNECTIONSTRING)
                    ' Save Connection String for TS-UnifiedConfigurator if installed.
                    Dim appFilename As String = "TS-UnifiedConfigurator.exe"
                    If File.Exists(Path.Combine(myConfig.AppPath, appFilename)) Then
                        ' The shared overload writes into the configurator's own config file, and
                        ' only when that exe is already present in AppPath.
                        Configuration.SaveConnectionString(myConfig.AppPath, appFilename, "TS_Unified.Properties.Settings.TS_UnifiedConnectionString", setupParameters.CONNECTIONSTRING)
                    End If
                End If
            Case Configuration.ProductEnum.UnifiedClient
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-UnifiedClient")

                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                'Manage CID
                If String.IsNullOrEmpty(setupParameters.CID.Trim()) Then
                    setupParameters.CID = myConfig.GetAppSetting("CID")
                End If
                myConfig.SaveAppSetting("CID", setupParameters.CID.Trim())

                'Manage Server
                If String.IsNullOrEmpty(setupParameters.SERVER.Trim()) Then
                    setupParameters.SERVER = myConfig.GetAppSetting("ServerName")
                End If
                ' Manage Port
                If setupParameters.PORT = 0 Then
                    Dim port As String = myConfig.GetAppSetting("ServerPort")
                    Int32.TryParse(port, setupParameters.PORT)
                End If
                myConfig.SaveAppSetting("ServerName", setupParameters.SERVER)
                myConfig.SaveAppSetting("ServerPort", CStr(setupParameters.PORT))
                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)

                'Install TS-EasyFax Printer
                InstallPrinter("TS-EasyFax", IO.Path.Combine(myConfig.AppPath, "TS-EasyFaxPrinter\"))

            Case Configuration.ProductEnum.EasyFaxPrinter
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-EasyFax Printer")
                ' Check files in app directory for default.config.
                CheckConfigFile(myConfig.AppPath, myConfig.AppName)

                ' OPTIONAL !!!
                ' If User input is given - set the url here
                If String.IsNullOrEmpty(setupParameters.URL.Trim()) Then
                    setupParameters.URL = myConfig.GetAppSetting("BaseUrl")
                End If
                ' An empty URL input keeps the configured BaseUrl; either way it is saved trimmed.
                myConfig.SaveAppSetting("BaseUrl", setupParameters.URL.Trim())

                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL.Trim()) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)

                ' Install Port & Printer
                ' Run "<AppPath>\<AppName> --install"
                Dim cmdProc As Process = New Process
                cmdProc.EnableRaisingEvents = False
                ' UseShellExecute keeps its .NET Framework default of True, so AppName alone is
                ' resolved against WorkingDirectory.
                cmdProc.StartInfo.FileName = myConfig.AppName
                cmdProc.StartInfo.Arguments = "--install"
                cmdProc.StartInfo.WorkingDirectory = myConfig.AppPath
                Trace.TraceInformation("CustomSetupAction::Install | Run ""{0}\{1}"" ""{2}""", cmdProc.StartInfo.WorkingDirectory, cmdProc.StartInfo.FileName, cmdProc.StartInfo.Arguments)
                cmdProc.Start()
                ' The install blocks until the helper exits, and its exit code is not read.
                cmdProc.WaitForExit()
                cmdProc.Dispose()
                cmdProc = Nothing
            Case Configuration.ProductEnum.EasyFax
                ' EasyFax gets no configuration step here, only this log entry.
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-EasyFax")
            Case Configuration.ProductEnum.Sync
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-Sync")
                CheckConfigFile(myConfig.AppPath, myConfig.AppName)
                'Manage database connectionstring
                If String.IsNullOrEmpty(setupParameters.CONNECTIONSTRING.Trim()) Then
                    setupParameters.CONNECTIONSTRING = myConfig.GetAppSetting("ConnectionString")
                End If
                myConfig.DatabaseSetup(setupParameters.CONNECTIONSTRING, False)
            Case Configuration.ProductEnum.ServerAdministrator
                Trace.TraceInformation("CustomSetupAction::Install | Product is TS-ServerAdministrator")
                CheckConfigFile(myConfig.AppPath, myConfig.AppName)
                'Manage database connectionstring
                If String.IsNullOrEmpty(setupParameters.CONNECTIONSTRING.Trim()) Then
                    setupParameters.CONNECTIONSTRING = myConfig.GetAppSetting("ConnectionString")
                End If
                myConfig.DatabaseSetup(setupParameters.CONNECTIONSTRING, False)
                ' Manage Server
                If String.IsNullOrEmpty(setupParameters.SERVER.Trim()) Then
                    setupParameters.SERVER = myConfig.GetAppSetting("ServerName")
                End If
                ' Manage Port
                If setupParameters.PORT = 0 Then
                    Dim port As String = myConfig.GetAppSetting("ServerPort")
                    Int32.TryParse(port, setupParameters.PORT)
                End If
                myConfig.SaveAppSetting("ServerName", setupParameters.SERVER)
                myConfig.SaveAppSetting("ServerPort", CStr(setupParameters.PORT))

                'Manage Tracing-Level
                If String.IsNullOrEmpty(setupParameters.TRACELEVEL) Then
                    setupParameters.TRACELEVEL = myConfig.GetAppSetting("TraceLevel")
                End If
                myConfig.SaveAppSetting("TraceLevel", setupParameters.TRACELEVEL)
        End Select

        ' Use base class installer
        setupParameters.SaveInStateSaverDictionary(stateSaver)
        ' The parameters were stored in stateSaver just before this, so Uninstall can rebuild them
        ' from savedState.
        MyBase.Install(stateSaver)
    End Sub

    ''' <summary>
    ''' Gets the value for a requested parameter from the context.
    ''' </summary>
    ''' <param name="parameter">Parameter name</param>
    ''' <returns>String value of requested parameter.</returns>
    ''' <remarks></remarks>
    Protected Function GetContextParameter(ByVal parameter As String) As String
        Dim value As String = String.Empty
        If String.IsNullOrEmpty(parameter) Then
            Throw New Exception("No or empty parameter to function 'GetContextParameter'")
        ElseIf Me.Context Is Nothing Then
            Throw New Exception("Context is null - abort")
        Else
            ' Parameters returns Nothing for a name the setup did not pass, and the log then shows
            ' an empty value.
            value = Me.Context.Parameters(parameter)
        End If
        Trace.TraceInformation(String.Format("CustomSetupAction::GetContextParameter | {0}='{1}'", parameter, value))
        Return value
    End Function

    ''' <summary>
    ''' Check App Config for given app.
    ''' If there is no config of type myAppName.exe.config, the default.config
    ''' will be used to create a new config.
    ''' </summary>
    ''' <param name="appPath">App directory.</param>
    ''' <param name="appName">App name (myAppName.exe).</param>
    ''' <remarks></remarks>
    Protected Sub CheckConfigFile(ByVal appPath As String, ByVal appName As String)
        Dim defaultConfig As String = "default.config"
        Try
            ' Example: appPath "C:\App" with appName "App.exe" gives "C:\App\App.exe.config".
            ' Path.Combine inserts the separator.
            If Not IO.File.Exists(String.Format("{0}.config", IO.Path.Combine(appPath, appName))) And System.IO.File.Exists(System.IO.Path.Combine(appPath, defaultConfig)) Then
                Trace.TraceInformation("CustomSetupAction::CheckConfigFile | No config file found, using default.")
                System.IO.File.Move(System.IO.Path.Combine(appPath, defaultConfig), String.Format("{0}.config", IO.Path.Combine(appPath, appName)))
            Else
                Trace.TraceInformation("CustomSetupAction::CheckConfigFile | Config file found, deleting default.")
                ' File.Delete does not throw when default.config is already absent, so a rerun
                ' without it only logs.
                System.IO.File.Delete(System.IO.Path.Combine(appPath, defaultConfig))
            End If
        Catch ex As Exception
            ' Errors are only logged, and the install continues with whatever config file is
            ' present.
            Trace.TraceError("CustomSetupAction::CheckConfigFile | {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers a printer port and restarts the print spooler.
    ''' </summary>
    ''' <param name="portName">Name of the port to install.</param>
    ''' <remarks></remarks>
    Private Sub InstallPrinterPort(ByVal portName As String)
        If String.IsNullOrEmpty(portName) Then Return

        Dim bInstallOk As Boolean = False
        Try
            If Not bInstallOk Then
                ' Add the port to the registry
                Dim command As String = String.Format("{0}\{1}", System.Environment.SystemDirectory, "reg.exe")
                ' Registers the port as a value with empty data under the Ports key. /f overwrites
                ' an existing value without prompting.
                Dim arguments As String = String.Format("add ""HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Ports"" /v ""{0}"" /f /t reg_sz", portName)

                Dim regProc As Process = New Process()
                regProc.EnableRaisingEvents = False
                regProc.StartInfo.FileName = command
                regProc.StartInfo.Arguments = arguments
                regProc.StartInfo.CreateNoWindow = True
                regProc.StartInfo.UseShellExecute = False
                regProc.Start()
                ' Each tool is waited for in turn so the spooler restart below sees the new entry.
                ' Exit codes are not read.
                regProc.WaitForExit()
                regProc.Dispose()
                regProc = Nothing

                ' Restart printspooler
                command = String.Format("{0}\{1}", System.Environment.SystemDirectory, "net.exe")
                ' Stopping and starting the spooler makes it pick up the new port; printing is
                ' unavailable meanwhile.
                arguments = String.Format("stop spooler")

                regProc = New Process()
                regProc.EnableRaisingEvents = False
                regProc.StartInfo.FileName = command
                regProc.StartInfo.Arguments = arguments
                regProc.StartInfo.CreateNoWindow = True
                regProc.StartInfo.UseShellExecute = False
                regProc.Start()
                regProc.WaitForExit()
                regProc.Dispose()
                regProc = Nothing

                command = String.Format("{0}\{1}", System.Environment.SystemDirectory, "net.exe")
                arguments = String.Format("start spooler")

                regProc = New Process()
                regProc.EnableRaisingEvents = False
                regProc.StartInfo.FileName = command
                regProc.StartInfo.Arguments = arguments
                regProc.StartInfo.CreateNoWindow = True
                regProc.StartInfo.UseShellExecute = False
                regProc.Start()
                regProc.WaitForExit()
                regProc.Dispose()
                regProc = Nothing
            End If
        Catch ex As Exception
            Trace.TraceError("CustomSetupAction::InstallPrinterPort | {0}", ex.Message)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Installs a printer and creates the required spool directory.
    ''' </summary>
    ''' <param name="printerName">Name of the installable printer.</param>
    ''' <param name="infPath">Application path where INF files are located.</param>
    ''' <remarks></remarks>
    Private Sub InstallPrinter(ByVal printerName As String, ByVal infPath As String)
        If String.IsNullOrEmpty(printerName) Then Return
        If String.IsNullOrEmpty(infPath) Then Return

        Dim bInstallOk As Boolean = False

        Dim rkLocalMachine As RegistryKey = Microsoft.Win32.Registry.LocalMachine

        Try
            rkLocalMachine = rkLocalMachine.OpenSubKey("System\CurrentControlSet\Control\Print\Printers", False)
            ' If the Printers key cannot be opened, no port, printer, spool directory or registry
            ' value is created.
            If rkLocalMachine Is Nothing Then Return

            Dim sKeyNames As String() = rkLocalMachine.GetSubKeyNames

            For Each key As String In sKeyNames
                ' Printer names compare case-insensitively, so an existing "ts-easyfax" already
                ' counts as installed.
                If key.ToLower = printerName.ToLower Then
                    bInstallOk = True ' Key already exists...
                    Exit For
                End If
            Next

            Dim command As String = ""
            Dim arguments As String = ""
            Dim regProc As Process = Nothing

            ' If not present, install a new port first
            If Not bInstallOk Then
                ' Port
                InstallPrinterPort("ts-easyfax")
                ' Printer
                command = String.Format("{0}\{1}", System.Environment.SystemDirectory, "rundll32.exe")
                ' /if installs from an INF file, with printerName used for base name (/b), INF
                ' name (/f), port (/r) and model (/m). For "TS-EasyFax" the INF must be
                ' TS-EasyFax.inf.
                arguments = String.Format("printui.dll,PrintUIEntry /if /b ""{0}"" /f ""{0}.inf"" /r ""{0}"" /m ""{0}""", printerName)
                Dim spoolerPath As String = infPath

                regProc = New Process()
                regProc.EnableRaisingEvents = False
                regProc.StartInfo.FileName = command
                regProc.StartInfo.Arguments = arguments
                ' The working directory lets printui find <printerName>.inf in infPath.
                regProc.StartInfo.WorkingDirectory = spoolerPath
                regProc.Start()
                regProc.WaitForExit()
                regProc.Dispose()
                regProc = Nothing
            End If

            ' New printer and port is created, now create spool directory
            Dim printerSpoolPath As String = String.Format("{0}\EldeTia\TS-EasyFax\Printer", System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
            ' The spool directory and the registry value below are written on every call, even
            ' when the printer already existed. A failure to create the directory is ignored.
            If Not Directory.Exists(printerSpoolPath) Then
                Try
                    Directory.CreateDirectory(printerSpoolPath)
                Catch ex As Exception
                End Try
            End If

            ' Write registry key 
            ' Key: HKLM\SOFTWARE\EldeTia GmbH\TS-EasyFax
            ' Value: PrinterPath
            command = String.Format("{0}\{1}", System.Environment.SystemDirectory, "reg.exe")
            ' PrinterPath points to the spool directory created above.
            arguments = String.Format("add ""HKLM\SOFTWARE\EldeTia GmbH\TS-EasyFax"" /v ""PrinterPath"" /d ""{0}"" /f /t reg_sz", printerSpoolPath)
            regProc = New Process()
            regProc.EnableRaisingEvents = False
            regProc.StartInfo.FileName = command
            regProc.StartInfo.Arguments = arguments
            regProc.StartInfo.CreateNoWindow = True
            regProc.StartInfo.UseShellExecute = False
            regProc.Start()
            regProc.WaitForExit()
            regProc.Dispose()
            regProc = Nothing
        Catch ex As Exception
            Trace.TraceError("CustomSetupAction::InstallPrinter | {0}", ex.Message)
        Finally
            ' This is the Printers subkey opened above, which replaced the Registry.LocalMachine
            ' reference.
            If rkLocalMachine IsNot Nothing Then
                rkLocalMachine.Close()
                rkLocalMachine = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' After install comes commit
    ''' We do not handle this case until now and write a note into the log.
    ''' </summary>
    ''' <param name="savedState">Dictionary with values from install.</param>
    Public Overrides Sub Commit(ByVal savedState As IDictionary)
        Trace.TraceInformation("CustomSetupAction::Commit | Started ...")
        MyBase.Commit(savedState)
    End Sub

    ''' <summary>
    ''' May be the failed installation needs a rollback
    ''' We do not handle this case until now and write a note into the log.
    ''' </summary>
    ''' <param name="savedState">Dictionary with values from install.</param>
    Public Overrides Sub Rollback(ByVal savedState As IDictionary)
        Trace.TraceInformation("CustomSetupAction::Rollback | Started ...")
        MyBase.Rollback(savedState)
    End Sub

    ''' <summary>
    ''' Maybe you want to handle the uninstallation of what you just installed
    ''' We do not handle this case until now and write a note into the log
    ''' </summary>
    ''' <param name="savedState">Dictionary with values from install</param>
    ''' <remarks></remarks>
    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        Trace.TraceInformation("CustomSetupAction::Uninstall | Started ...")

        Dim savedParameters As New CustomParameters(savedState)

        ' Use base class installer
        MyBase.Uninstall(savedState)
    End Sub
End Class
End Namespace
