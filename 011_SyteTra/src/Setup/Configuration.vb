' Locates an installed application's .NET configuration file, reads and writes its application
' settings and connection strings, and drives database and TCP server setup for a set of products.
' Constructing an instance resolves the product, either from the enum or from a numeric product
' id, along with the application folder, the executable name, and the settings section group and
' section. The instance wrappers pass that state to the shared methods, which can also be called
' directly with explicit names. Each shared accessor chains GetConfiguration, GetSectionGroup and
' GetSection, and turns failures into trace output, returning Nothing or an empty string.
' DatabaseSetup and TcpServerSetup follow the same order: read the current values, let an argument
' or a dialog override them, then write them to the config file, a sibling XML file or the
' Property table of an .msi found in the application folder.
Imports System.ComponentModel
Imports SyteTra.Security
Imports System.Configuration
Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Security.Cryptography
Imports SyteTra.DB
Imports SyteTra.Home
Imports SyteTra.Security.Cryptography
Imports SyteTra.SyteTra
Imports SyteTra.TCP
Imports SyteTra.XML
Imports SyteTra.Windows
Imports System.ServiceProcess
Imports System.Xml
Imports System.Net
Imports System.Net.NetworkInformation
Imports Microsoft.Win32
Namespace Setup

    ''' <summary>
    ''' Holds the product state resolved by the constructors; the shared members use none of it and
    ''' work without an instance.
    ''' </summary>
    Public Class Configuration

        ''' <summary>
        ''' Starts as the entry assembly file; the constructors re-point it at the product
        ''' executable in the same folder, and DatabaseSetup and TcpServerSetup pass its full path
        ''' when they hand off to an elevated process.
        ''' </summary>
        Private executingAssembly As FileInfo = Nothing
        ''' <summary>
        ''' Set only for the DialogCenterAgent, DialogCenterSupervisor and EasySuccess products;
        ''' empty otherwise.
        ''' </summary>
        Private _activationSubKeyName As String = ""
        Private _productId As Integer = 0
        Private _product As ProductEnum = ProductEnum.Unknown
        Private _appPath As String = ""
        Private _appName As String = ""
        ''' <summary>
        ''' _sectionGroup and _section stay empty for products that InitByProduct gives no settings
        ''' to. GetAppSetting and SaveAppSetting then fail inside GetSectionGroup and only trace the
        ''' error.
        ''' </summary>
        Private _sectionGroup As String = ""
        Private _section As String = ""

        Public ReadOnly Property ActivationSubKeyName As String
            Get
                Return _activationSubKeyName
            End Get
        End Property
        Public ReadOnly Property ProductId As Integer
            Get
                Return _productId
            End Get
        End Property
        Public ReadOnly Property Product As ProductEnum
            Get
                Return _product
            End Get
        End Property
        Public ReadOnly Property AppPath As String
            Get
                Return _appPath
            End Get
        End Property
        Public ReadOnly Property AppName As String
            Get
                Return _appName
            End Get
        End Property
        Public ReadOnly Property SectionGroup As String
            Get
                Return _sectionGroup
            End Get
        End Property
        Public ReadOnly Property Section As String
            Get
                Return _section
            End Get
        End Property
        ''' <summary>
        ''' Path of a script file in AppPath; within this class it is only checked for existence, as
        ''' a gate in UpdateMsiProperty.
        ''' </summary>
        Friend ReadOnly Property WiRunSQL As String
            Get
                Return System.IO.Path.Combine(AppPath, "WiRunSQL.vbs")
            End Get
        End Property

        ''' <summary>
        ''' Opens the configuration that belongs to the executable at
        ''' applicationPath\applicationName; OpenExeConfiguration reads the matching .exe.config
        ''' next to it. An empty name, a missing executable or any open error is traced and gives
        ''' Nothing, so callers must test for Nothing instead of catching.
        ''' </summary>
        Public Shared Function GetConfiguration(applicationPath As String, applicationName As String) As System.Configuration.Configuration
            Dim configuration As System.Configuration.Configuration = Nothing
            Try
                If String.IsNullOrEmpty(applicationName) Then
                    Throw New Exception("Cannot open configuration file. ApplicationName is not set.")
                End If
                If String.IsNullOrEmpty(applicationPath) Then
                    ' An empty path falls back to the current directory, so the result then
                    ' depends on where the process was started.
                    applicationPath = ".\"
                    Trace.TraceInformation("CustomSetupAction::GetConfiguration | ApplicationPath is not set. Using '{0}'.", applicationPath)
                End If

                ' The executable path is checked, not the .config path, so a config file whose
                ' executable is absent is not opened.
                Dim strAssemblyFilepath As String = System.IO.Path.Combine(applicationPath, applicationName)
                If Not System.IO.File.Exists(strAssemblyFilepath) Then
                    Throw New Exception(String.Format("Configuration file '{0}' does not exist.", strAssemblyFilepath))
                End If
                Trace.TraceInformation("CustomSetupAction::GetConfiguration | Open configuration file for assembly '{0}'", strAssemblyFilepath)
                configuration = ConfigurationManager.OpenExeConfiguration(strAssemblyFilepath)
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::GetConfiguration | {0}", exception.Message)
            End Try
            Return configuration
        End Function

        ''' <summary>
        ''' Returns the named group or Nothing. A missing group is only traced as a warning, while a
        ''' missing configuration or a blank name is traced as an error.
        ''' </summary>
        Public Shared Function GetSectionGroup(configuration As System.Configuration.Configuration, sectionGroupName As String) As ConfigurationSectionGroup
            Dim configurationSectionGroup As ConfigurationSectionGroup = Nothing
            Try
                If configuration Is Nothing Then
                    Throw New Exception("No configuration given.")
                End If
                If String.IsNullOrEmpty(sectionGroupName.Trim()) Then
                    Throw New Exception("SectionGroupName is not set.")
                End If
                configurationSectionGroup = configuration.GetSectionGroup(sectionGroupName)
                If configurationSectionGroup Is Nothing Then
                    Trace.TraceWarning("CustomSetupAction::GetSectionGroup | SectionGroup '{0}' does not exist.", sectionGroupName)
                End If
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::GetSectionGroup | {0}", exception.Message)
            End Try
            Return configurationSectionGroup
        End Function

        ''' <summary>
        ''' Looks the section up in the group's Sections collection; returns Nothing both when the
        ''' section does not exist and when an argument is missing.
        ''' </summary>
        Public Shared Function GetSection(configurationSectionGroup As ConfigurationSectionGroup, sectionName As String) As ConfigurationSection
            Dim configurationSection As ConfigurationSection = Nothing
            Try
                If configurationSectionGroup Is Nothing Then
                    Throw New Exception("No ConfigurationSectionGroup given.")
                End If
                If String.IsNullOrEmpty(sectionName) Then
                    Throw New Exception("SectionName is not set.")
                End If

                Trace.TraceInformation("CustomSetupAction::GetSection | Try to get Section '{0}'", sectionName)
                configurationSection = configurationSectionGroup.Sections.[Get](sectionName)
                If configurationSection Is Nothing Then
                    Trace.TraceWarning("CustomSetupAction::GetSection | Section '{0}' does not exist.", sectionName)
                End If
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::GetSection | {0}", exception.Message)
            End Try
            Return configurationSection
        End Function

        ''' <summary>
        ''' Writes one setting into a ClientSettingsSection of the application's config file and
        ''' saves it. The first setting whose Name equals propertyName is updated; if none exists, a
        ''' new string-serialized setting is added. An empty or null value is stored as an empty
        ''' value element instead of text. Failures, including a section that is not a
        ''' ClientSettingsSection, are traced and nothing is saved.
        ''' </summary>
        Public Shared Sub SaveAppSetting(sectionGroupName As String, sectionName As String, applicationPath As String, applicationName As String, propertyName As String, _
                                         propertyValue As String)
            Dim configuration As System.Configuration.Configuration = Nothing
            Dim sectionGroup As ConfigurationSectionGroup = Nothing
            Dim section As ClientSettingsSection = Nothing

            Try
                configuration = GetConfiguration(applicationPath, applicationName)
                If configuration Is Nothing Then
                    Throw New Exception(String.Format("Cannot get configuration. Path: '{0}'; Application: '{1}'", applicationPath, applicationName))
                End If
                Trace.TraceInformation("CustomSetupAction::SaveSetting | FilePath='{0}', HasFile={1}", configuration.FilePath, configuration.HasFile)

                sectionGroup = GetSectionGroup(configuration, sectionGroupName)
                If sectionGroup Is Nothing Then
                    Throw New Exception(String.Format("Cannot get section group '{0}'", sectionGroupName))
                End If
                ' DirectCast throws when the section has another type; the outer Catch turns that
                ' into a trace entry.
                section = DirectCast(GetSection(sectionGroup, sectionName), ClientSettingsSection)
                If section Is Nothing Then
                    Throw New Exception(String.Format("Cannot get section '{0}'", sectionName))
                End If
                Dim found As Boolean = False
                ' Set .Value in existing setting
                For Each setting As SettingElement In section.Settings
                    If setting.Name = propertyName Then
                        Trace.TraceInformation("CustomSetupAction::SaveSetting | Set setting '{0}'='{1}'", setting.Name, propertyValue)
                        If Not String.IsNullOrEmpty(propertyValue) Then
                            setting.Value.ValueXml.InnerText = propertyValue
                        Else
                            setting.Value = New SettingValueElement()
                            setting.Value.ValueXml = (New XmlDocument()).CreateElement("value")
                        End If
                        found = True
                        Exit For
                    End If
                Next
                ' If setting not found try to create
                If Not found Then
                    ' Adding is wrapped separately so that a failure here leaves found False and
                    ' ends in the 'Cannot find setting' warning instead of the outer handler.
                    Try
                        Trace.TraceWarning("CustomSetupAction::SaveSetting | Create setting '{0}'", propertyName)
                        Dim newSetting As New SettingElement(propertyName, SettingsSerializeAs.String)
                        With newSetting
                            .Value = New SettingValueElement()
                            .Value.ValueXml = (New XmlDocument()).CreateElement("value")
                            If Not String.IsNullOrEmpty(propertyValue) Then
                                .Value.ValueXml.InnerText = propertyValue
                            End If
                        End With
                        ' Added to the in-memory section only; it reaches disk through the Save
                        ' call below.
                        section.Settings.Add(newSetting)
                        found = True
                    Catch exception As Exception
                        Trace.TraceError("CustomSetupAction::SaveSetting | {0}", exception.Message)
                    End Try
                End If

                If found Then
                    Trace.TraceInformation("CustomSetupAction::SaveSetting | Saving configuration ...")
                    ' Need to set ForceSave explicitly otherwise nothing will be written to XML
                    section.SectionInformation.ForceSave = True
                    ' Modified mode writes the changed sections, and False does not force
                    ' unchanged sections to be written.
                    configuration.Save(ConfigurationSaveMode.Modified, False)
                    Trace.TraceInformation("CustomSetupAction::SaveSetting | ... done")
                Else
                    Trace.TraceWarning("CustomSetupAction::SaveSetting | Cannot find setting '{0}'", propertyName)
                End If
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::SaveSetting | {0}", exception.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Updates an existing named connection string and saves the file. An entry that is not
        ''' present is not created; the failure is only traced.
        ''' </summary>
        Public Shared Sub SaveConnectionString(applicationPath As String, applicationName As String, connectionName As String, connectionString As String)
            Dim configuration As System.Configuration.Configuration = Nothing
            Dim connectionStringsSection As ConnectionStringsSection = Nothing
            Dim connectionStringSettings As ConnectionStringSettings = Nothing
            Try
                configuration = GetConfiguration(applicationPath, applicationName)
                If configuration Is Nothing Then
                    Throw New Exception(String.Format("Cannot get configuration. Path: '{0}'; Application: '{1}'", applicationPath, applicationName))
                End If
                connectionStringsSection = configuration.ConnectionStrings
                If connectionStringsSection Is Nothing Then
                    Throw New Exception("Cannot get ConnectionStringsSection.")
                End If
                connectionStringSettings = connectionStringsSection.ConnectionStrings(connectionName)
                If connectionStringSettings Is Nothing Then
                    Throw New Exception(String.Format("Cannot get connection: '{0}'", connectionName))
                End If
                Trace.TraceInformation("CustomSetupAction::SaveConnectionString | Set connection string '{0}'", connectionName)
                connectionStringSettings.ConnectionString = connectionString
                Trace.TraceInformation("CustomSetupAction::SaveConnectionString | Saving configuration ...")
                configuration.Save(ConfigurationSaveMode.Modified, False)
                Trace.TraceInformation("CustomSetupAction::SaveConnectionString | ... done")
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::SaveConnectionString | {0}", exception.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Instance shortcut that reads from the folder and executable resolved by the constructor.
        ''' </summary>
        Public Function GetConnectionString(connectionName As String) As String
            Return Configuration.GetConnectionString(AppPath, AppName, connectionName)
        End Function

        ''' <summary>
        ''' Returns the named connection string, or an empty string when the file, the section or
        ''' the entry cannot be found, so an empty result does not tell which step failed.
        ''' </summary>
        Public Shared Function GetConnectionString(applicationPath As String, applicationName As String, connectionName As String) As String
            Dim configuration As System.Configuration.Configuration = Nothing
            Dim connectionStringsSection As ConnectionStringsSection = Nothing
            Dim connectionStringSettings As ConnectionStringSettings = Nothing
            Try
                configuration = GetConfiguration(applicationPath, applicationName)
                If configuration Is Nothing Then
                    Throw New Exception(String.Format("Cannot get configuration. Path: '{0}'; Application: '{1}'", applicationPath, applicationName))
                End If
                connectionStringsSection = configuration.ConnectionStrings
                If connectionStringsSection Is Nothing Then
                    Throw New Exception("Cannot get ConnectionStringsSection.")
                End If
                connectionStringSettings = connectionStringsSection.ConnectionStrings(connectionName)
                If connectionStringSettings Is Nothing Then
                    Throw New Exception(String.Format("Cannot get connection: '{0}'", connectionName))
                End If
                Trace.TraceInformation("CustomSetupAction::GetConnectionString | Connection string '{0}' found", connectionName)
                Return connectionStringSettings.ConnectionString
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::GetConnectionString | {0}", exception.Message)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Reads the text of the first setting named propertyName in the given
        ''' ClientSettingsSection. A missing setting and any failure both give String.Empty, which
        ''' cannot be told apart from a setting stored as empty.
        ''' </summary>
        Public Shared Function GetAppSetting(sectionGroupName As String, sectionName As String, applicationPath As String, applicationName As String, propertyName As String) As String
            Dim result As String = String.Empty
            Dim configuration As System.Configuration.Configuration = Nothing
            Dim sectionGroup As ConfigurationSectionGroup = Nothing
            Dim section As ClientSettingsSection = Nothing

            Try
                configuration = GetConfiguration(applicationPath, applicationName)
                If configuration Is Nothing Then
                    Throw New Exception(String.Format("Cannot get configuration. Path: '{0}'; Application: '{1}'", applicationPath, applicationName))
                End If
                sectionGroup = GetSectionGroup(configuration, sectionGroupName)
                If sectionGroup Is Nothing Then
                    Throw New Exception(String.Format("Cannot get section group '{0}'", sectionGroupName))
                End If
                section = DirectCast(GetSection(sectionGroup, sectionName), ClientSettingsSection)
                If section Is Nothing Then
                    Throw New Exception(String.Format("Cannot get section '{0}'", sectionName))
                End If
                Dim found As Boolean = False
                ' Only the first setting with a matching name is read, the same one SaveAppSetting
                ' would update.
                For Each setting As SettingElement In section.Settings
                    If setting.Name = propertyName Then
                        Trace.TraceInformation("CustomSetupAction::GetAppSetting | Setting '{0}' found - value='{1}'", setting.Name, setting.Value.ValueXml.InnerText)
                        result = setting.Value.ValueXml.InnerText
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Trace.TraceWarning("CustomSetupAction::GetAppSetting | Cannot find setting '{0}'", propertyName)
                End If
            Catch exception As Exception
                Trace.TraceError("CustomSetupAction::GetAppSetting | {0}", exception.Message)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' The numeric values matter only through GetProductById, which maps product ids onto these
        ''' members. Unknown is 0 and is what an unmatched id yields.
        ''' </summary>
        Public Enum ProductEnum
            Unknown = 0
            EasySuccess = 1
            DialogCenterSupervisor = 2
            DialogCenterAgent = 3
            AgentPanel = 4
            Unified = 5
            UnifiedClient = 6
            EasyFaxPrinter = 7
            EasyFax = 8
            Sync = 9
            ServerAdministrator = 10
        End Enum

        ''' <summary>
        ''' Builds the configuration from an explicit product. AppPath is always the entry
        ''' assembly's folder. AppName starts as that assembly's file name and is replaced by
        ''' InitByProduct for products it knows. Passing Unknown makes the product be derived from
        ''' productId instead.
        ''' </summary>
        Public Sub New(product As ProductEnum, productId As Integer)
            Trace.TraceInformation("Configuration::Configuration |  ProductId: '{0}'; Product: '{1}'", productId, product.ToString())

            _productId = productId
            Dim entryAssembly As Assembly = GetAssembly()
            executingAssembly = New FileInfo(entryAssembly.Location)
            Trace.TraceInformation("Configuration::Configuration |  ProductId: '{0}'; Assembly is '{1}'", productId, executingAssembly)
            _appPath = executingAssembly.DirectoryName
            _appName = executingAssembly.Name

            ' Any value other than Unknown ignores productId for choosing the product, though the
            ' id is still stored.
            If product = ProductEnum.Unknown Then
                product = GetProductById(productId)
            End If
            InitByProduct(product)
            ' Re-points executingAssembly at the product executable. For example, folder C:\App
            ' with product Sync gives C:\App\TS_Sync2.exe, which the setup methods hand to the
            ' elevated relaunch.
            executingAssembly = New FileInfo(Path.Combine(executingAssembly.DirectoryName, _appName))
            Trace.TraceInformation("Configuration::Configuration | Assembly is '{0}'", executingAssembly)
        End Sub

        ''' <summary>
        ''' Builds the configuration from a product id, with optional overrides for folder and
        ''' executable name. Empty arguments fall back to the entry assembly's folder and file name.
        ''' The product is always derived from productId, and InitByProduct then overwrites an
        ''' explicit appName for every product whose case sets a name.
        ''' </summary>
        Public Sub New(productId As Integer, Optional appPath As String = "", Optional appName As String = "")
            Trace.TraceInformation("Configuration::Configuration | ProductId: '{0}'; AppPath: '{1}'; AppName: '{2}'", productId, appPath, appName)

            _productId = productId
            Dim entryAssembly As Assembly = GetAssembly()
            executingAssembly = New FileInfo(entryAssembly.Location)
            Trace.TraceInformation("Configuration::Configuration | ProductId: '{0}'; Assembly is '{1}'", productId, executingAssembly)
            If String.IsNullOrEmpty(appPath) Then
                _appPath = executingAssembly.DirectoryName
            Else
                _appPath = appPath
            End If
            If String.IsNullOrEmpty(appName) Then
                _appName = executingAssembly.Name
            Else
                _appName = appName
            End If
            InitByProduct(GetProductById(productId))
            ' Uses the entry assembly's folder, not an overriding appPath, so the elevation target
            ' can lie in a different folder than AppPath.
            executingAssembly = New FileInfo(Path.Combine(executingAssembly.DirectoryName, _appName))
            Trace.TraceInformation("Configuration::Configuration | Assembly is '{0}'", executingAssembly)
        End Sub

        ''' <summary>
        ''' Sets the executable name, the settings section group and the section, and for some
        ''' products the activation subkey. EasyFax matches a case but sets nothing. Unknown reaches
        ''' Case Else, which only traces a warning. In both cases the values from the constructor
        ''' stay.
        ''' </summary>
        Private Sub InitByProduct(product As ProductEnum)
            _product = product
            Select Case _product
                Case ProductEnum.AgentPanel
                    _appName = "TS-AgentPanel.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_AgentPanel.My.MySettings"
                Case ProductEnum.DialogCenterAgent
                    _appName = "TS_TALVAVAN_net.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_TALVAVAN_net.My.MySettings"
                    _activationSubKeyName = "TS_TALVAVAN" + "\License"
                Case ProductEnum.DialogCenterSupervisor
                    _appName = "TS_CCS_net.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_CCS_net.My.MySettings"
                    _activationSubKeyName = "TS_CCS" + "\License"
                Case ProductEnum.EasyFax
                Case ProductEnum.EasySuccess
                    _appName = "TS_EasySuccess.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_EasySuccess.My.MySettings"
                    _activationSubKeyName = "TS_EasySuccess" + "\License"
                Case ProductEnum.ServerAdministrator
                    _appName = "TS_ServerAdministrator.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_ServerAdministrator.My.MySettings"
                Case ProductEnum.Sync
                    _appName = "TS_Sync2.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_Sync.My.MySettings"
                Case ProductEnum.Unified
                    _appName = "TS-UnifiedService.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_Unified.Properties.Settings"
                Case ProductEnum.EasyFaxPrinter
                    _appName = "TS-UnifiedPrintJobUpload.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_UnifiedPrintJobUpload.Properties.Settings"
                Case ProductEnum.UnifiedClient
                    _appName = "TS-UnifiedClient.exe"
                    _sectionGroup = "applicationSettings"
                    _section = "TS_UnifiedClient.My.MySettings"
                Case Else
                    Trace.TraceWarning("Configuration::InitByProduct | Unconfigured product: {0}", _product.ToString())
            End Select
        End Sub

        ''' <summary>
        ''' Maps known numeric product ids to products; several ids can map to the same product. For
        ''' an unmatched id, Nothing converts to the enum's default, Unknown.
        ''' </summary>
        Private Function GetProductById(productId As Integer) As ProductEnum
            Select Case productId
                Case 26593
                    Return ProductEnum.DialogCenterSupervisor
                Case 27239, 27307, 27308
                    Return ProductEnum.EasySuccess
                Case 28575
                    Return ProductEnum.AgentPanel
                Case 26587, 27621, 27622
                    Return ProductEnum.DialogCenterAgent
                Case 27491, 27492
                    Return ProductEnum.Unified
                Case 26590
                    Return ProductEnum.EasyFax
                Case 26772, 28857
                    Return ProductEnum.Sync
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Prefers the entry assembly and falls back to the assembly containing this code when
        ''' GetEntryAssembly returns Nothing, so the constructors always get a location to work
        ''' from.
        ''' </summary>
        Private Function GetAssembly() As Assembly
            Trace.TraceInformation("Configuration::Configuration | Try to get entry assembly ...")
            Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
            If entryAssembly Is Nothing Then
                Trace.TraceInformation("Configuration::Configuration | Try to get executing assembly ...")
                entryAssembly = Assembly.GetExecutingAssembly()
            End If
            Return entryAssembly
        End Function

        ''' <summary>
        ''' These instance wrappers bind the shared methods to the section group, section, folder
        ''' and executable resolved by the constructor.
        ''' </summary>
        Public Sub SaveAppSetting(propertyName As String, propertyValue As String)
            SaveAppSetting(SectionGroup, Section, AppPath, AppName, propertyName, propertyValue)
        End Sub

        Public Sub SaveConnectionString(connectionName As String, connectionString As String)
            SaveConnectionString(AppPath, AppName, connectionName, connectionString)
        End Sub

        Public Function GetAppSetting(propertyName As String) As String
            Return GetAppSetting(SectionGroup, Section, AppPath, AppName, propertyName)
        End Function
#Region "Database setup"
        ''' <summary>
        ''' Determines a database connection string, optionally lets the user edit it, and stores it
        ''' where the current product keeps it. From lowest to highest precedence: the dialog's
        ''' default, the product's stored value, the item argument, then the dialog result. Without
        ''' a user interface the value is saved unconditionally; with one, only after OK. Returns
        ''' the dialog result, or None when no dialog ran.
        ''' </summary>
        Public Function DatabaseSetup(item As String, showUserInterface As Boolean) As DialogResult
            Dim result As DialogResult = DialogResult.None
            ' A run with a user interface needs elevation. A non-elevated process therefore hands
            ' the same item to UacHelper.StartElevatedProcess for the product executable and
            ' returns None without changing anything itself.
            If showUserInterface AndAlso Not UacHelper.IsProcessElevated Then
                UacHelper.StartElevatedProcess(executingAssembly.FullName, item)
                Return result
            End If
            Trace.TraceInformation(item)

            ' This default stays for DialogCenterAgent, AgentPanel and any product without a case
            ' below.
            Dim connectionString As String = MSSQLDatabaseSetupDialog.DefaultMachineConnectionString

            ' Get connection string from configuration file/registry
            Select Case Product
                Case ProductEnum.DialogCenterSupervisor
                    ' DialogCenterSupervisor, Sync and ServerAdministrator read the setting named
                    ' 'ConnectionString' from their settings section.
                    connectionString = GetAppSetting("ConnectionString")
                Case ProductEnum.Sync
                    connectionString = GetAppSetting("ConnectionString")
                    ' Set user and password
                    Dim connectionStringBuilder As New SqlClient.SqlConnectionStringBuilder(connectionString)
                    Dim userName As String = GetAppSetting("ConnectionUserName")
                    Dim password As String = GetAppSetting("ConnectionPassword")
                    ' A leading '#' marks an encrypted password, matching how the save path below
                    ' writes it. If decryption fails, the error is logged and the raw stored text,
                    ' including '#', is kept.
                    If Not String.IsNullOrEmpty(password) AndAlso password.StartsWith("#") Then
                        Try
                            password = Cryptography.Decrypt(password.Substring(1), Nothing).Trim()
                        Catch ex As Exception
                            Logging.TraceError(ex)
                        End Try
                    End If

                    ' Credentials are put into the string only when both are present and the
                    ' stored string does not use integrated security.
                    If Not String.IsNullOrEmpty(userName) AndAlso Not String.IsNullOrEmpty(password) Then
                        If Not connectionStringBuilder.IntegratedSecurity Then
                            connectionStringBuilder.UserID = userName
                            connectionStringBuilder.Password = password
                        End If
                    End If
                    connectionString = connectionStringBuilder.ConnectionString
                Case ProductEnum.ServerAdministrator
                    connectionString = GetAppSetting("ConnectionString")
                Case ProductEnum.EasySuccess
                    connectionString = CStr(EasySuccessGetConnectionString())
                Case ProductEnum.Unified
                    ' Unified reads a named entry from connectionStrings instead of an application
                    ' setting.
                    connectionString = GetConnectionString("TS_Unified.Properties.Settings.TS_UnifiedConnectionString")
                Case ProductEnum.DialogCenterAgent
                Case ProductEnum.AgentPanel
            End Select

            ' The 'DBSETUP=' prefix is matched case-insensitively and its eight characters are cut
            ' off, so 'dbsetup=Data Source=srv' yields 'Data Source=srv'. A prefix with a blank
            ' remainder keeps the stored value; any other non-empty item replaces the value as a
            ' whole.
            If item.ToUpper().StartsWith("DBSETUP=") Then
                Dim connectionStringFromArg_DBSETUP As String = item.Substring(8)
                If Not String.IsNullOrEmpty(connectionStringFromArg_DBSETUP.Trim()) Then
                    connectionString = connectionStringFromArg_DBSETUP
                End If
            Else
                If Not String.IsNullOrEmpty(item) Then
                    connectionString = item
                End If
            End If

            Dim updateConnectionString As Boolean = False
            If showUserInterface Then
                ' Ask for database
                Dim dialog As New MSSQLDatabaseSetupDialog(connectionString, "")
                ' The dialog is seeded with the chosen string, and its ConnectionString is taken
                ' over only on OK.
                result = dialog.ShowDialog()
                If result = DialogResult.OK Then
                    connectionString = dialog.ConnectionString
                    updateConnectionString = True
                End If
            Else
                ' Non-interactive runs save whatever the lookup and the item produced, even when
                ' that is only the default.
                updateConnectionString = True
            End If

            If updateConnectionString Then
                ' Save connection string
                Select Case Product
                    Case ProductEnum.DialogCenterSupervisor
                                ' UpdateMsiProperty returns False without changes when
                                ' WiRunSQL.vbs or an .msi is missing; the config file is written
                                ' either way.
                                UpdateMsiProperty("CONNECTIONSTRING", connectionString)
                                SaveAppSetting("ConnectionString", connectionString)
                    Case ProductEnum.Sync
                                ' Splits credentials out: user and password go into their own
                                ' settings, and the password is always encrypted and prefixed with
                                ' '#', even when empty. The connection string is then saved
                                ' without them, the reverse of the read path above, which puts
                                ' them back in.
                                Dim connectionStringBuilder As New SqlClient.SqlConnectionStringBuilder(connectionString)
                                ' Save user and password to settings file
                                SaveAppSetting("ConnectionUserName", connectionStringBuilder.UserID)
                                SaveAppSetting("ConnectionPassword", String.Format("#{0}", Cryptography.Encrypt(connectionStringBuilder.Password, Nothing)))
                                ' Remove user and password from connection string
                                connectionStringBuilder.UserID = ""
                                connectionStringBuilder.Password = ""
                                connectionString = connectionStringBuilder.ConnectionString
                                UpdateMsiProperty("CONNECTIONSTRING", connectionString)
                                SaveAppSetting("ConnectionString", connectionString)
                    Case ProductEnum.ServerAdministrator
                                UpdateMsiProperty("CONNECTIONSTRING", connectionString)
                                SaveAppSetting("ConnectionString", connectionString)
                    Case ProductEnum.EasySuccess
                                UpdateMsiProperty("CONNECTIONSTRING", connectionString)
                                ' EasySuccess keeps its connection string in TS_Parameter_data.xml
                                ' instead of the config file.
                                EasySuccessSaveConnectionString(connectionString)
                    Case ProductEnum.Unified
                                UpdateMsiProperty("CONNECTIONSTRING", connectionString)
                                ' Save connection string in both settings
                                SaveConnectionString("TS_Unified.Properties.Settings.TS_UnifiedConnectionString", connectionString)
                                SaveConnectionString("TS_Unified.Properties.Settings.IVRConnectionString", connectionString)
                                SaveConnectionString("LocalSqlServer", connectionString)
                                ' Save connection string in TS-UnifiedConfigurator.exe.config if exists
                                Dim unifiedConfiguratorAppName As String = "TS-UnifiedConfigurator.exe"
                                ' The configurator's config is touched only when its executable
                                ' sits in AppPath; otherwise GetConfiguration would reject it and
                                ' trace an error.
                                If System.IO.File.Exists(System.IO.Path.Combine(AppPath, unifiedConfiguratorAppName)) Then
                                    SaveConnectionString(AppPath, unifiedConfiguratorAppName, "TS_Unified.Properties.Settings.TS_UnifiedConnectionString", connectionString)
                                End If
                    Case ProductEnum.DialogCenterAgent
                    Case ProductEnum.AgentPanel
                End Select
            End If
            Return result
        End Function
#End Region

#Region "TCP-Server setup"
        ''' <summary>
        ''' Same flow as DatabaseSetup for a TCP server name and port: read the product's stored
        ''' values, optionally edit them in a dialog, then write them to the MSI properties SERVER
        ''' and PORT and to the product's settings. Products without a case show localhost:8999 in
        ''' the dialog and save nothing.
        ''' </summary>
        Public Sub TcpServerSetup(item As String, showUserInterface As Boolean)
            If showUserInterface AndAlso Not UacHelper.IsProcessElevated Then
                UacHelper.StartElevatedProcess(executingAssembly.FullName, item)
                Return
            End If
            Trace.TraceInformation(item)

            Dim server As String = "localhost"
            Dim port As Integer = 8999

            ' Get values from configuration file/registry
            Select Case Product
                Case ProductEnum.EasySuccess
                    server = GetAppSetting("TS_Sync_Name")
                    ' TryParse sets port to 0 when the setting is missing or not numeric, and the
                    ' next line turns that into the default. Unlike the other products, an empty
                    ' server name is kept here.
                    Integer.TryParse(GetAppSetting("TS_Sync_Port"), port)
                    If port = 0 Then port = 8999

                Case ProductEnum.DialogCenterAgent, ProductEnum.AgentPanel
                    server = GetAppSetting("ServerName")
                    Integer.TryParse(GetAppSetting("ServerPort"), port)
                    If port = 0 Then port = "8999"
                    If String.IsNullOrEmpty(server) Then server = "localhost"

                Case ProductEnum.ServerAdministrator
                    server = GetAppSetting("ServerName")
                    Integer.TryParse(GetAppSetting("ServerPort"), port)
                    If port = 0 Then port = "8999"
                    If String.IsNullOrEmpty(server) Then server = "localhost"

                Case ProductEnum.UnifiedClient
                    server = GetAppSetting("ServerName")
                    Integer.TryParse(GetAppSetting("ServerPort"), port)
                    ' UnifiedClient defaults to 9000 instead of 8999.
                    If port = 0 Then port = "9000"
                    If String.IsNullOrEmpty(server) Then server = "localhost"

                Case ProductEnum.DialogCenterSupervisor
                Case ProductEnum.Unified
            End Select

            Dim updateValues As Boolean = False
            ' Ask for value
            If showUserInterface Then
                Dim dialog As New TCPServerSetupDialog(server, port)
                ' Values are taken and saved only when the dialog returns OK; without a user
                ' interface the stored or default values are written back as they are.
                If dialog.ShowDialog() = DialogResult.OK Then
                    server = dialog.Server
                    port = CInt(dialog.Port)
                    updateValues = True
                End If
            Else
                updateValues = True
            End If
            If updateValues Then
                ' Save value to configuration file/registry
                Select Case Product
                    Case ProductEnum.EasySuccess
                        UpdateMsiProperty("SERVER", server)
                        UpdateMsiProperty("PORT", port)

                        SaveAppSetting("TS_Sync_Name", server)
                        SaveAppSetting("TS_Sync_Port", port)
                    Case ProductEnum.DialogCenterAgent, ProductEnum.AgentPanel
                        UpdateMsiProperty("SERVER", server)
                        UpdateMsiProperty("PORT", port)
                        SaveAppSetting("ServerName", server)
                        SaveAppSetting("ServerPort", port)
                    Case ProductEnum.ServerAdministrator
                        UpdateMsiProperty("SERVER", server)
                        UpdateMsiProperty("PORT", port)
                        SaveAppSetting("ServerName", server)
                        SaveAppSetting("ServerPort", port)
                    Case ProductEnum.UnifiedClient
                        UpdateMsiProperty("SERVER", server)
                        UpdateMsiProperty("PORT", port)
                        SaveAppSetting("ServerName", server)
                        SaveAppSetting("ServerPort", port)
                    Case ProductEnum.DialogCenterSupervisor
                    Case ProductEnum.Unified
                End Select
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Replaces every Value element of a TS_PARAMETER entry whose text starts with 'Data
        ''' Source' with a new Value element holding connectionstring, then saves the file. Nothing
        ''' happens when the file is absent. When no element matches, the file is still rewritten.
        ''' </summary>
        Private Sub EasySuccessSaveConnectionString(connectionstring As String)
            Dim configFilePath As String = String.Format("{0}\TS_Parameter_data.xml", AppPath)
            If System.IO.File.Exists(configFilePath) Then
                Trace.TraceInformation("CustomSetupAction::Install | File '{0}' found", configFilePath)
                Try
                    Dim fileDoc As New System.Xml.XmlDocument()
                    ' With no XmlResolver, external DTDs or entities referenced by the file are
                    ' not fetched while loading.
                    fileDoc.XmlResolver = Nothing
                    fileDoc.Load(configFilePath)
                    Dim xpathexpression As String = "//TS_PARAMETER/Value[starts-with(.,'Data Source')]"
                    Trace.TraceInformation("CustomSetupAction::Install | Get nodes by '{0}'", xpathexpression)
                    Dim oldNodes As System.Xml.XmlNodeList = fileDoc.SelectNodes(xpathexpression)
                    Trace.TraceInformation("CustomSetupAction::Install | {0} node(s) found", oldNodes.Count)
                    ' Each match is swapped for a freshly created element, so attributes on the
                    ' old Value element are not carried over.
                    For Each oldNode As XmlElement In oldNodes
                        Dim newNode As System.Xml.XmlElement = fileDoc.CreateElement("Value")
                        newNode.InnerText = connectionstring
                        oldNode.ParentNode.ReplaceChild(newNode, oldNode)
                    Next
                    Trace.TraceInformation("CustomSetupAction::Install | Save file '{0}'", configFilePath)
                    fileDoc.Save(configFilePath)
                Catch exception As Exception
                    Trace.TraceError("CustomSetupAction::Install | {0}", exception.Message)
                End Try
            Else
                Trace.TraceInformation("CustomSetupAction::Install | File '{0}' not found", configFilePath)
            End If
        End Sub

        ''' <summary>
        ''' Reads the connection string from the Value of the TS_PARAMETER whose Parameter is
        ''' 'ConnectionSting1' in TS_Parameter_data.xml. When several match, the last one wins. With
        ''' no file, no match or a parse error, the dialog's default is returned. The result is
        ''' typed Object, so callers convert it, as DatabaseSetup does with CStr.
        ''' </summary>
        Public Function EasySuccessGetConnectionString() As Object
            Dim connectionstring As String = MSSQLDatabaseSetupDialog.DefaultMachineConnectionString
            Dim configFilePath As String = String.Format("{0}\TS_Parameter_data.xml", AppPath)
            If System.IO.File.Exists(configFilePath) Then
                Trace.TraceInformation("CustomSetupAction::Install | File '{0}' found", configFilePath)
                Try
                    Dim fileDoc As New System.Xml.XmlDocument()
                    fileDoc.XmlResolver = Nothing
                    fileDoc.Load(configFilePath)
                    Dim xpathexpression As String = "/DocumentElement/TS_PARAMETER[./Parameter=""ConnectionSting1""]/Value"
                    Trace.TraceInformation("CustomSetupAction::Install | Get nodes by '{0}'", xpathexpression)
                    Dim nodes As System.Xml.XmlNodeList = fileDoc.SelectNodes(xpathexpression)
                    Trace.TraceInformation("CustomSetupAction::Install | {0} node(s) found", nodes.Count)
                    For Each node As XmlElement In nodes
                        connectionstring = node.InnerText
                    Next
                Catch exception As Exception
                    Trace.TraceError("CustomSetupAction::Install | {0}", exception.Message)
                End Try
            Else
                Trace.TraceInformation("CustomSetupAction::Install | File '{0}' not found", configFilePath)
            End If
            Return connectionstring
        End Function

        ''' <summary>
        ''' Writes a value into the Property table of an .msi in AppPath through the Windows
        ''' Installer COM API. It runs only when WiRunSQL.vbs and an .msi are present, and returns
        ''' True only after the change is committed. The UPDATE changes an existing row only; a
        ''' property that is not already in the table is not added.
        ''' </summary>
        Friend Function UpdateMsiProperty(name As String, value As String) As Boolean
            Dim result As Boolean = False
            If Not File.Exists(WiRunSQL) Then
                Return result
            End If
            Dim msiFilename As String = ""
            Dim msiFiles As String() = System.IO.Directory.GetFiles(AppPath, "*.msi")
            ' Directory.GetFiles returns full paths. Only the first entry is used, so with several
            ' packages the choice follows the order GetFiles returns.
            For Each location As String In msiFiles
                msiFilename = location
                Exit For
            Next
            If String.IsNullOrEmpty(msiFilename) Then
                Return result
            End If
            Dim installer As Object = Nothing
            Dim database As Object = Nothing
            Dim view As Object = Nothing
            Try
                installer = CreateObject("WindowsInstaller.Installer")
                ' Path.Combine returns msiFilename unchanged because it is already rooted. Mode 1
                ' opens the database in transact mode, so nothing is written until Commit below.
                database = installer.OpenDatabase(System.IO.Path.Combine(AppPath, msiFilename), 1)
                view = database.OpenView("UPDATE Property SET Value=? WHERE Property=?")
                ' Record fields follow the order of the '?' markers: field 1 is the new value and
                ' field 2 the property name, and Nothing is passed as empty text.
                Dim record As Object = installer.CreateRecord(2)
                record.StringData(1) = If(value, String.Empty)
                record.StringData(2) = If(name, String.Empty)
                view.Execute(record)
                view.Close()
                database.Commit()
                result = True
            Catch exception2 As Exception
                Trace.TraceError(exception2.Message)
            Finally
                ' Released in reverse order of creation, whether or not the update succeeded.
                ReleaseComObject(view)
                ReleaseComObject(database)
                ReleaseComObject(installer)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Skips Nothing and non-COM objects, since Marshal.ReleaseComObject throws for objects
        ''' that are not COM wrappers.
        ''' </summary>
        Private Shared Sub ReleaseComObject(comObject As Object)
            If comObject IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(comObject)
            End If
        End Sub

        ''' <summary>
        ''' Builds the host name qualified with the machine's DNS domain. For example, host 'pc1' in
        ''' domain 'example.local' gives 'pc1.example.local', while 'PC1.Example.Local' is returned
        ''' as it is because the suffix check ignores case. Without a domain the bare host name is
        ''' returned, and if GetHostName fails, 'localhost'.
        ''' </summary>
        Public Shared Function GetLocalhostFQN() As String
            Dim dnsDomain As String = String.Empty
            Try
                dnsDomain = System.Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().DomainName
            Catch exception As Exception
                Trace.TraceError(exception.Message)
            End Try

            Dim hostName As String = "localhost"
            Try
                hostName = System.Net.Dns.GetHostName()
                If Not String.IsNullOrEmpty(dnsDomain) Then
                    ' The check includes the leading dot, so a host like 'mylocal' is still
                    ' qualified in domain 'local' instead of being taken as already suffixed.
                    If Not hostName.ToLowerInvariant().EndsWith("." + dnsDomain.ToLowerInvariant()) Then
                        hostName = hostName + "." + dnsDomain
                    End If
                End If
            Catch exception As Exception
                Trace.TraceError(exception.Message)
            End Try
            Return hostName
        End Function
    End Class
End Namespace
