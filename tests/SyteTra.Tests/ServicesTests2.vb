Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports SyteTra
Imports SyteTra.Tests.ServicesTests

''' <summary>
''' More services of the base library: the TCP keep-alive, the progress window of long work,
''' the updater at exit, a repeated setup, and the hosts that can't be had (Google directions through a proxy on this
''' machine, the DNS SRV lookup off Windows).
''' </summary>
Public Class ServicesTests2

#Region "Display of trace messages"
    <Fact>
    Public Sub MessagesAreShownAsTheirDisplayTypeAsksUnlessPopUpsAreOff()
        ' The last argument is False here. With it the warning below goes to the tray notice; the
        ' writer created later with True keeps messages in the log only.
        Logging.LogWriter = New Log.TS_LogWriter(NewTempFolder(), "Log_<Date>@", ".txt", "dd.MM.yyyy HH.mm.ss", 30, False, SourceLevels.All, False)
        Try
            ' By default in the tray notice, with the message and its exception.
            Logging.TraceWarning("Leitung 2 gestört", New TimeoutException("keine Antwort"))
            ' The balloon text is the message, a CRLF and the exception's message.
            Assert.Equal("Leitung 2 gestört" & vbCrLf & "keine Antwort", Notifier.ErrorNotifiery.BalloonTipText)
            Assert.Equal(ToolTipIcon.Warning, Notifier.ErrorNotifiery.BalloonTipIcon)

            ' As a message box, which waits until it is closed.
            Dim Shown As String = Nothing
            ' The message box blocks this thread until it is closed. A timer on the UI thread
            ' finds it by its caption, the first argument of TraceError, records the caption and
            ' closes it.
            Dim Timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler Timer.Tick, Sub()
                                       Dim Box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Datenbank")
                                       If Box Is Nothing Then Exit Sub
                                       Timer.Stop()
                                       Shown = Box.Text
                                       Box.Close()
                                   End Sub
            Timer.Start()
            Logging.TraceError("Datenbank", "nicht erreichbar", Nothing, Log.TraceMessage.DisplayTypes.MsgBox)
            Timer.Dispose()
            Assert.Equal("Datenbank", Shown)

            ' With pop-ups off a message only goes to the log.
            Logging.LogWriter = New Log.TS_LogWriter(NewTempFolder(), "Log_<Date>@", ".txt", "dd.MM.yyyy HH.mm.ss", 30, False, SourceLevels.All, True)
            Logging.TraceError("Leitung 3 gestört")
            ' The newest message is stored as Log_Only. The balloon still shows the earlier
            ' warning, which proves that this error created no notice.
            Assert.Equal(Log.TraceMessage.DisplayTypes.Log_Only, Logging.ListOfMessages.Last.DisplayType)
            Assert.Equal("Leitung 2 gestört" & vbCrLf & "keine Antwort", Notifier.ErrorNotifiery.BalloonTipText)
        Finally
            ' The tray notice is reset in Finally so later tests start with empty balloon text.
            Notifier.Notify("", "")
        End Try
    End Sub
#End Region

#Region "TCP keep-alive"
    ''' <summary>
    ''' The bytes sent and received on the test's side of the connection are converted with this
    ''' encoding.
    ''' </summary>
    Private Shared ReadOnly Encoding_ As Text.Encoding = Text.Encoding.Default

    ''' <summary>Reads on the server's side until Expected has come Count times in all; False at the end of the stream.</summary>
    Private Shared Function ReadUntil(Stream As NetworkStream, Received As Text.StringBuilder, Expected As String, Count As Integer) As Boolean
        ' Occurrences are counted over all of Received, so Count is a running total. For example,
        ' "HELLOxHELLO" with Expected "HELLO" gives (11 − 1) \ 5 = 2. Read returns 0 at the end of
        ' the stream, and after 5 seconds without data an IOException ends the wait. Both cases
        ' return False.
        Dim Buffer(1023) As Byte
        Stream.ReadTimeout = 5000
        Try
            While (Received.Length - Received.ToString.Replace(Expected, "").Length) \ Expected.Length < Count
                Dim Len = Stream.Read(Buffer, 0, Buffer.Length)
                If Len = 0 Then Return False
                Received.Append(Encoding_.GetString(Buffer, 0, Len))
            End While
        Catch ex As IOException
            Return False
        End Try
        Return True
    End Function

    <Fact>
    Public Sub ClientKeepAliveSendsHelloAfterSilenceAndDropsAnUnansweredConnection()
        NewLogWriter()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Client As New TCP.TCP_Client
        Dim Disconnected As New ManualResetEvent(False)
        AddHandler Client.Disconnected, Sub(s) Disconnected.Set()
        ' The watchdog counts the seconds since the last message; the test moves that time back
        ' instead of waiting a minute.
        Dim LastMessage = GetType(TCP.TCP_Client).GetField("_WatchDog_LastTime", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The watchdog field is set into the past instead of waiting. Silence(61) makes the last
        ' message appear 61 seconds old.
        Dim Silence = Sub(Seconds As Integer) LastMessage.SetValue(Client, Now.AddSeconds(-Seconds))
        Try
            Client.ConnectTCPClient("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port, 1000)
            ' Server is the accepted socket on the test's side, and Stream is where everything the
            ' client sends is read.
            Using Server = Listener.AcceptTcpClient(), Stream = Server.GetStream
                Dim Received As New Text.StringBuilder
                ' Queued messages go out with the watchdog.
                Client.SendInQueue("AGENTSTATE Pause")
                ' SendInQueue does not write at once; the text appears once the watchdog has sent
                ' the queue.
                Assert.True(ReadUntil(Stream, Received, "AGENTSTATE Pause", 1))
                ' A byte buffer goes out whole.
                Client.SendData(Encoding_.GetBytes("DIAL 0301234567;"))
                Assert.True(ReadUntil(Stream, Received, "DIAL 0301234567;", 1))

                ' A minute of silence: HELLO; an answer resets the count, so the line stays.
                Silence(61)
                Assert.True(ReadUntil(Stream, Received, "HELLO", 1))
                Dim Answered As New ManualResetEvent(False)
                AddHandler Client.MessageReviced, Sub(s, d) Answered.Set()
                ' The answer ends in a NUL character. MessageReviced is expected to fire for it,
                ' and the answer resets the watchdog's count.
                Dim Answer = Encoding_.GetBytes("ImHERE" & vbNullChar)
                Stream.Write(Answer, 0, Answer.Length)
                Assert.True(Answered.WaitOne(5000))
                ' After the answer, three half-minute silences with 300 ms for the watchdog each
                ' must keep the line open.
                For i = 1 To 3
                    Silence(31)
                    Thread.Sleep(300)
                Next
                Assert.True(Client.IsConnected)
                Assert.False(Disconnected.WaitOne(0))

                ' Unanswered: HELLO after a minute, again after half a minute, then the line is dropped.
                Silence(61)
                ' The count of 2 is a total: it includes the HELLO already read above.
                Assert.True(ReadUntil(Stream, Received, "HELLO", 2))
                Silence(31)
                Assert.True(ReadUntil(Stream, Received, "HELLO", 3))
                Silence(31)
                ' After the second unanswered HELLO, another half minute of silence drops the
                ' line. Disconnected is then set.
                Assert.True(Disconnected.WaitOne(5000))
                ' With the line dropped, the read reaches the end of the stream or times out, so a
                ' fourth HELLO never arrives.
                Assert.False(ReadUntil(Stream, Received, "HELLO", 4))
            End Using
        Finally
            Client.Dispose()
            Listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ServerSendsQueuedMessagesAndDropsAClientThatNoLongerAnswers()
        NewLogWriter()
        Dim Port = FreePort()
        Dim Server As New TCP.TCP_Server("127.0.0.1", Port)
        AddHandler Server.NewClient, Sub(ByRef Interpreter As Object) Interpreter = New SyteTraTests.EchoInterpreter
        Server.Start()
        Try
            ' The server listens once its thread runs.
            Dim Panel As New TcpClient
            ' The server only listens once its own thread runs. Each SocketException means it is
            ' not listening yet, so Connect is tried again until Panel is connected or 10 seconds
            ' have passed.
            WaitFor(Function()
                        Try
                            Panel.Connect("127.0.0.1", Port)
                        Catch ex As SocketException
                        End Try
                        Return Panel.Connected
                    End Function, 10)
            Using Panel
                Dim Stream = Panel.GetStream
                Assert.True(WaitFor(Function() Server.NbOfClients = 1 AndAlso Server.Clients(0).IsConnected, 10))
                ' The server represents the connection as a TCP_Client, which has the same
                ' watchdog field as the client side above.
                Dim Client = Server.Clients(0)
                Dim LastMessage = GetType(TCP.TCP_Client).GetField("_WatchDog_LastTime", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim Received As New Text.StringBuilder
                Client.SendInQueue("AGENTSTATE Bereit")
                Assert.True(ReadUntil(Stream, Received, "AGENTSTATE Bereit", 1))
                ' The panel stays silent: HELLO, HELLO, then the server lets it go.
                LastMessage.SetValue(Client, Now.AddSeconds(-61))
                Assert.True(ReadUntil(Stream, Received, "HELLO", 1))
                LastMessage.SetValue(Client, Now.AddSeconds(-31))
                Assert.True(ReadUntil(Stream, Received, "HELLO", 2))
                LastMessage.SetValue(Client, Now.AddSeconds(-31))
                ' After two unanswered HELLOs and another half minute of silence, the server
                ' closes the connection, so no third HELLO can be read.
                Assert.False(ReadUntil(Stream, Received, "HELLO", 3))
                ' The dropped client is also removed from the server's list.
                Assert.True(WaitFor(Function() Server.NbOfClients = 0, 5))
            End Using
        Finally
            Server.Dispose()
        End Try
    End Sub
#End Region

#Region "Progress window of long work"
    <Fact>
    Public Sub LongWorkShowsItsProgressWindowWhichCancelsIt()
        NewLogWriter()
        ' The loop runs 200 steps of 50 ms, about 10 seconds, which is far longer than
        ' ShowProgressAfter. So the progress window appears. The percentage i \ 2 goes from 0 at
        ' step 1 to 100 at step 200.
        Dim Worker As New TS_BackgroundWorker With {.ShowProgressAfter = 200, .WorkerReportsProgress = True, .Titel1 = "Aktualisierung Panel"}
        Worker.WorkerSupportsCancellation = True
        AddHandler Worker.DoWork, Sub(s, e)
                                      For i = 1 To 200
                                          ' Cancellation is checked before each step. Setting
                                          ' e.Cancel makes RunWorkerCompleted report Cancelled
                                          ' True.
                                          If Worker.CancellationPending Then
                                              e.Cancel = True
                                              Exit Sub
                                          End If
                                          Worker.ReportProgress(i \ 2, "Datei " & i & " von 200")
                                          Thread.Sleep(50)
                                      Next
                                  End Sub
        Dim Cancelled As Boolean? = Nothing
        AddHandler Worker.RunWorkerCompleted, Sub(s, e) Cancelled = e.Cancelled
        Dim Title As String = Nothing, Detail As String = Nothing
        ' The window is modal: it is read and its cancel button pressed from a timer.
        Dim Timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   Dim Window = Application.OpenForms.OfType(Of Form_Progress).FirstOrDefault
                                   ' The window can exist before it is visible. The Detail check
                                   ' waits until at least one "Datei …" report has arrived before
                                   ' cancel is pressed.
                                   If Window Is Nothing OrElse Not Window.Visible Then Exit Sub
                                   Detail = Window.Controls.Find("LabelDetail", True).Single.Text
                                   If Not Detail.StartsWith("Datei") Then Exit Sub
                                   Timer.Stop()
                                   Title = Window.Text
                                   ' Button1 is the window's cancel button. Pressing it has to end
                                   ' the work through CancellationPending.
                                   CType(Window.Controls.Find("Button1", True).Single, Button).PerformClick()
                               End Sub
        Timer.Start()
        Worker.RunWorkerAsync()
        Assert.True(WaitFor(Function() Cancelled.HasValue, 20))
        Timer.Dispose()
        Assert.True(Cancelled.Value)
        Assert.Matches("^Datei \d+ von 200$", Detail)
        ' The title starts with the current percentage and ends with Titel1.
        Assert.EndsWith("% Aktualisierung Panel", Title)
        ' The window has to close once the work has ended.
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of Form_Progress).Any, 5))
    End Sub
#End Region

#Region "Updater at exit"
    <Fact>
    Public Sub UpdaterAtExitCopiesOnlyNewerAndNewFilesAndRestartsNothing()
        NewLogWriter()
        Dim UpdateFolder = NewTempFolder()
        Dim Prefix = "Updater." & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' Three cases. "newer" has an update copy dated now against an installed copy from 2024.
        ' "older" has an update copy from 2020 against an installed copy from 2024. "new" has no
        ' installed copy at all.
        Dim Names = {Prefix & ".newer.txt", Prefix & ".older.txt", Prefix & ".new.txt"}
        Dim Installed = Names.Select(Function(n) Path.Combine(AppDomain.CurrentDomain.BaseDirectory, n)).ToArray
        For i = 0 To 1
            File.WriteAllText(Installed(i), "installiert")
            File.SetLastWriteTime(Installed(i), New Date(2024, 1, 1))
        Next
        For i = 0 To 2
            File.WriteAllText(Path.Combine(UpdateFolder, Names(i)), "Update")
        Next
        File.SetLastWriteTime(Path.Combine(UpdateFolder, Names(1)), New Date(2020, 1, 1))
        Try
            Dim Updater As New Application_Updater(UpdateFolder, "127.0.0.1", True)
            Updater.UpdateAtApplicationShutDown()
            ' The newer and the new file are copied, and the older one keeps its installed text.
            ' Installed(2) only exists because the updater wrote it.
            Assert.Equal({"Update", "installiert", "Update"}, Installed.Select(Function(f) File.ReadAllText(f)).ToArray)
            ' Plain text files require neither a restart nor a config update.
            Assert.False(Updater.MustRestart Or Updater.ConfigUdated)
        Finally
            For Each f In Installed
                File.Delete(f)
            Next
            For Each n In Names
                For Each Copy In Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Eldetia"), n, SearchOption.AllDirectories)
                    File.Delete(Copy)
                Next
            Next
        End Try
    End Sub
#End Region

#Region "Setup run again"
    Private Shared Sub Install(Folder As String, State As IDictionary, ParamArray Parameters As String())
        Dim Action As New Setup.CustomSetupAction
        ' The parameters as the setup hands them over, all of them, empty where nothing is given
        ' (Mono's InstallContext does not parse "/KEY=value").
        Action.Context = New System.Configuration.Install.InstallContext()
        ' The base parameters come first, then the caller's. InstallContext.Parameters is a
        ' StringDictionary, whose Add throws when a key is already present, so callers must not
        ' repeat a base key.
        For Each P In {"PRODUCTNAME=", "ARTICLENR=28575", "TARGETDIR=" & Folder, "PID=", "SUBKEY=", "CONNECTIONSTRING=", "URL="}.Concat(Parameters)
            Action.Context.Parameters.Add(P.Split("="c)(0), P.Substring(P.IndexOf("="c) + 1))
        Next
        Action.Install(State)
    End Sub

    <Fact>
    Public Sub SetupRunAgainWithoutValuesKeepsTheConfiguredOnes()
        NewLogWriter()
        Dim Folder = NewProgramFolder()
        ' SERVER and PORT are given separately here, unlike the "host:port" form in the first
        ' file's setup test.
        Install(Folder, New Hashtable, "CID=ABCDEFGH", "SERVER=tsserver", "PORT=9002", "TRACELEVEL=Warning", "LOGONTYPE=1")

        ' A repair or update passes no values: those configured stay, the state keeps them too.
        Dim State As New Hashtable
        ' Empty values keep the configured settings. LOGONTYPE=0 is not empty, so LogonType
        ' changes to "0".
        Install(Folder, State, "CID=", "SERVER=", "PORT=", "TRACELEVEL=", "LOGONTYPE=0")
        Dim Config As New Setup.Configuration(28575, Folder)
        Assert.Equal("tsserver", Config.GetAppSetting("ServerName"))
        Assert.Equal("9002", Config.GetAppSetting("ServerPort"))
        Assert.Equal("ABCDEFGH", Config.GetAppSetting("CID"))
        Assert.Equal("Warning", Config.GetAppSetting("TraceLevel"))
        Assert.Equal("0", Config.GetAppSetting("LogonType"))
        Assert.Equal("tsserver", State("SERVER"))
        Assert.Equal(9002, State("PORT"))
        ' Uninstall gets a new context but reads the State filled by the second install.
        Call New Setup.CustomSetupAction With {.Context = New System.Configuration.Install.InstallContext()}.Uninstall(State)
    End Sub

    <Fact>
    Public Sub SetupWithoutAConnectionStringIsUninstalled()
        NewLogWriter()
        ' CONNECTIONSTRING is not passed at all. The assert below checks that Install still
        ' records the key in State.
        Dim Action As New Setup.CustomSetupAction With {.Context = New System.Configuration.Install.InstallContext()}
        For Each P In {"ARTICLENR=28575", "TARGETDIR=" & NewProgramFolder(), "CID=ABCDEFGH", "SERVER=tsserver:9002", "LOGONTYPE=1"}
            Action.Context.Parameters.Add(P.Split("="c)(0), P.Substring(P.IndexOf("="c) + 1))
        Next
        Dim State As New Hashtable
        Action.Install(State)
        ' The state keeps the missing connection string as Nothing; the uninstall reads it back.
        Assert.True(State.Contains("CONNECTIONSTRING"))
        Call New Setup.CustomSetupAction With {.Context = New System.Configuration.Install.InstallContext()}.Uninstall(State)
    End Sub
#End Region

#Region "Hosts that can't be had"
    ''' <summary>
    ''' The leg has two steps. Its own duration, 20600 seconds, and distance, 584000 metres, come
    ''' after the steps and equal their sums: 600 + 20000 and 9000 + 575000. The escaped
    ''' "&amp;lt;b&amp;gt;" becomes "&lt;b&gt;" once the XML is parsed.
    ''' </summary>
    Private Const Directions As String =
        "<?xml version=""1.0"" encoding=""UTF-8""?><DirectionsResponse><status>OK</status><route><leg>" &
        "<step><start_location><lat>48.1370</lat><lng>11.5750</lng></start_location><end_location><lat>48.2000</lat><lng>11.6000</lng></end_location>" &
        "<duration><value>600</value></duration><distance><value>9000</value></distance><html_instructions>Nach &lt;b&gt;Norden&lt;/b&gt;</html_instructions></step>" &
        "<step><start_location><lat>48.2000</lat><lng>11.6000</lng></start_location><end_location><lat>52.5200</lat><lng>13.4050</lng></end_location>" &
        "<duration><value>20000</value></duration><distance><value>575000</value></distance><html_instructions>A9</html_instructions></step>" &
        "<duration><value>20600</value></duration><distance><value>584000</value></distance>" &
        "<start_location><lat>48.1370</lat><lng>11.5750</lng></start_location><end_location><lat>52.5200</lat><lng>13.4050</lng></end_location>" &
        "<start_address>München</start_address><end_address>Berlin</end_address></leg></route></DirectionsResponse>"

    ''' <summary>
    ''' Stands in for the web proxy on this machine: it answers each request with Body and
    ''' keeps the request lines.
    ''' </summary>
    Private Shared Function StartProxy(Requests As List(Of String), Bodies As Queue(Of String)) As TcpListener
        ' The connections are served one at a time on a background thread. The first line is the
        ' request line, and the header lines are skipped up to the blank line. In VB, comparing a
        ' Nothing string with "" counts as equal, so the end of the stream also ends that loop.
        ' Each request takes the next body from the queue. Stopping the listener, or a request
        ' arriving with the queue empty, throws and ends the thread.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim T As New Thread(Sub()
                                Try
                                    While True
                                        Using C = Listener.AcceptTcpClient(), S = C.GetStream, Reader As New StreamReader(S)
                                            Dim Line = Reader.ReadLine
                                            ' The request lines are added on the proxy thread and
                                            ' read on the test thread, hence the lock.
                                            SyncLock Requests
                                                Requests.Add(Line)
                                            End SyncLock
                                            While Reader.ReadLine() <> ""
                                            End While
                                            Dim Body = Text.Encoding.UTF8.GetBytes(Bodies.Dequeue)
                                            ' The response is HTTP/1.0 with an exact
                                            ' Content-Length and "Connection: close", so the
                                            ' client knows where the body ends.
                                            Dim Head = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: text/xml" & vbCrLf &
                                                                                    "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                            S.Write(Head, 0, Head.Length)
                                            S.Write(Body, 0, Body.Length)
                                        End Using
                                    End While
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
        T.Start()
        Return Listener
    End Function

    <Fact>
    Public Sub RouteIsReadFromTheDirectionsAnswerAndTheSrvLookupFallsBackOffWindows()
        NewLogWriter()
        Dim Requests As New List(Of String)
        ' Two bodies are queued for the two requests: the full answer first, then the same answer
        ' with status ZERO_RESULTS.
        Dim Proxy = StartProxy(Requests, New Queue(Of String)({Directions, Directions.Replace("<status>OK</status>", "<status>ZERO_RESULTS</status>")}))
        Dim Before = WebRequest.DefaultWebProxy
        ' Replacing the default web proxy sends the library's request to the local listener. The
        ' previous proxy is put back in Finally.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & CType(Proxy.LocalEndpoint, IPEndPoint).Port & "/")
        Try
            Dim Route = Geo.GoogleMaps.GetRoute(48.137, 11.575, 52.52, 13.405)
            ' A request sent through a proxy carries the absolute URL in its request line, which
            ' lets the test check the coordinates in the query.
            Assert.Equal("GET http://maps.google.com/maps/api/directions/xml?origin=48.137,11.575&destination=52.52,13.405&sensor=false HTTP/1.1", Requests(0))
            Dim Leg = Route.Leg.Single
            Assert.Equal({"München", "Berlin"}, {Leg.StartAddress, Leg.EndAddress})
            Assert.Equal(584000L, Leg.Distance)
            Assert.Equal(20600, Leg.Duration)
            ' EndLat comes from the leg's end_location, 52.52, not from the last step.
            Assert.Equal(52.52, Leg.EndLat)
            Assert.Equal({"Nach <b>Norden</b>", "A9"}, Leg.Step.Select(Function(s) s.Text).ToArray)
            Assert.Equal(11.6, Leg.Step(1).StartLng)

            ' An answer that is not OK gives an empty route.
            Assert.Empty(Geo.GoogleMaps.GetRoute("München", "Atlantis").Leg)
            ' Both routes went through the proxy, one request each.
            Assert.Equal(2, Requests.Count)
        Finally
            WebRequest.DefaultWebProxy = Before
            Proxy.Stop()
        End Try

        ' Off Windows the SRV lookup finds nothing (dnsapi's stand-in) instead of throwing.
        Assert.Empty(Dns.GetSrvRecords("_tsserver._tcp.example.org"))
    End Sub
#End Region

End Class
