Imports System.Net.Sockets
Imports System.Threading
Imports SyteTra.Log
Imports System.IO
Imports System.Net

Namespace TCP
Public Class TCP_Client
    Implements IDisposable
    '''<summary>Referenz zum Containerclass für eigene Funktionsaufrufe über TCP</summary>
    Public InterpreterClass As Object


    Sub New()

    End Sub


    ''' <summary>
    ''' Shared by every instance: Send appends it to each outgoing message, RevieveData treats a
    ''' chunk ending in it as a complete message, and Invoke_SplitMessage splits command lines on
    ''' it. With the default NUL, CRLF is stripped from each message and the whole message becomes a
    ''' single command.
    ''' </summary>
    Public Shared LineEndChar As String = vbNullChar

    ''' <summary>
    ''' Matches Invoke_SplitMessage so the call can be posted to the Form's thread with BeginInvoke.
    ''' </summary>
    Public Delegate Sub DELEGATE_SplitMessage(data As String)

    ''' <summary>
    ''' Called on the receive thread for each complete text message.
    ''' </summary>
    Private Sub SplitMessage(data As String)
        ' BeginInvoke only queues the call, so the receive thread does not wait. The
        ' MessageReviced event raised right after this may therefore run before the commands have
        ' executed.
        If Form IsNot Nothing AndAlso Form.Created Then
            Form.BeginInvoke(New DELEGATE_SplitMessage(AddressOf Invoke_SplitMessage), data)
        Else
            ' With no Form, or one whose handle does not exist yet, commands run directly on the
            ' receive thread.
            Invoke_SplitMessage(data)
        End If
    End Sub

    ''' <summary>
    ''' Each NUL-separated part is either an XML call or a batch of plain command lines. Plain lines
    ''' go through SplitCommandLine; an XML call goes straight to CallClass, and any non-Nothing
    ''' result is sent back.
    ''' </summary>
    Private Sub Invoke_SplitMessage(data As String)
        Dim Messages() As String = data.Split(vbNullChar)
        For Each Message In Messages
            ' An XML message has the form "MethodPath <?xml ...>". Everything after the first
            ' space is trimmed and passed as one string argument after Me, so "Motor.Load <?xml
            ' version=...>" becomes CallClass("Motor.Load", {Me, "<?xml version=...>"}).
            If Message.Contains("<?xml version=") Then
                '''SOAP Message ausführen
                Dim p = Message.IndexOf(" ")
                Dim Method = Message.Substring(0, p)
                Dim Ret = CallClass(Method, {Me, Message.Substring(p).Trim})
                If Ret IsNot Nothing Then
                    Send(Ret)
                End If
            Else
                ' Blank or whitespace-only parts are skipped.
                If Message.Trim <> "" Then
                    ' From here on, an error in any statement moves on to the next one, so one
                    ' failing command does not stop the rest of the batch.
                    On Error Resume Next
                    Dim Commands() As String = Nothing
                    ' The message was already split on NUL above, so in NUL mode this split leaves
                    ' one command per part once CRLF is removed.
                    If LineEndChar = vbNullChar Then
                        Message = Message.Replace(vbCrLf, "")
                        Commands = Split(Message, vbNullChar)
                    Else
                        ' With a custom LineEndChar, CRLF is kept and each LineEndChar-separated
                        ' piece is its own command.
                        Commands = Split(Message, LineEndChar)
                    End If

                    If Commands IsNot Nothing Then
                        For count As Int32 = 0 To UBound(Commands)
                            SplitCommandLine(Commands(count))
                        Next
                        Err.Clear()
                    End If
                Else
                    '' Leerzeile ignorieren
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses one plain command of the form "Path.Method p1;p2;..." and passes it to CallClass with
    ''' Me as the first argument. Any non-empty string result is sent back to the peer.
    ''' </summary>
    Sub SplitCommandLine(Command As String)
        ' Commands of 500 characters or more are not executed; only their first 200 characters are
        ' logged.
        If Command.Length < 500 Then
            On Error Resume Next
            If Command = "" Then Exit Sub
            Dim first As String
            Dim second As String
            ' Everything before the first space is the method path; everything after it is split
            ' on ";" into string parameters.
            Dim SplitPos As Object = Command.IndexOf(" ")
            Dim Parameters() As String = Nothing
            If SplitPos > -1 Then
                first = Command.Substring(0, CInt(SplitPos))
                second = Command.Substring(SplitPos + 1)
                Parameters = Split(second, ";")
            Else
                first = Command
            End If
            Dim ParaCount As Int32 = 0
            If Parameters IsNot Nothing Then ParaCount = Parameters.Length
            ' The array has one more slot than there are parameters because slot 0 always holds
            ' this client. For example, "Motor.SetSpeed 10;fast" gives first = "Motor.SetSpeed"
            ' and cParameters = {Me, "10", "fast"}, while "HELLO" gives {Me}.
            Dim cParameters(ParaCount) As Object
            cParameters(0) = Me
            If Parameters IsNot Nothing Then
                Dim CC As Int16
                For CC = 1 To Parameters.Length
                    cParameters(CC) = Parameters(CC - 1)
                Next
            End If
            If first.ToUpper.StartsWith("GET ") Then
                ''fürs Zugriffserhalten
                Exit Sub
            ElseIf first.ToUpper.StartsWith("SET ") Then
                ''fürs Zugriffserhalten
                Exit Sub
            End If
            If first <> "" Then
                Dim r As Object = CallClass(first, cParameters)
                ' Only non-empty results are answered, so commands returning Nothing or "" send no
                ' reply.
                If Not String.IsNullOrEmpty(r) Then
                    Send(r)
                End If
            End If
        Else
            TraceWarning("Command ignored because to long: " & Left(Command, 200))
        End If
    End Sub

    ''' <summary>
    ''' Resolves a dotted path against InterpreterClass and invokes it late-bound. Returns Nothing
    ''' when InterpreterClass is not set, when Para has 30 or more entries, or when resolving or
    ''' invoking throws.
    ''' </summary>
    Function CallClass(ClassName As String, Para() As Object) As Object
        Try
            ' Calls with 30 or more arguments are refused with a beep and return Nothing.
            If Para.Length < 30 Then
                ' NULs are removed and the name is trimmed before splitting on ".", so
                ' "Plant.Motor.Start" gives three segments.
                Dim secondString = Split(Trim(ClassName).Replace(vbNullChar, ""), ".")
                Dim App As Object = InterpreterClass
                If App IsNot Nothing Then
                    Dim i As Int32
                    ' Every segment except the last is read as a property, walking from
                    ' InterpreterClass down the chain. If any step yields Nothing, the walk stops.
                    For i = 0 To UBound(secondString) - 1
                        Dim n = secondString(i).Trim
                        If App IsNot Nothing Then App = CallByName(App, n, CallType.Get)
                    Next
                    If App IsNot Nothing Then
                        Dim tmp As Object = Nothing
                        ' After the loop, i equals the last index. For a single segment such as
                        ' "HELLO" the loop does not run and i stays 0.
                        Dim s = Trim(secondString(i))
                        ' The last segment is invoked through CallByName with CallType.Get and all
                        ' of Para as arguments. For "Plant.Motor.Start" with Para {Me}, this is
                        ' Start(Me) on InterpreterClass.Plant.Motor.
                        tmp = CallByName(App, s, CallType.Get, Para)
                        Return tmp
                    End If
                End If
            Else
                Beep()
            End If
        Catch ex As Exception
            TraceWarning("Fehler beim Auflösen des Kommandos", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reply text for the "HELLO" probe that the watchdog sends; Sender is ignored.
    ''' </summary>
    Function HELLO(ByVal Sender As Object)
        Return ("ImHERE" & vbCrLf)
    End Function

    ''' <summary>
    ''' Writes the message with an "Info:" prefix through WriteLine.
    ''' </summary>
    Public Sub Info(ByVal Message As String)
        WriteLine("Info:" & Message)
    End Sub

#Region "EREIGNISSE : DATA RECEIVED, DATA SENT, DISCONNECTED, RECEIVE BUFFER WAS SENT"

    ''' <summary>
    ''' Defaults to 20000 and is overwritten by ConnectTCPClient's argument. The watchdog stages
    ''' below use their own fixed 30 and 60 second limits.
    ''' </summary>
    Public WatchdogTime As Int32 = 20000

    ''' <summary>
    ''' Raised only when ExecuteMessageLikeSoap is False, once per read. It passes the shared read
    ''' buffer, which the next read overwrites, so handlers must copy the first Lenght bytes before
    ''' returning.
    ''' </summary>
    Public Event DataReviced(sender As TCP_Client, ByVal data As Object, ByVal Lenght As Integer)

    ''' <summary>
    ''' True makes RevieveData assemble text messages and execute them as commands. False forwards
    ''' raw chunks through DataReviced and the server instead.
    ''' </summary>
    Public ExecuteMessageLikeSoap As Boolean = True

    ' Ein Ereignis, das immer ausgelöst wird, wenn das ClientSocket-Steuerelement eine neue Nachricht empfangen hat.
    Public Event MessageReviced(sender As TCP_Client, ByVal data As String)

    ' Ein Ereignis, das immer ausgelöst wird, wenn das ClientSocket-Steuerelement die Verbindung zum Client herstellt.
    Public Event Connected(sender As TCP_Client)

    ' Ein Ereignis, das immer ausgelöst wird, wenn die Verbindung des ClientSocket-Steuerelements zum Server verlorengegangen ist. 
    Public Event Disconnected(sender As TCP_Client)
    ''' <summary>
    ''' Raised by Dispose() after cleanup has run.
    ''' </summary>
    Public Event Disposed()


#End Region

    ' // THREADS : CONNECTION LISTENER, MESSAGE RECEIVER
    Private Thread_Recieve As Thread            '// MESSAGE RECEIVER
    ''' <summary>
    ''' Holds the watchdog thread, which only ConnectTCPClient starts. Clients bound to a server do
    ''' not get one here.
    ''' </summary>
    Private Thread_Watchdog As Thread           '// CONNECTION LISTENER

#Region "// VARIABLEN : MIXED"
    ''' <summary>
    ''' Appears in log lines and thread names as "&lt;ID&gt;".
    ''' </summary>
    Private mID As Integer
#End Region

#Region "// VARIABLEN : SOCKET"
    ' Dieser Server
    Private myServer As TCP_Server

    '// SERVER SEITE
    Private mySocket As Socket

    '// STREAM OBJEKT
    Private myStream As NetworkStream

#End Region

#Region "CLIENT SEITE"
    '''CLIENT SEITE
    Private myClient As TcpClient

    '''GEBUNDENE EXTERNE SERVER ADRESSEN
    Private remoteAddr As String
    ''' <summary>
    ''' remoteAddr and remotePort are stored by ConnectTCPClient and reused by ConnectClient on each
    ''' reconnect. An empty remoteAddr makes the watchdog dispose this client instead of
    ''' reconnecting once the connection has been gone for more than 10 seconds.
    ''' </summary>
    Private remotePort As Integer
    '''Timer zum Reconnect
    Private mReconnectTimer As Integer
    ''' <summary>
    ''' Both reconnect fields only store ConnectTCPClient's ReconnectTimer argument.
    ''' </summary>
    Private mReconnectTimerOrg As Integer
    ''' <summary>
    ''' Created lazily by SendInQueue and drained in batches by Watchdog or
    ''' CheckWatchdogAndSendQueue. CloseConnection clears it and sets it to Nothing. Every access
    ''' goes through SendQueue_Lock.
    ''' </summary>
    Private SendQueue As Queue(Of String)
    Private SendQueue_Lock As New Object
#End Region


    ''' <summary>
    ''' When set and created, incoming commands run on this Form's thread via BeginInvoke; Dispose
    ''' clears it.
    ''' </summary>
    Public Form As System.Windows.Forms.Form


    ' // THREAD SYNCHRONIZATION // 

    Private Thread_Watchdog_Lock As Object = New Object
    Private Thread_Recieve_Lock As Object = New Object
    ''' <summary>
    ''' Shared across all instances; numbers each received message in the log.
    ''' </summary>
    Shared GlobReceiveID As Int32
    ' /////// // /////// // ///////




    Private Sub Start_Thread_Watchdog()
        ' The lock keeps two callers from both creating a watchdog thread. An existing thread is
        ' replaced only when it is no longer alive.
        SyncLock Thread_Watchdog_Lock                       '// ONLY ONE THREAD AT A TIME
            Try
                If Thread_Watchdog IsNot Nothing Then
                    If Not Thread_Watchdog.IsAlive Then
                        TraceInformation(">>KillWathchdog")
                        Thread_Watchdog.Abort()
                        Thread_Watchdog = Nothing
                    End If
                End If

                If Thread_Watchdog Is Nothing Then
                    ' Background thread with a 256 KB stack size, so it does not keep the process
                    ' alive.
                    Thread_Watchdog = New System.Threading.Thread(AddressOf Watchdog, 262144)
                    Thread_Watchdog.Name = "<" & mID & "> Watchdog"
                    Thread_Watchdog.Priority = System.Threading.ThreadPriority.Normal
                    Thread_Watchdog.IsBackground = True
                    ' << BACKGROUND THREAD STARTS
                    _StopWatchdog = False
                    ' _StopWatchdog is reset just before the start, so a stop flag left over from
                    ' an earlier Disconnect does not end the new loop at once.
                    Thread_Watchdog.Start()
                End If

            Catch ex As Exception
                TraceError(ex)
            End Try
        End SyncLock
    End Sub

    Private Sub Start_Thread_Recieve()
        ' Same pattern as the watchdog: at most one live receive thread per client, replaced only
        ' after it has ended.
        SyncLock Thread_Recieve_Lock                       '// ONLY ONE THREAD AT A TIME
            Try
                If Thread_Recieve IsNot Nothing Then
                    If Not Thread_Recieve.IsAlive Then
                        Thread_Recieve.Abort()
                        Thread_Recieve = Nothing
                    End If
                End If

                If Thread_Recieve Is Nothing Then
                    Thread_Recieve = New System.Threading.Thread(AddressOf RevieveData, 262144)
                    Thread_Recieve.Name = "<" & mID & "> Receive"
                    Thread_Recieve.Priority = System.Threading.ThreadPriority.Normal
                    Thread_Recieve.IsBackground = True
                    ' << BACKGROUND THREAD STARTS
                    Thread_Recieve.Start()
                End If

            Catch ex As Exception
                TraceError(ex)
            End Try
        End SyncLock
    End Sub


    Public ReadOnly Property IsConnected As Boolean
        Get
            ' An outgoing connection (myClient) is checked first, then a socket accepted by a
            ' server. TcpClient.Connected and Socket.Connected reflect the state after the last
            ' socket operation, so a silently dropped peer may still show True.
            If myClient IsNot Nothing Then
                Return myClient.Connected
            ElseIf mySocket IsNot Nothing Then
                Return mySocket.Connected
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Socketverbindung testen
    ''' </summary>
    ''' <returns>Gibt True zurück, wenn verbunden</returns>
    Private ReadOnly Property CheckSocket() As Boolean
        Get
            Try
                'return value
                If mySocket Is Nothing Then Return True

                ' Poll reports readable both when data is waiting and when the peer has closed.
                ' Readable with zero bytes available therefore means the connection is gone. With
                ' no server-side socket this check always passes, so outgoing connections rely on
                ' IsConnected and zero-length reads instead.
                Return (Not mySocket.Poll(1, SelectMode.SelectRead) OrElse mySocket.Available <> 0)
            Catch ex As SocketException
                TraceWarning(String.Format("SocketException: '{1}' ({0})", ex.ErrorCode, ex.SocketErrorCode))
                Return False
            Catch ex As Exception
                TraceError(ex)
            End Try
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Liefert oder setzt die interne ID-Nummer des Clients
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Die ID wird normalerweise automatisch festgelegt.
    ''' Eine Löschung der ID kann im Benutzerdefinierten Code des MessageReceived-Ereignisses stattfinden. </remarks>
    Public Property ID() As Integer
        Get
            ' // ID-NUMMER DES CLIENTS ERMITTELN
            Return mID
        End Get
        Set(ByVal Value As Integer)
            Try
                '// ID-NUMMER DES CLIENTS FESTLEGEN
                mID = Value
            Catch ex As Exception
                TraceWarning(ex)
            End Try
        End Set
    End Property


    Public ReadOnly Property IP_Address As String
        Get
            Dim RetVal As String = ""
            ' Only a server-accepted socket has an address here; outgoing connections return "".
            If mySocket IsNot Nothing Then
                With mySocket.RemoteEndPoint.Serialize
                    For i = 4 To 7
                        If RetVal <> "" Then RetVal &= "."
                        RetVal &= .Item(i).ToString
                    Next
                End With
            End If
            Return RetVal
        End Get
    End Property

    Sub SendInQueue(Data As String)
        ' While disconnected, data is dropped rather than queued. Queued data is sent later by the
        ' watchdog pass, not by this call.
        If Me.IsConnected Then
            SyncLock SendQueue_Lock
                Try
                    If SendQueue Is Nothing Then SendQueue = New Queue(Of String)
                    If SendQueue.Count = 0 Then SendQueue.Clear()
                    SendQueue.Enqueue(Data)
                Catch ex As Exception
                    TraceError(ex)
                End Try
            End SyncLock
        End If
    End Sub

    Sub Send(ByVal Col As Collection)
        If Me.IsConnected Then
            Dim Data As String = ""
            ' Each item must be a String. Items are joined with CRLF and LineEndChar, and Send
            ' then adds one more CRLF plus LineEndChar after the last item.
            For Each item As String In Col
                Data &= item & vbCrLf
                Data &= LineEndChar
            Next
            Me.Send(Data)
        End If
    End Sub

    ''' <summary>Versendet einen String über die TCP Verbindung</summary>
    ''' <param name="Data">String der Versendet werden soll</param>
    Public Function Send(ByVal Data As String) As Boolean
        ' Returns False when there is no stream or when writing throws. It returns True in every
        ' other case, including when IsConnected was False and nothing was written.
        Try
            Dim t As DateTime = Microsoft.VisualBasic.DateAndTime.Now
            If myStream IsNot Nothing Then
                If IsConnected Then
                    ' Encoding.Default is the system ANSI code page on .NET Framework; the
                    ' receiver decodes with the same encoding. The CRLF plus LineEndChar suffix is
                    ' what the peer's RevieveData waits for to treat a message as complete.
                    Dim WriteBuffer As Byte() = System.Text.Encoding.Default.GetBytes(Data & vbCrLf & LineEndChar)
                    If myStream IsNot Nothing AndAlso myStream.CanWrite Then myStream.Write(WriteBuffer, 0, WriteBuffer.Length)
                End If
            Else
                Exit Function
            End If
            ' Writes taking longer than 100 ms are logged with the peer address and the message
            ' length.
            If Now.Subtract(t).TotalMilliseconds > 100 Then TraceWarning("<" & ID & "> TCP-->SEND ######" & IP_Address & " Takes Long: " & Now.Subtract(t).TotalMilliseconds & " MsgLenght: " & Data.Length)
            Return True
        Catch ex As Exception
            TraceWarning("<" & ID & "> TCP Fehler beim Senden: ", ex, Log.TraceMessage.DisplayTypes.Log_Only)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the first Lenght bytes unchanged, with no terminator. Any error is swallowed
    ''' silently.
    ''' </summary>
    Public Sub SendData(ByVal Data As Byte(), ByVal Lenght As Integer)
        Try
            If IsConnected Then
                If myStream IsNot Nothing Then
                    If myStream.CanWrite Then myStream.Write(Data, 0, Lenght)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole array unchanged, with no terminator and no CanWrite check. Errors are
    ''' swallowed.
    ''' </summary>
    Public Sub SendData(ByVal Data As Byte())
        Try
            If myStream Is Nothing Then Exit Sub
            If IsConnected Then
                Dim size As Int32 = CInt(Data.Length)
                myStream.Write(Data, 0, size)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Receive loop, run on its own thread, for both outgoing and server-accepted connections. When
    ''' the loop ends for any reason, CloseConnection tears the connection down and raises
    ''' Disconnected.
    ''' </summary>
    Sub RevieveData()
        ThreadTracker.AddThread("TCP_Client RevieveData")
        ' A VB upper bound of 1024 gives 1025 bytes per read, so longer messages arrive in several
        ' chunks.
        Dim readBuffer(1024) As Byte
        Dim readString As String = Nothing

        Dim Messagebuffer As New ArrayList
        ClearWatchdog()
        Try
            ' The loop runs only while a readable stream exists and the connection reports
            ' connected. CloseConnection setting myStream to Nothing also ends it.
            While myStream IsNot Nothing AndAlso IsConnected AndAlso (myStream.CanRead)
                Dim bufflen As Int32 = 0

                ' Read is called only when data is pending, so the thread never blocks in Read.
                ' Otherwise it polls every 10 ms.
                If myStream.DataAvailable Then
                    bufflen = myStream.Read(readBuffer, 0, readBuffer.Length)                       ' BUFFER LÄNGE
                Else
                    ''//PRÜFEN OB SICH DIE VERBINDUNG GEÄNDERT HAT//<<<<<<
                    If Not CheckSocket Then Exit While
                    ' The short sleep keeps the idle poll from spinning a full core.
                    Thread.Sleep(10)
                    Continue While
                End If

                '' Verbindung getrennt
                If bufflen = 0 Then
                    ' A zero-length read means the peer closed the connection.
                    Exit While
                End If
                ' Each chunk is decoded on its own with the system ANSI encoding.
                readString = System.Text.Encoding.Default.GetString(readBuffer, 0, bufflen)        '// VERARBEITET PUFFER

                ' Chunks collect here until a complete message is seen.
                Messagebuffer.Add(readString)
                If ExecuteMessageLikeSoap Then
                    ' A message is treated as complete only when no more data is pending and the
                    ' last chunk ends with LineEndChar. For example, a 3000-byte message read as
                    ' 1025 + 1025 + 950 bytes ending in NUL is joined into one string and
                    ' dispatched once.
                    If Not myStream.DataAvailable Then
                        If readString.EndsWith(LineEndChar) Then
                            readString = Join(Messagebuffer.ToArray, "")
                            Try
                                ' The log line holds at most 1000 characters of the message, plus
                                ' its total length and chunk count.
                                GlobReceiveID += 1
                                Dim RID As Object = GlobReceiveID
                                Dim t = Now
                                Dim s As String = "<" & mID & "> TCP <-- MSG: #>" & RID & "<# : "
                                If readString.Length > 1000 Then
                                    s &= Left(readString, 1000) & vbCrLf & " .... (cut output, length = " & readString.Length & ", blocks = " & Messagebuffer.Count & ")"
                                Else
                                    s &= readString & vbCrLf & "length= " & readString.Length
                                End If
                                TraceInformation(s)
                                ' Commands run first, possibly queued onto the Form's thread;
                                ' MessageReviced is then raised with the full joined text.
                                SplitMessage(readString)
                                RaiseEvent MessageReviced(Me, readString)
                                If Now.Subtract(t).TotalMilliseconds > 200 Then
                                    TraceWarning(s & " ...  takes long!! " & Now.Subtract(t).TotalMilliseconds & "ms", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                                End If
                            Catch ex As Exception
                                TraceWarning("<" & mID & "> TCP Error:", ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try

                            ' The buffer is reset only after a complete message. Any message at
                            ' all, not just a HELLO reply, resets the watchdog stage and timer.
                            readString = Nothing
                            Messagebuffer.Clear()
                            ClearWatchdog()
                        End If
                    End If
                Else
                    ' In raw mode each chunk is passed on as soon as it is read, with no framing
                    ' and no watchdog reset.
                    RaiseEvent DataReviced(Me, readBuffer, bufflen)
                    ' A server-accepted client also forwards the decoded chunk to its server.
                    If myServer IsNot Nothing Then myServer.SendMessageReviced(Me, readString)
                End If
            End While
        Catch ex As Exception
            TraceWarning("<" & mID & "> TCP Error:", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try
        TraceWarning("<" & mID & "> TCP RevieveData exits!", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
        ' Reached whether the loop ended normally or through an exception.
        CloseConnection()
    End Sub

    ' // TRENNT DIE VERBINDUNG
    Private Sub CloseConnection()
        Try
            ' Close_Lock serializes teardown between the receive thread, the watchdog and
            ' Disconnect. Because each resource is set to Nothing, a second caller skips it, but
            ' Disconnected is raised on every call.
            SyncLock Close_Lock
                ClearWatchdog()
                ' Queued data that was not yet sent is discarded on close.
                SyncLock SendQueue_Lock
                    If SendQueue IsNot Nothing Then
                        SendQueue.Clear()
                        SendQueue = Nothing
                    End If
                End SyncLock
                ' Socket, stream and client are closed in that order, and each reference is set to
                ' Nothing so IsConnected reports False afterwards.
                If mySocket IsNot Nothing Then
                    mySocket.Disconnect(False)
                    mySocket.Close()
                    mySocket = Nothing
                End If
                If myStream IsNot Nothing Then
                    TraceWarning("<" & mID & "> Close Connection!", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                    myStream.Close()
                    myStream = Nothing
                End If

                If myClient IsNot Nothing Then
                    myClient.Close()
                    myClient = Nothing
                End If

                ' A server-accepted client tells its server about the disconnect, asks to be
                ' removed, and then drops its server reference.
                If myServer IsNot Nothing Then
                    myServer.SendDisconnected(Me)
                    myServer.RemoveClient(Me)
                    myServer = Nothing
                End If

                RaiseEvent Disconnected(Me)
            End SyncLock
        Catch ex As Exception
            TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Created with the instance, so it exists before any thread can reach CloseConnection.
    ''' </summary>
    Private Close_Lock As New Object

    ''' <summary>
    ''' Routing für die Namen Auflösung
    ''' </summary>
    Enum AddressFamilieModes
        ''' <summary>
        ''' Connects by host name through TcpClient.Connect, with no separate DNS step.
        ''' </summary>
        IP4_Direct
        ''' <summary>
        ''' Tries the first IPv4 address from DNS, then falls back to connecting by host name.
        ''' </summary>
        IP4
        ''' <summary>
        ''' Tries only the first IPv6 address from DNS, with no fallback.
        ''' </summary>
        IP6
        ''' <summary>
        ''' Order is first IPv6 address, then first IPv4 address, then connect by host name.
        ''' </summary>
        IP6_IP4 'versucht zuerst über IPV6 zu verbinden: 
        ''' <summary>
        ''' Order is first IPv4 address, then first IPv6 address, then connect by host name.
        ''' </summary>
        IP4_IP6 'versucht zuerst über IPV4 zu verbinden: 
    End Enum

    ''' <summary>
    ''' Routing für die Namen Auflösung
    ''' </summary>
    Private _AddressFamilieMode As AddressFamilieModes = AddressFamilieModes.IP4_Direct


    ''' <summary>
    ''' Version 6 oder  Version 4 verwenden( oder Version 6 und falls diese fehl schlag Version 4) (Standart = IP4)
    ''' </summary>
    Public Property AddressFamilieMode() As AddressFamilieModes
        Get
            Return _AddressFamilieMode
        End Get
        Set(ByVal value As AddressFamilieModes)
            _AddressFamilieMode = value
        End Set
    End Property

    ''' <summary>
    ''' Serializes ConnectTCPClient calls.
    ''' </summary>
    Private TCPClientLock As New Object

    ''' <summary>
    ''' Öffnet den Client und stellt die Verbindung zum Remoteserver her
    ''' </summary>
    ''' <param name="IPAdd">Ip Adresse des Ziels</param>
    ''' <param name="Port">Port des Ziels</param>
    ''' <param name="ReconnectTimer">Zeitintervall in dem die Verkindung mit den Server Versucht wird aufzubauen</param>
    ''' <param name="WatchdogTime">Zeit in Millisekunden in der die Verbindung spestends bestätigt werden muss.</param>
    Public Sub ConnectTCPClient(ByVal IPAdd As String, ByVal Port As Integer, ByVal ReconnectTimer As Integer, Optional ByVal WatchdogTime As Int32 = 20000, Optional ByVal ExecuteMessageLikeSoap As Boolean = True,
              Optional AddressFamilieMode As AddressFamilieModes = AddressFamilieModes.IP4_Direct)
        ' Sets up an outgoing connection and starts the watchdog. The call is refused for clients
        ' bound to a server and for clients that are already connected.
        SyncLock (TCPClientLock)
            Try
                If myServer Is Nothing Then
                    If Not IsConnected Then
                        '''Clientparameter
                        remoteAddr = IPAdd : remotePort = Port
                        ' Stored so the watchdog can reconnect later with the same target.
                        mReconnectTimer = ReconnectTimer
                        mReconnectTimerOrg = ReconnectTimer
                        _AddressFamilieMode = AddressFamilieMode

                        ''Clientverbindung zum Server herstellen
                        ClearWatchdog()
                        Me.WatchdogTime = WatchdogTime
                        Me.ExecuteMessageLikeSoap = ExecuteMessageLikeSoap
                        TraceInformation("TCP Connection trying to:" & remoteAddr & " : " & remotePort)
                        ' A failed connect is not reported to the caller. The watchdog started
                        ' next retries through ConnectClient whenever the connection has been down
                        ' for more than 10 seconds.
                        ConnectClient()
                        TraceInformation("ConnectTCPClient- ClientConnected")
                        Start_Thread_Watchdog()
                        TraceInformation("ConnectTCPClient- Start_Thread_Watchdog")
                    Else
                        TraceWarning("TCP Client bereits verbunden", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                    End If
                Else
                    TraceWarning("TCP Client darf nur vom Server verbunden werden", Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End SyncLock
        TraceInformation("ConnectTCPClient- ClientConnected EndSyncLock")
    End Sub

    ''Verbinden zum Server
    Private Function ConnectClient() As Boolean
        Try
            ''Offene Verbindung lösen um neue zu verbinden
            If myClient IsNot Nothing Then
                myClient.Close()
                myClient = Nothing
            End If
            If AddressFamilieMode = AddressFamilieModes.IP4_Direct Then
                If myClient Is Nothing Then myClient = New TcpClient
                If Not myClient.Connected Then
                    myClient.Connect(remoteAddr, remotePort)
                End If
            Else
                Dim localHostentry As IPHostEntry = Nothing
                Try
                    ' A failed lookup is only logged. Both address variables then stay Nothing,
                    ' and only the host-name fallbacks of the IP4, IP6_IP4 and IP4_IP6 modes can
                    ' still connect.
                    localHostentry = System.Net.Dns.GetHostEntry(remoteAddr)
                Catch ex1 As Exception
                    TraceError("Error", "Cannot resolve host", ex1, Log.TraceMessage.DisplayTypes.Log_Only)
                End Try
                Dim IP6 As System.Net.IPAddress = Nothing
                Dim IP4 As System.Net.IPAddress = Nothing
                ' Only the first IPv6 and the first IPv4 address in the DNS list are kept.
                If localHostentry IsNot Nothing AndAlso localHostentry.AddressList IsNot Nothing Then
                    For Each Itm In localHostentry.AddressList
                        If IP6 Is Nothing Then
                            If Itm.AddressFamily = Sockets.AddressFamily.InterNetworkV6 Then IP6 = Itm
                        End If
                        If IP4 Is Nothing Then
                            If Itm.AddressFamily = Sockets.AddressFamily.InterNetwork Then IP4 = Itm
                        End If
                    Next
                Else
                    TraceInformation("Cannot resolve DNS Host: " & remoteAddr)
                End If
                If IP4 IsNot Nothing Then TraceInformation("IP4 Address found: " & IP4.ToString)
                If IP6 IsNot Nothing Then TraceInformation("IP6 Address found: " & IP6.ToString)
                Select Case AddressFamilieMode
                    Case AddressFamilieModes.IP4
                        If IP4 IsNot Nothing Then
                            Try
                                myClient = New TcpClient(IP4.AddressFamily)
                                myClient.Connect(IP4, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP4 Address: " & IP4.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If
                        ' A fresh TcpClient replaces one that failed to connect before the
                        ' host-name attempt.
                        If myClient Is Nothing OrElse Not myClient.Connected Then
                            Try
                                myClient = New TcpClient
                                If Not myClient.Connected Then myClient.Connect(remoteAddr, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP4 Direct: " & remoteAddr, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If

                    Case AddressFamilieModes.IP6
                        If IP6 IsNot Nothing Then
                            Try
                                myClient = New TcpClient(IP6.AddressFamily)
                                myClient.Connect(IP6, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP6 Address: " & IP6.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If

                    Case AddressFamilieModes.IP6_IP4
                        If IP6 IsNot Nothing Then
                            Try
                                myClient = New TcpClient(IP6.AddressFamily)
                                myClient.Connect(IP6, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP6 Address: " & IP6.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If
                        If myClient Is Nothing OrElse Not myClient.Connected Then
                            If IP4 IsNot Nothing Then
                                Try
                                    myClient = New TcpClient(IP4.AddressFamily)
                                    myClient.Connect(IP4, remotePort)
                                Catch Ex As Exception
                                    TraceWarning("No Connection to IP4 Address: " & IP4.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                                End Try
                            End If
                        End If

                        If myClient Is Nothing OrElse Not myClient.Connected Then
                            Try
                                myClient = New TcpClient
                                If Not myClient.Connected Then myClient.Connect(remoteAddr, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP4 Direct: " & remoteAddr, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If

                    Case AddressFamilieModes.IP4_IP6
                        If IP4 IsNot Nothing Then
                            Try
                                myClient = New TcpClient(IP4.AddressFamily)
                                myClient.Connect(IP4, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP4 Address: " & IP4.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If
                        If myClient Is Nothing OrElse Not myClient.Connected Then
                            If IP6 IsNot Nothing Then
                                Try
                                    myClient = New TcpClient(IP6.AddressFamily)
                                    myClient.Connect(IP6, remotePort)
                                Catch Ex As Exception
                                    TraceWarning("No Connection to IP6 Address: " & IP6.ToString, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                                End Try
                            End If
                        End If

                        If myClient Is Nothing OrElse Not myClient.Connected Then
                            Try
                                myClient = New TcpClient
                                If Not myClient.Connected Then myClient.Connect(remoteAddr, remotePort)
                            Catch Ex As Exception
                                TraceWarning("No Connection to IP4 Direct: " & remoteAddr, Ex, Log.TraceMessage.DisplayTypes.Log_Only)
                            End Try
                        End If

                End Select
            End If
            ' On success, the stream is taken, Connected is raised and the receive thread is
            ' started, in that order. The receive loop needs myStream set before it starts.
            If myClient.Connected Then
                TraceInformation("<" & mID & "> TCP Connection established. RemoteEndPoint: " & myClient.Client.RemoteEndPoint.ToString & " LocalEndPoint: " & myClient.Client.LocalEndPoint.ToString)
                myStream = myClient.GetStream                                             ' STREAM
                RaiseEvent Connected(Me)                                    '// RAISES EVENT
                Start_Thread_Recieve()
                Return True
            End If
        Catch ex As Exception
            TraceWarning("Verbindung zum Client " & remoteAddr & " nicht möglich", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try
        Return False
    End Function

    ''Verbindung zum entferten Client beenden
    Public Sub Disconnect()
        Try
            ' Setting the stop flag first keeps the watchdog loop from reconnecting right after
            ' the close.
            _StopWatchdog = True
            CloseConnection()
        Catch ex As Exception
            TraceWarning("", ex, Log.TraceMessage.DisplayTypes.Log_Only)
        End Try
    End Sub

    'Verbindung zum Server
    Public Sub BindToServer(ByVal Server As TCP_Server, ByVal newSocket As Socket)
        ' Server-side setup: takes over an accepted socket, wraps it in a read/write stream and
        ' starts receiving. No watchdog thread is started here.
        Try
            myServer = Server
            mySocket = newSocket
            ' READ AND WRITE
            myStream = New NetworkStream(mySocket, FileAccess.ReadWrite)
            ' Connected is raised before the receive thread starts, so handlers run before any
            ' data is processed.
            RaiseEvent Connected(Me)
            Start_Thread_Recieve()
        Catch ex As Exception
            TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the watchdog to stage 0 and restarts its timer. It is called on every complete
    ''' received message, on close, and before reconnect attempts.
    ''' </summary>
    Private Sub ClearWatchdog()
        _WatchdogLevel = 0
        _WatchDog_LastTime = Now
    End Sub
    ''' <summary>
    ''' Start of the current watchdog interval; the stages compare elapsed seconds against it.
    ''' </summary>
    Private _WatchDog_LastTime As DateTime = Now
    ''' <summary>
    ''' Stage of the no-traffic ladder, from 0 to 3; see the stage logic in Watchdog.
    ''' </summary>
    Private _WatchdogLevel As Int32
    ''' <summary>
    ''' Ends the Watchdog loop at its next check; set by Disconnect and Dispose.
    ''' </summary>
    Private _StopWatchdog As Boolean



    ''' <summary>
    ''' Loop of the outgoing-connection thread, run every 100 ms until the client is disposed or
    ''' stopped. Each pass sends queued data and steps the no-traffic stages while connected. While
    ''' disconnected, it either reconnects or disposes the client.
    ''' </summary>
    Private Sub Watchdog()
        ThreadTracker.AddThread("TCP_Client Watchdog")
        _WatchDog_LastTime = Now

        While Not (disposedValue Or _StopWatchdog)
            Try
                Dim _WatchDogSeconds As Int32
                ' TotalSeconds is rounded when converted to Int32, so the thresholds below compare
                ' whole seconds.
                _WatchDogSeconds = Now.Subtract(_WatchDog_LastTime).TotalSeconds
                If IsConnected Then
                    Try
                        If SendQueue IsNot Nothing Then
                            Dim ToSend As String = Nothing
                            SyncLock SendQueue_Lock
                                ' Sends at most 21 queued items per pass (cc 0 to 20) as one
                                ' write. Each item is followed by CRLF and LineEndChar, and Send
                                ' adds one more pair at the end.
                                For cc = 0 To 50
                                    If SendQueue Is Nothing OrElse SendQueue.Count = 0 Or cc > 20 Then
                                        Exit For
                                    Else
                                        ToSend &= SendQueue.Dequeue & vbCrLf & LineEndChar
                                    End If
                                Next
                            End SyncLock
                            ' The send happens outside the lock, so callers of SendInQueue are not
                            ' blocked by a slow network write.
                            If ToSend IsNot Nothing Then Me.Send(ToSend)
                        End If
                    Catch ex As Exception
                        TraceError(ex)
                    End Try
                    ''Watchdog Client
                    If _WatchDogSeconds < 30 Then
                        'OK
                    ElseIf _WatchDogSeconds > 60 And _WatchdogLevel = 0 Then
                        '1.Druchlauf > 60 sek
                        _WatchdogLevel = 1
                        ' With no received message for over 60 seconds, stage 1 sends a HELLO and
                        ' restarts the timer. More than 30 seconds without traffic after that,
                        ' stage 2 sends another HELLO, and a further 30 seconds leads to stage 3,
                        ' which closes. For example, silence from time 0 gives HELLO at about 61
                        ' s, HELLO at about 92 s and a close at about 123 s. Any complete message
                        ' resets to stage 0.
                        _WatchDog_LastTime = Now
                        TraceInformation("<" & mID & "> Watchdog Level 1")
                        Me.Send("HELLO" & vbCrLf)
                    ElseIf _WatchDogSeconds > 30 And _WatchdogLevel = 1 Then
                        '2.Druchlauf > 30 sek
                        _WatchdogLevel = 2
                        _WatchDog_LastTime = Now
                        TraceWarning("<" & mID & "> Watchdog Level 2")
                        Me.Send("HELLO" & vbCrLf)
                    ElseIf _WatchDogSeconds > 30 And _WatchdogLevel = 2 Then
                        '3.Druchlauf > 30 sek
                        _WatchdogLevel = 3
                        TraceWarning("<" & mID & "> Watchdog Level 3 --> Trenne Verbindung! ")
                        ' CloseConnection calls ClearWatchdog, so the disconnected branch starts
                        ' its 10-second count from this moment.
                        Me.CloseConnection()
                    End If

                Else
                    '''Keine Verbindung
                    If _WatchDogSeconds > 10 Then      '10 Sek ohne Verbindung
                        ' The timer is reset before each reconnect attempt, so attempts are spaced
                        ' more than 10 seconds apart.
                        ClearWatchdog()
                        If Not String.IsNullOrEmpty(remoteAddr) Then
                            ' Reconnects with the address, port and address mode stored by
                            ' ConnectTCPClient.
                            ConnectClient()
                        Else
                            ' A client with no remote address has no target to reconnect to, so it
                            ' disposes itself.
                            Dispose()
                        End If
                    End If
                End If
                System.Threading.Thread.Sleep(100)
            Catch ex As Exception
                Try
                    If Not _StopWatchdog Then
                        TraceError(ex)
                        ' After an unexpected error the loop waits 10 seconds before the next
                        ' pass, unless it is stopping.
                        System.Threading.Thread.Sleep(10000)
                    End If
                Catch
                End Try
            End Try
        End While
        ' Cleared so Start_Thread_Watchdog creates a new thread on the next connect.
        Thread_Watchdog = Nothing
    End Sub

    Private _CheckingWatchdogAndSendQueue As Boolean = False
    ''' <summary>
    ''' True while a CheckWatchdogAndSendQueue pass is running.
    ''' </summary>
    Friend ReadOnly Property CheckingWatchdogAndSendQueue As Boolean
        Get
            Return _CheckingWatchdogAndSendQueue
        End Get
    End Property

    ''' <summary>
    ''' A single pass of the same send-queue and watchdog logic as the Watchdog loop, meant to be
    ''' called from outside instead of running a dedicated thread. Passes longer than 500 ms are
    ''' logged.
    ''' </summary>
    Friend Sub CheckWatchdogAndSendQueue(State As Object)
        ThreadTracker.AddThread("TCP_Client Watchdog&Send Client:" & CStr(ID))
        ' A call that arrives while a pass is still running returns at once instead of running a
        ' second pass in parallel.
        If _CheckingWatchdogAndSendQueue Then Exit Sub
        _CheckingWatchdogAndSendQueue = True
        Try
            Dim t = Now
            Dim _WatchDogSeconds As Int32
            _WatchDogSeconds = Now.Subtract(_WatchDog_LastTime).TotalSeconds
            If IsConnected Then
                Try
                    If SendQueue IsNot Nothing Then
                        Dim ToSend As String = Nothing
                        Dim cc As Int32 = 0
                        SyncLock SendQueue_Lock
                            ' Drains at most 21 items per call, joined the same way as in
                            ' Watchdog.
                            While SendQueue IsNot Nothing AndAlso Not (SendQueue.Count = 0 Or cc > 20)
                                ToSend &= SendQueue.Dequeue & vbCrLf & LineEndChar
                                cc += 1
                            End While
                        End SyncLock
                        If ToSend IsNot Nothing Then Me.Send(ToSend)
                    End If
                Catch ex As Exception
                    TraceError(ex)
                End Try
                ''Watchdog Client
                If _WatchDogSeconds < 30 Then
                    'OK
                ElseIf _WatchDogSeconds > 60 And _WatchdogLevel = 0 Then
                    '1.Druchlauf > 60 sek
                    _WatchdogLevel = 1
                    _WatchDog_LastTime = Now
                    TraceInformation("<" & mID & "> Watchdog Level 1")
                    Me.Send("HELLO" & vbCrLf)
                ElseIf _WatchDogSeconds > 30 And _WatchdogLevel = 1 Then
                    '2.Druchlauf > 30 sek
                    _WatchdogLevel = 2
                    _WatchDog_LastTime = Now
                    TraceWarning("<" & mID & "> Watchdog Level 2")
                    Me.Send("HELLO" & vbCrLf)
                ElseIf _WatchDogSeconds > 30 And _WatchdogLevel = 2 Then
                    '3.Druchlauf > 30 sek
                    _WatchdogLevel = 3
                    TraceWarning("<" & mID & "> Watchdog Level 3 --> Trenne Verbindung! ")
                    Me.CloseConnection()
                End If

            Else
                '''Keine Verbindung
                If _WatchDogSeconds > 10 Then      '10 Sek ohne Verbindung
                    ClearWatchdog()
                    If Not String.IsNullOrEmpty(remoteAddr) Then
                        ConnectClient()
                    Else
                        Dispose()
                    End If
                End If
            End If
            If Now.Subtract(t).TotalMilliseconds > 500 Then
                TraceWarning("CheckWatchdogAndSendQueue takes long: " & Now.Subtract(t).TotalMilliseconds & " ms CLIENT:" & ID)
            End If
        Catch ex As Exception
            TraceError(ex)
        End Try
        _CheckingWatchdogAndSendQueue = False
    End Sub
#Region " IDisposable Support "
    ''' <summary>
    ''' Once set, this flag also ends the Watchdog loop at its next check.
    ''' </summary>
    Private disposedValue As Boolean = False        ' Redundanter Aufruf ermitteln

    ' Der Einfachheit halber besteht die Dispose-Prozedur vollständig aus dem Bereinigungscode – sowohl für den verwalteten als auch für
    '  den nicht verwalteten Code.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Cleanup runs at most once; repeated calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                ' Managed Resources freigeben
                Try
                    ' Clearing Form first means commands received during teardown run directly
                    ' instead of being posted to the Form.
                    Form = Nothing
                    ' The stop flag is set before Disconnect, so the watchdog cannot reconnect
                    ' during teardown.
                    _StopWatchdog = True
                    Disconnect()
                    If Thread_Watchdog IsNot Nothing Then
                        Thread_Watchdog.Abort()
                        Thread_Watchdog = Nothing
                    End If
                Catch ex As Exception
                    TraceError(ex)
                End Try
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Paradigma richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        ' No finalizer is shown in this class, so this call has no effect on this class's own
        ' cleanup.
        GC.SuppressFinalize(Me)
        ' Raised on every call, even when cleanup had already run before.
        RaiseEvent Disposed()
    End Sub
#End Region

End Class
End Namespace
