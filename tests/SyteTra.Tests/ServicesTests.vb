Imports System.Threading
Imports SyteTra
Imports SyteTra.DB

''' <summary>
''' The services of the base library (logging, database, TCP, licensing, setup, updater,
''' mail, utilities, threads), called as the program parts call them.
''' </summary>
Public Class ServicesTests

    ''' <summary>
    ''' Each call makes a new folder named with a GUID in "N" format (32 hex digits, no hyphens), so
    ''' tests never share log, config or mail files. Nothing here deletes the folder afterwards.
    ''' </summary>
    Friend Shared Function NewTempFolder() As String
        Dim Folder = Path.Combine(Path.GetTempPath(), "ServicesTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Logs every level into a new temporary folder and installs the writer as the shared
    ''' Logging.LogWriter. Trace calls made later in the same test land there, and the writer set by
    ''' any earlier test is replaced.
    ''' </summary>
    Friend Shared Function NewLogWriter() As Log.TS_LogWriter
        Dim Writer As New Log.TS_LogWriter(NewTempFolder(), "Log_<Date>@", ".txt", "dd.MM.yyyy HH.mm.ss", 30, False, SourceLevels.All, True)
        Logging.LogWriter = Writer
        Return Writer
    End Function

    ''' <summary>
    ''' Binding to port 0 makes the operating system choose an unused port. The listener is stopped
    ''' at once so that the server under test can bind the same number itself.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
        Return Port
    End Function

    ''' <summary>
    ''' Polls Condition every 50 ms and calls DoEvents between polls, so Windows Forms timers and
    ''' UI-thread handlers keep running while the test waits. With Seconds = 10 that is at most
    ''' about 200 polls. The result is the condition's last value, so callers can either assert it
    ''' or ignore a timeout.
    ''' </summary>
    Friend Shared Function WaitFor(Condition As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Until
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        ' The condition is checked once more after the deadline, so a change that happened during
        ' the last sleep still counts.
        Return Condition()
    End Function

    ''' <summary>
    ''' Depth-first search in Controls order. Each child is tested before its own children are
    ''' searched, and the first control of type T wins. Returns Nothing when there is none.
    ''' </summary>
    Private Shared Function FindControl(Of T As Control)(Parent As Control) As T
        For Each C As Control In Parent.Controls
            If TypeOf C Is T Then Return CType(C, T)
            Dim Found = FindControl(Of T)(C)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

#Region "Logging"
    <Fact>
    Public Sub LoggingFiltersByLevelAndTheTraceViewerShowsTheMessages()
        Dim Folder = NewTempFolder()
        ' The writer filters at SourceLevels.Warning, so the Information message below is kept out
        ' of both the message list and the file.
        Dim Writer As New Log.TS_LogWriter(Folder, "Log_<Date>@", ".txt", "dd.MM.yyyy HH.mm.ss", 30, False, SourceLevels.Warning, True)
        Logging.LogWriter = Writer
        ' ListOfMessages is shared and still holds messages from earlier tests. Skip(Before) looks
        ' only at what this test added, and the one-element array shows that the information
        ' message was dropped.
        Dim Before = Logging.ListOfMessages.Count
        Logging.TraceInformation("Nur Information")
        Logging.TraceWarning("Leitung 2 besetzt", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
        Assert.Equal({"Leitung 2 besetzt"}, Logging.ListOfMessages.Skip(Before).Select(Function(m) m.MessageText).ToArray)

        ' Form_TraceViewer.Form is the viewer instance that Show has just opened. The test reads
        ' its controls and closes it in Finally.
        Form_TraceViewer.Show("Test")
        Dim Viewer = Form_TraceViewer.Form
        Try
            ' Letting the message loop run before the error is logged gives the viewer time to
            ' finish loading, so the new message reaches its tree.
            Application.DoEvents()
            Logging.TraceError("Fehler", "Verbindung verloren", New TimeoutException("Server"), Log.TraceMessage.DisplayTypes.Log_Only)
            Application.DoEvents()
            Dim Tree = FindControl(Of TreeView)(Viewer)
            ' The last node is the newest message, the error just logged. Selecting it is what
            ' makes ctlMessageView show that message's detail text.
            Tree.SelectedNode = Tree.Nodes(Tree.Nodes.Count - 1)
            Application.DoEvents()
            ' The text box inside the message view holds the message text together with the
            ' exception, which is formatted as type name and message.
            Dim Shown = FindControl(Of TextBox)(FindControl(Of ctlMessageView)(Viewer)).Text
            Assert.Contains("Verbindung verloren", Shown)
            Assert.Contains("System.TimeoutException: Server", Shown)
        Finally
            ' Closing in Finally keeps a failed assert from leaving the viewer open for the tests
            ' that follow.
            Viewer.Close()
        End Try
        ' Flush writes the buffered lines to disk before the file is read back.
        Writer.TextWriter.Flush()
        ' The folder is new, so Single requires exactly one log file matching "Log_*@.txt" and
        ' throws if the writer created none or more than one.
        Dim Text = File.ReadAllText(Directory.GetFiles(Folder, "Log_*@.txt").Single)
        ' Each line carries a level letter between bars: W for the warning and E for the error,
        ' followed by the text and then the exception.
        Assert.Contains("| W | Leitung 2 besetzt", Text)
        Assert.Contains("| E | Verbindung verloren | System.TimeoutException: Server", Text)
        Assert.DoesNotContain("Nur Information", Text)
    End Sub
#End Region

#Region "Database (ODBC branch, DSN written by .ci/db-setup)"
    <Fact>
    Public Sub OdbcConnectionReadsAndWritesRowsOfATable()
        Dim Con = DatabaseTests.OpenConnection("Kunden")
        Try
            ' NewTable creates a table with the given columns and returns its name T. Every
            ' statement below uses that name.
            Dim T = DatabaseTests.NewTable(Con, "(id integer primary key, name varchar(50))")

            ' The handler is bound to table T through TableName. Add returns a new row, whose
            ' fields are filled by column name, and Adding writes it. The direct select then
            ' checks the database itself, not the handler.
            Dim Handler As New DatabaseTests.Kunden With {.TableName = T, .ConnectionName = "Kunden"}
            Dim Row = Handler.Add()
            Row("id") = 1
            Row("name") = "Müller"
            Handler.Adding(Row)
            Assert.Equal("Müller", Con.ExecuteSingleCommand("select name from " & T))

            ' A grid bound through TS_GridHandler shows the row, and its save button writes an edit back.
            Using Form As New Form
                Dim Source As New BindingSource
                Dim Grid As New DataGridView With {.Dock = DockStyle.Fill, .DataSource = Source}
                Dim Navigator As New BindingNavigator(True)
                Dim Save As New ToolStripButton("Speichern")
                Navigator.Items.Add(Save)
                Form.Controls.AddRange({Grid, Navigator})
                ' A second handler is used for the grid, so the grid's rows come from a fresh load
                ' of the database rather than from the row object inserted above.
                Dim Loaded As New DatabaseTests.Kunden With {.TableName = T, .ConnectionName = "Kunden"}
                ' TS_GridHandler ties together the grid, the binding source, the navigator, the
                ' row handler and the save button. The click on Save further down relies on this
                ' wiring.
                Dim GridHandler As New TS_GridHandler(Grid, Source, Navigator, Loaded, Save)
                Form.Show()
                ' Load with an empty string returns the table's rows, here only the row inserted
                ' above. The first one is read through DBRowHandler's indexer.
                Dim Rows = GridHandler.Load("")
                Assert.Equal("Müller", CType(Rows(0), DBRowHandler)("name"))
                ' The grid builds its rows from the binding source only when the message loop
                ' runs, so the cell is read after DoEvents.
                Application.DoEvents()
                Assert.Equal("Müller", Grid.Rows(0).Cells("name").Value)
                ' The edit goes through the editing control, as typing would, and not straight
                ' into the data source.
                Grid.CurrentCell = Grid.Rows(0).Cells("name")
                Grid.BeginEdit(True)
                Grid.EditingControl.Text = "Meier"
                ' Mono's grid leaves the row edit open until the row is left; the binding source ends it.
                Grid.EndEdit()
                Source.EndEdit()
                ' The save click must carry the edited value into the database; the select
                ' afterwards checks the table itself.
                Save.PerformClick()
                Assert.Equal("Meier", Con.ExecuteSingleCommand("select name from " & T))
            End Using
            ' The table is dropped only after all asserts have passed. The connection is disposed
            ' in Finally either way.
            DBConnection.SqlExecuteNonQuery("drop table " & T, Con)
        Finally
            Con.Dispose()
        End Try
    End Sub
    <Fact>
    Public Sub OdbcConnectionOpensWithTheSavedEncryptedPasswordAndHidesIt()
        NewLogWriter()
        ' The connection string ends in an empty "pwd=". The password is handed over separately as
        ' "#" followed by Encrypt's output. The asserts below require the connection to open with
        ' it, and the displayed string to show asterisks in place of the password.
        Using Con As New DBConnection("Verschlüsselt", "DSN=" & DatabaseTests.DSN & ";pwd=", DBConnection.ConnectionTyps.ODBC, "sytetra", "#" & Security.Cryptography.Encrypt("sytetra"), False)
            Assert.True(Con.IsOpen)
            ' A query that returns the server's date proves that the connection really runs
            ' statements, not just that it is marked open.
            Assert.Equal(Date.Today, CDate(Con.ExecuteSingleCommand("select current_date")))
            Assert.Contains("pwd=********", Con.ConnectionStringBlindPassword)
            Assert.DoesNotContain("pwd=sytetra", Con.ConnectionStringBlindPassword)
        End Using
    End Sub
#End Region

#Region "Database setup dialog (SQL Server: T-SQL path)"
    <Fact>
    Public Sub MssqlDatabaseSetupDialogShowsTheConnectionString()
        ' The dialog takes the connection string and a caption. Data Source and Initial Catalog
        ' reappear in their own fields, as asserted below.
        Using Dialog As New MSSQLDatabaseSetupDialog("Data Source=sqlserver;Initial Catalog=Agent;Integrated Security=True", "Datenbank")
            Dialog.Show()
            Application.DoEvents()
            ' Controls.Find searches all nested controls. Single requires exactly one control with
            ' that name.
            Dim Field = Function(Name As String) Dialog.Controls.Find(Name, True).Single
            Assert.Equal({"sqlserver", "Agent"}, {Field("DatabaseServer").Text, Field("Databasename").Text})
            ' Windows authentication needs no user or password.
            Assert.False(Field("DatabaseUser").Enabled)
            Dialog.Close()
        End Using
    End Sub
#End Region

#Region "TCP"
    ''' <summary>Interpreter of the client side: the server's commands arrive by name.</summary>
    Public Class PanelInterpreter
        ''' <summary>
        ''' Records each SETSTATUS call as "Status/Reason". The test thread reads this list only
        ''' after Received has been signalled.
        ''' </summary>
        Public Calls As New List(Of String)
        ''' <summary>
        ''' An AutoResetEvent resets itself after each successful WaitOne, so the second wait in the
        ''' test needs a second SETSTATUS call.
        ''' </summary>
        Public Received As New AutoResetEvent(False)
        ''' <summary>
        ''' Returns the interpreter itself. The test expects the command "Agent.SETSTATUS
        ''' Pause;Mittag" to reach SETSTATUS through this property with Status "Pause" and Reason
        ''' "Mittag".
        ''' </summary>
        Public ReadOnly Property Agent As PanelInterpreter
            Get
                Return Me
            End Get
        End Property
        ''' <summary>
        ''' The arguments after the command name arrive split at ";". With "Bereit;" the reason is
        ''' empty, which gives the entry "Bereit/".
        ''' </summary>
        Public Function SETSTATUS(Sender As Object, Status As String, Reason As String) As String
            Calls.Add(Status & "/" & Reason)
            Received.Set()
            Return "STATUSOK " & Status
        End Function
    End Class

    <Fact>
    Public Sub ClientDispatchesServerCommandsByNameAndReconnectsAfterTheServerDrops()
        NewLogWriter()
        Dim Port = FreePort()
        Dim Server As New TCP.TCP_Server("127.0.0.1", Port)
        ' NewClient hands back the interpreter for each accepted connection through its ByRef
        ' parameter. Each server connection gets its own EchoInterpreter.
        AddHandler Server.NewClient, Sub(ByRef Interpreter As Object) Interpreter = New SyteTraTests.EchoInterpreter
        Server.Start()
        Dim Panel As New PanelInterpreter
        ' The client resolves incoming commands against InterpreterClass, so server commands end
        ' up as method calls on Panel.
        Dim Client As New TCP.TCP_Client With {.InterpreterClass = Panel}
        Dim Disconnects = 0
        ' Counts Disconnected events. The reconnect phase below needs at least one before the
        ' second server starts.
        AddHandler Client.Disconnected, Sub(s) Disconnects += 1
        Try
            Client.ConnectTCPClient("127.0.0.1", Port, 1000)
            ' The server lists a client before binding its socket, so the test waits for the bind.
            Assert.True(WaitFor(Function() Server.NbOfClients = 1 AndAlso Server.Clients(0).IsConnected, 10))
            ' SendToAll sends to every connected client; here there is only the one.
            Server.SendToAll("Agent.SETSTATUS Pause;Mittag")
            Assert.True(Panel.Received.WaitOne(10000))
            Assert.Equal({"Pause/Mittag"}, Panel.Calls.ToArray)

            ' The dropped server is noticed when the keep-alive (HELLO) can no longer be written.
            Server.Dispose()
            ' After the server has been disposed, the first writes can still succeed while the
            ' operating system buffers them. The loop keeps sending HELLO until a send reports
            ' failure.
            Dim SendFailed = False
            WaitFor(Function()
                        ' OrElse stops calling Send once a send has failed, and keeps SendFailed
                        ' True from then on.
                        SendFailed = SendFailed OrElse Not Client.Send("HELLO")
                        Return SendFailed
                    End Function, 10)
            Assert.True(SendFailed)
            Assert.True(WaitFor(Function() Disconnects > 0 AndAlso Not Client.IsConnected, 10))
            ' The new server binds the same port. The client is expected to reconnect by itself,
            ' so the wait below is longer than the others.
            Server = New TCP.TCP_Server("127.0.0.1", Port)
            AddHandler Server.NewClient, Sub(ByRef Interpreter As Object) Interpreter = New SyteTraTests.EchoInterpreter
            Server.Start()
            Assert.True(WaitFor(Function() Client.IsConnected AndAlso Server.NbOfClients = 1 AndAlso Server.Clients(0).IsConnected, 30))
            Server.SendToAll("Agent.SETSTATUS Bereit;")
            Assert.True(Panel.Received.WaitOne(10000))
            ' Panel.Calls still holds "Pause/Mittag", so only the last entry belongs to this
            ' command.
            Assert.Equal("Bereit/", Panel.Calls.Last)
        Finally
            ' In Finally, Server refers to the second server if the test got that far, otherwise
            ' to the first, already disposed one.
            Client.Dispose()
            Server.Dispose()
        End Try
    End Sub

#End Region

#Region "Licensing"
    <Fact>
    Public Sub LicensingStaysInForceAndTheLicenceServerRefusesActivation()
        NewLogWriter()
        ' CustomerID_Crypt derives an encrypted customer id from the number 123456. Both
        ' IsActivated and the manager use this form.
        Dim CID = New Licensing.LicInfo With {.CustomerID = 123456}.CustomerID_Crypt
        ' The local licence server listens on a free port and records every request in Requests,
        ' which is checked at the end.
        Using Stand_In As New LicenceServer.LicenceServer(FreePort())
            ' A customer id alone is no licence.
            Assert.Equal(Licensing.LicenseManager.ActivationModes.NotActivated, Licensing.LicenseManager.IsActivated(28575, CID))

            ' Both licence server URIs point to the local server, so activation never leaves this
            ' machine.
            Dim Manager As New Licensing.LicenseManager(28575, "TS_AgentPanel\License", CID)
            Manager.LicenceServerUri1 = Stand_In.Uri
            Manager.LicenceServerUri2 = Stand_In.Uri
            ' The test expects Check to return 0 for a customer id that has no activation.
            Assert.Equal(0, Manager.Check())

            Dim DaysLeft As String = Nothing, Result As String = Nothing
            ' Show_Wizzard blocks in a modal loop on this thread. A Windows Forms timer ticks
            ' inside that loop, which lets the test read the wizard and act on it. The first tick
            ' with the wizard open reads the days left and starts web activation. The next tick
            ' reads the error text, stops the timer and closes the wizard.
            Dim Timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       Dim Wizard = Application.OpenForms.OfType(Of WIZ_Activation).FirstOrDefault
                                       If Wizard Is Nothing Then Exit Sub
                                       If DaysLeft Is Nothing Then
                                           DaysLeft = Wizard.Controls.Find("Days_Left_Label", True).Single.Text
                                           Wizard.ActPerWeb()
                                       Else
                                           Result = Wizard.Controls.Find("ErrorMessage_TextBox", True).Single.Text
                                           Timer.Stop()
                                           Wizard.Close()
                                       End If
                                   End Sub
            Timer.Start()
            ' The test expects "-1" as the return value once the wizard has been closed without
            ' activation.
            Assert.Equal("-1", WIZ_Activation.Show_Wizzard(Manager))
            Timer.Dispose()
            Assert.Equal("44", DaysLeft)
            Assert.StartsWith("Validierungcode ungültig!", Result)
            ' Web activation has to have reached the local server with a query that starts with
            ' "?licenseRequest=".
            Assert.Contains(Stand_In.Requests, Function(q) q.StartsWith("?licenseRequest="))
        End Using
    End Sub
#End Region

#Region "Setup"
    ''' <summary>A program folder with the panel's exe and the default.config that the installer fills.</summary>
    Friend Shared Function NewProgramFolder() As String
        ' The exe is an empty file next to default.config. The config declares a single setting,
        ' ServerName, with an empty value. The install test expects TS-AgentPanel.exe.config to be
        ' created in this folder.
        Dim Folder = NewTempFolder()
        File.WriteAllText(Path.Combine(Folder, "TS-AgentPanel.exe"), "")
        File.WriteAllText(Path.Combine(Folder, "default.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections>" &
            "<sectionGroup name=""applicationSettings"" type=""System.Configuration.ApplicationSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"">" &
            "<section name=""TS_AgentPanel.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" requirePermission=""false"" />" &
            "</sectionGroup></configSections><applicationSettings><TS_AgentPanel.My.MySettings>" &
            "<setting name=""ServerName"" serializeAs=""String""><value /></setting>" &
            "</TS_AgentPanel.My.MySettings></applicationSettings></configuration>")
        Return Folder
    End Function

    <Fact>
    Public Sub SetupWritesTheInstallersAndTheDialogsServerIntoTheProgramsConfig()
        NewLogWriter()
        Dim Folder = NewProgramFolder()
        ' The installer's custom action takes the setup's parameters into the program's config.
        Dim Action As New Setup.CustomSetupAction
        ' The parameters as the setup hands them over (Mono's InstallContext does not parse "/KEY=value").
        Action.Context = New System.Configuration.Install.InstallContext()
        ' The key is the text before the first "=" and the value is everything after it, so values
        ' that contain "=" stay whole. For example, "SERVER=tsserver:9002" gives the key SERVER
        ' and the value "tsserver:9002".
        For Each P In {"ARTICLENR=28575", "TARGETDIR=" & Folder, "CID=ABCDEFGH", "SERVER=tsserver:9002", "LOGONTYPE=1"}
            Action.Context.Parameters.Add(P.Split("="c)(0), P.Substring(P.IndexOf("="c) + 1))
        Next
        Dim State As New Hashtable
        ' Install fills State. As asserted below, the port from "tsserver:9002" ends up there as
        ' the integer 9002.
        Action.Install(State)
        Assert.True(File.Exists(Path.Combine(Folder, "TS-AgentPanel.exe.config")))
        ' Configuration reads the config that was written for article 28575 in this folder. The
        ' test expects it to recognise the product as AgentPanel.
        Dim Config As New Setup.Configuration(28575, Folder)
        Assert.Equal(Setup.Configuration.ProductEnum.AgentPanel, Config.Product)
        ' The single SERVER value "tsserver:9002" is split into ServerName "tsserver" and
        ' ServerPort "9002".
        Assert.Equal("tsserver", Config.GetAppSetting("ServerName"))
        Assert.Equal("9002", Config.GetAppSetting("ServerPort"))
        Assert.Equal("ABCDEFGH", Config.GetAppSetting("CID"))
        Assert.Equal(9002, State("PORT"))

        ' With its dialog: the values shown are the saved ones, the ones applied are saved.
        Dim Shown As String = Nothing
        ' TcpServerSetup shows its dialog modally, so a timer on the UI thread drives it. The
        ' first tick that finds the dialog reads the values shown, types new ones and clicks
        ' Apply.
        Dim Timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler Timer.Tick, Sub()
                                   Dim Dialog = Application.OpenForms.OfType(Of TCP.TCPServerSetupDialog).FirstOrDefault
                                   If Dialog Is Nothing Then Exit Sub
                                   Timer.Stop()
                                   Shown = Dialog.Controls.Find("TextBoxServer", True).Single.Text & ":" & Dialog.Controls.Find("TextBoxPort", True).Single.Text
                                   Dialog.Controls.Find("TextBoxServer", True).Single.Text = "tsserver2"
                                   Dialog.Controls.Find("TextBoxPort", True).Single.Text = "9001"
                                   CType(Dialog.Controls.Find("ButtonApply", True).Single, Button).PerformClick()
                               End Sub
        Timer.Start()
        Config.TcpServerSetup("TCPSERVERSETUP", True)
        Timer.Dispose()
        ' The dialog opens with the values that the installer saved.
        Assert.Equal("tsserver:9002", Shown)
        Assert.Equal("tsserver2", Config.GetAppSetting("ServerName"))
        Assert.Equal("9001", Config.GetAppSetting("ServerPort"))
    End Sub

    <Fact>
    Public Sub UacHelperStartsTheProgramThroughTheElevationHelper()
        Dim Folder = NewTempFolder()
        Dim Marker = Path.Combine(Folder, "started")
        Dim Script = Path.Combine(Folder, "program.sh")
        ' The shell script only creates the marker file. chmod makes it executable, so the helper
        ' can start it directly.
        File.WriteAllText(Script, "#!/bin/sh" & vbLf & "touch '" & Marker & "'" & vbLf)
        Process.Start("chmod", "+x '" & Script & "'").WaitForExit()
        Dim Helper = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ElevationHelper.exe")
        ' The test expects the test process itself to count as elevated.
        Assert.True(Setup.UacHelper.IsProcessElevated)
        Setup.UacHelper.StartElevatedProcess(Helper, Script)
        ' The marker only appears if the script really ran. The start is asynchronous, hence the
        ' wait of up to 20 seconds.
        Assert.True(WaitFor(Function() File.Exists(Marker), 20))
    End Sub
#End Region

#Region "Mail"
    <Fact>
    Public Sub SmtpSendsAMessageThroughTheMailServer()
        NewLogWriter()
        Dim Folder = NewTempFolder()
        ' Port 0 lets the mail server choose a free port, which it exposes as Server.Port. The
        ' asserts below rely on it writing each received message as an .eml file into Folder.
        Using Server As New MailServer.MailServer(0, Folder)
            ' Two recipients in one string, separated by "; ". The X-Envelope-To header for the
            ' second address shows that the list was split into separate recipients.
            Dim Sent = SMTP.SendMail("127.0.0.1", Server.Port, SMTP.AuthenticationMethods.None, "", "", "panel@example.org",
                                     "agent1@example.org; agent2@example.org", "", "", "Rückruf", "Bitte Herrn Müller zurückrufen.", Nothing, False)
            Assert.True(Sent)
            ' Single requires exactly one .eml file, so both recipients share a single stored
            ' message.
            Dim Mail = File.ReadAllText(Directory.GetFiles(Folder, "*.eml").Single)
            Assert.Contains("X-Envelope-To: <agent2@example.org>", Mail)
            Assert.Contains("panel@example.org", Mail)
        End Using
        ' An empty host makes SendMail return False rather than throw.
        Assert.False(SMTP.SendMail("", 25, SMTP.AuthenticationMethods.None, "", "", "a@b.c", "d@e.f", "", "", "x", "y", Nothing, False))
    End Sub

    <Fact>
    Public Sub VCardIsWrittenAndReadBack()
        Dim FileName = Path.Combine(NewTempFolder(), "mueller.vcf")
        Dim Card As New vCard.Card With {.GivenName = "Hans", .Surname = "Müller", .CompanyName = "Müller GmbH", .BusinessPhone = "+49 30 123456",
                                         .EmailAddress1 = "hans@example.org"}
        Card.BusinessAddress = New vCard.Card.Address With {.Street = "Hauptstr. 1", .City = "Berlin", .PostalCode = "10115"}
        Card.SaveAs(FileName)
        ' As Outlook writes it, with CRLF line ends.
        File.WriteAllText(FileName, String.Join(vbCrLf, File.ReadAllLines(FileName)))
        ' The file was rewritten by joining ReadAllLines with CRLF, so Load has to read CRLF line
        ' ends. The join also drops the final line end.
        Dim Back As New vCard.Card
        Back.Load(FileName)
        Assert.Equal("Müller", Back.Surname)
        Assert.Equal("Hans", Back.GivenName)
        ' The phone number was saved with blanks and comes back without them.
        Assert.Equal("+4930123456", Back.BusinessPhone)
        Assert.Equal("Berlin", Back.BusinessAddress.City)
    End Sub

    <Fact>
    Public Sub VCardJoinsFoldedLinesAndKeepsTheNameFromLaterFields()
        ' Lines that begin with a blank continue the line before. "FN:Hans" plus " Müller" becomes
        ' "Hans Müller", so the blank becomes the separating space. A colon inside a continued
        ' value, as in " GmbH: Berlin", stays part of the value.
        Dim Text = "BEGIN:VCARD" & vbLf & "VERSION:2.1" & vbLf & "N:Müller;Hans" & vbLf & "FN:Hans" & vbLf & " Müller" & vbLf &
                   "ORG:Müller" & vbLf & " GmbH: Berlin" & vbLf & "NOTE:Rückruf;erbeten" & vbLf & "END:VCARD" & vbLf
        Dim Card As New vCard.Card
        ' Load also accepts a stream. The text is encoded as UTF-8 so the umlauts survive.
        Card.Load(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Text)))
        Assert.Equal("Müller", Card.Surname)
        Assert.Equal("Hans", Card.GivenName)
        Assert.Equal("Hans Müller", Card.DisplayName)
        Assert.Equal("Müller GmbH: Berlin", Card.CompanyName)
    End Sub
#End Region

#Region "Utilities"
    ''' <summary>
    ''' Values uses SerializableDictionary because XmlSerializer cannot write a type that implements
    ''' IDictionary, and the round trip below needs the dictionary entry.
    ''' </summary>
    Public Class Setting
        Public Name As String
        Public Values As New SerializableDictionary(Of String, Integer)
    End Class

    ''' <summary>
    ''' The Description attribute is read back by ReflectionHelper through the TextBox's data
    ''' binding to Name.
    ''' </summary>
    Public Class Agent
        <ComponentModel.Description("Name des Agenten")>
        Public Property Name As String = "Anna"
    End Class

    <Fact>
    Public Sub UtilitiesWorkThroughTheRegistryShellAndSerializers()
        NewLogWriter()
        Dim Folder = NewTempFolder()
        ' The value is written and read under the "Tests" key. A missing value returns the given
        ' default, here "leer".
        Registry.SetKey("Tests", "Port", 4711)
        Assert.Equal(4711, Registry.GetKey("Tests", "Port", 0))
        Assert.Equal("leer", Registry.GetKey("Tests", "Fehlt", "leer"))

        Dim Link = Path.Combine(Folder, "Panel.lnk")
        ' On this platform the shortcut file is text, and one of its lines is "TargetPath="
        ' followed by the target.
        ShortcutCreator.CreateShortcut(Link, "/opt/panel/TS-AgentPanel.exe", "-latency 15000", "", "Agent Panel", "/opt/panel", "")
        Assert.Contains("TargetPath=/opt/panel/TS-AgentPanel.exe", File.ReadAllLines(Link))

        Dim Secret = Security.Cryptography.Encrypt("geheim")
        Assert.NotEqual("geheim", Secret)
        ' Decrypt's result is compared after Trim, so trailing blanks do not count.
        Assert.Equal("geheim", Security.Cryptography.Decrypt(Secret).Trim)

        Dim S As New Setting With {.Name = "Leitungen"}
        S.Values.Add("Hotline", 3)
        ' The setting is serialised to a string and read back. The dictionary entry has to survive
        ' the round trip.
        Dim Back = CType(xml_Serializer.Deserializer(xml_Serializer.Serializer(S, True, ""), GetType(Setting), True), Setting)
        Assert.Equal(3, Back.Values("Hotline"))
        Assert.Equal(GetType(Setting).FullName, New Clipboard_Object(S).ClassName)

        Using Bmp As New Drawing.Bitmap(40, 20)
            ' A round trip through Base64 has to keep the 40 by 20 pixel size. Image_MaxSize is
            ' expected to return a 20 by 20 image for limits of 20 and 20.
            Dim Img = ImageHelper.GetImageFromBase64String(ImageHelper.GetBase64StringFromImage(Bmp))
            Assert.Equal(New Drawing.Size(40, 20), Img.Size)
            Assert.Equal(New Drawing.Size(20, 20), ImageHelper.Image_MaxSize(Img, 20, 20).Size)
        End Using
        ' 1 January 2026 is a Thursday, so it falls in ISO week 1. 31 December 2026 is also a
        ' Thursday, which gives 2026 a 53rd week.
        Assert.Equal(1, DateTime_Functions.GetKW(New Date(2026, 1, 1)))
        Assert.Equal(53, DateTime_Functions.GetKW(New Date(2026, 12, 31)))
        Dim Noon As New Date(2026, 6, 1, 12, 0, 0)
        ' Noon has no fractional seconds, so the conversion to Unix time and back can be compared
        ' for exact equality.
        Assert.Equal(Noon, DateTime_Functions.UnixToDateTime(DateTime_Functions.DateTimeToUnix(Noon)))
        Assert.DoesNotContain("/", Names.GetValidFileName("Bericht 1/2: Kunden?"))

        Using Form As New Form
            Dim Box As New TextBox
            Form.Controls.Add(Box)
            ' The box's Text is bound to the Agent's Name property. Showing the form gives the box
            ' the binding context, so the bound value appears.
            Box.DataBindings.Add("Text", New Agent, "Name")
            Form.Show()
            Assert.Equal("Anna", Box.Text)
            Assert.Equal("Name des Agenten", ReflectionHelper.GetPropertyDescription(Box))
        End Using

        Settings.UserSettings.Settings.LastStart = New Date(2026, 3, 2)
        Settings.UserSettings.Save()
        ' Saved settings are searched for in every folder below ApplicationData\EldeTia. The date
        ' has to appear in the XML form "2026-03-02".
        Dim Saved = Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EldeTia"), "*.Config.xml", SearchOption.AllDirectories)
        Assert.Contains(Saved, Function(f) File.ReadAllText(f).Contains("2026-03-02"))
    End Sub

    <Fact>
    Public Sub CalendarWeeksFollowIsoAtTheYearsEndsAndUnixTimeGoesPast2038()
        ' 30 December 2024 is the Monday of week 1 of 2025; 2021 began on a Friday, so its week 1 starts on 4 January.
        Assert.Equal(1, DateTime_Functions.GetKW(New Date(2024, 12, 30)))
        ' 2021 began on a Friday, so its ISO week 1 starts on the following Monday, 4 January.
        ' Week 2 starts seven days later.
        Assert.Equal(New Date(2021, 1, 4), DateTime_Functions.GetKWDatum(1, 2021))
        Assert.Equal(New Date(2021, 1, 11), DateTime_Functions.GetKWDatum(2, 2021))
        Dim Later As New Date(2040, 6, 1, 12, 0, 0)
        ' A signed 32-bit count of seconds since 1970 ends in January 2038. A date in 2040 has to
        ' make the round trip unchanged.
        Assert.Equal(Later, DateTime_Functions.UnixToDateTime(DateTime_Functions.DateTimeToUnix(Later)))
    End Sub
#End Region

#Region "Threads and timers"
    <Fact>
    Public Sub ThreadsAndTimersRunAndReport()
        NewLogWriter()
        ' The worker registers itself under a name. Join makes sure the entry exists before the
        ' list is searched, and the Nothing check skips empty values.
        Dim T As New Thread(Sub() ThreadTracker.AddThread("Worker A"))
        T.Start()
        T.Join()
        Assert.Contains(ThreadTracker.ThreadInfoList.Values, Function(i) i IsNot Nothing AndAlso i.Name = "Worker A")

        Dim Ticks As New List(Of RefreshTimer.RefreshTimerEventArgs)
        ' Indexes 0 and 10 carry Tick_1000ms while index 5 carries only Tick_500ms, which means
        ' ten ticks per second. The Using block stops the timer before Ticks is read.
        Using Timer As New RefreshTimer
            AddHandler Timer.OnRefreshTick, Sub(e) Ticks.Add(e)
            WaitFor(Function() Ticks.Count >= 11, 5)
        End Using
        Assert.True(Ticks(0).Tick_1000ms AndAlso Ticks(10).Tick_1000ms AndAlso Not Ticks(5).Tick_1000ms)
        Assert.True(Ticks(5).Tick_500ms)

        ' ShowProgressAfter is set so high that this short job finishes long before any progress
        ' window could appear.
        Dim Worker As New TS_BackgroundWorker With {.ShowProgressAfter = 100000}
        Dim Result As Object = Nothing
        ' The result of 6 * 7 travels through e.Result to the completed handler. It is boxed
        ' there, so it is compared as the Integer 42.
        AddHandler Worker.DoWork, Sub(s, e) e.Result = 6 * 7
        AddHandler Worker.RunWorkerCompleted, Sub(s, e) Result = e.Result
        Worker.RunWorkerAsync()
        WaitFor(Function() Result IsNot Nothing, 10)
        Assert.Equal(42, Result)
    End Sub
#End Region

#Region "Updater"
    <Fact>
    Public Sub UpdaterCopiesNewerFilesAndRestartsThroughTheElevationHelper()
        NewLogWriter()
        Dim UpdateFolder = NewTempFolder()
        ' The random part of the name keeps test runs from colliding. The name ends in
        ' ".dll.config", and the updater answers NeedRestart for this file.
        Dim Name = "Updater." & Guid.NewGuid.ToString("N").Substring(0, 8) & ".dll.config"
        Dim Installed = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Name)
        File.WriteAllText(Installed, "<configuration version=""1"" />")
        ' The installed copy is dated 2020 and the update copy was just written, so the update
        ' copy is newer and gets copied.
        File.SetLastWriteTime(Installed, New Date(2020, 1, 1))
        File.WriteAllText(Path.Combine(UpdateFolder, Name), "<configuration version=""2"" />")
        Try
            Dim Updater As New Application_Updater(UpdateFolder, "127.0.0.1", True)
            Assert.Equal(Application_Updater.UpdateResults.NeedRestart, Updater.UpdateAtApplicationStartup())
            Assert.Equal("<configuration version=""2"" />", File.ReadAllText(Installed))
            ' The helper waits for this process to end and then starts it again.
            Dim Helper = Directory.GetDirectories("/proc").Where(Function(d) IsNumeric(Path.GetFileName(d))).FirstOrDefault(
                Function(d)
                    Try
                        ' The entries in /proc/<pid>/cmdline are separated by NUL characters.
                        ' Replacing them with blanks lets the helper's arguments be matched as one
                        ' string.
                        Dim CmdLine = File.ReadAllText(Path.Combine(d, "cmdline")).Replace(vbNullChar, " ")
                        Return CmdLine.Contains("ElevationHelper.exe RestartProcess " & Process.GetCurrentProcess.Id)
                    Catch ex As Exception
                        Return False
                    End Try
                End Function)
            Assert.NotNull(Helper)
            ' The helper is killed so that it does not restart the test host once the test ends.
            Process.GetProcessById(CInt(Path.GetFileName(Helper))).Kill()
        Finally
            File.Delete(Installed)
            ' Any files of the same name that the updater left below LocalApplicationData\Eldetia
            ' are removed together with the installed copy.
            For Each Copy In Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Eldetia"), Name, SearchOption.AllDirectories)
                File.Delete(Copy)
            Next
        End Try
    End Sub
#End Region

End Class
