' Accepts TCP connections on a background thread and keeps a shared list of connected clients.
' Start launches the listener thread, which polls for pending connections every 10 ms and passes
' each one to an asynchronous accept callback. The callback raises NewClient so a handler can
' supply an interpreter object, and only then wraps the socket in a TCP_Client and adds it to the
' list. A second watchdog thread walks the same list every 100 ms and queues each client's
' CheckWatchdogAndSendQueue on the thread pool. Client code reports traffic through the Friend
' Send methods, which re-raise the public events.
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Permissions

Namespace TCP
Public Class TCP_Server
    Implements IDisposable

    Public Event MessageReviced(sender As TCP_Client, data As String)
    Public Event Connected(sender As TCP_Client)
    Public Event Disconnected(sender As TCP_Client)
    ''' <summary>
    ''' Handlers set the ByRef argument to an object with a writable Client member; leaving it
    ''' Nothing makes the accept callback close the new socket.
    ''' </summary>
    Public Event NewClient(ByRef InterpreterClass As Object)

    ''' <summary>
    ''' Cleared only by Dispose; ListenTCP checks it in both loops, so the thread leaves within one
    ''' poll or restart cycle.
    ''' </summary>
    Private running As Boolean = True
    Private localAddr As IPAddress
    Private localPort As Integer
    Private myThread As Threading.Thread
    Private myListener As TcpListener
    ''' <summary>
    ''' Incremented on every pass of the inner listen loop, including passes that only sleep, so
    ''' client IDs increase but skip numbers.
    ''' </summary>
    Private ID As Integer
    ''' <summary>
    ''' Shared by the accept callback, the watchdog, SendToAll, RemoveClient and Dispose; Add and
    ''' Remove lock the list itself, while the loops index it without the lock.
    ''' </summary>
    Private _Clients As New List(Of TCP_Client)

    ''' <summary>
    ''' Returns 0 once Dispose has set the list to Nothing.
    ''' </summary>
    Public ReadOnly Property NbOfClients As Integer
        Get
            If _Clients IsNot Nothing Then
                Return _Clients.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list rather than a copy, so callers see additions and removals as they
    ''' happen.
    ''' </summary>
    Public ReadOnly Property Clients As Collections.Generic.List(Of TCP_Client)
        Get
            Return _Clients
        End Get
    End Property

    ''' <summary>
    ''' Friend so that TCP_Client code in the same assembly can raise the server's events.
    ''' </summary>
    Friend Sub SendMessageReviced(sender As TCP_Client, data As String)
        RaiseEvent MessageReviced(sender, data)
    End Sub

    Friend Sub SendConnected(sender As TCP_Client)
        RaiseEvent Connected(sender)
    End Sub
    Friend Sub SendDisconnected(sender As TCP_Client)
        RaiseEvent Disconnected(sender)
    End Sub

    ''' <summary>
    ''' The outer loop restarts listening after any exception: it stops the listener, sleeps one
    ''' second and calls Start again while running is True.
    ''' </summary>
    Public Sub ListenTCP()

        ThreadTracker.AddThread("TCP_Server ListenTCP")
        While running
            Try
                '' Bind to local IP Address...
                If myListener Is Nothing Then Exit Sub
                ' The Nothing check above ends the thread once Dispose has cleared the listener;
                ' Start runs again on every pass, after the Stop at the bottom of the loop.
                myListener.Start()
                '' Enter the listening loop.

                Logging.TraceInformation("Listen to " & myListener.LocalEndpoint.ToString)
                While Err.Number = 0 AndAlso running
                    Err.Clear()
                    ID += 1
                    If myListener IsNot Nothing Then

                        ' Polling with a short sleep instead of a blocking accept lets the loop
                        ' notice running turning False.
                        If Not myListener.Pending Then
                            Threading.Thread.Sleep(10)
                        Else
                            If myListener IsNot Nothing Then
                                ' BeginAcceptCallback receives the listener through AsyncState.
                                myListener.BeginAcceptTcpClient(AddressOf BeginAcceptCallback, myListener).AsyncWaitHandle.WaitOne()   'Delagates; waits until this connection is taken, so it is accepted once
                            End If
                        End If
                    End If
                End While

            Catch ex As Exception
                Logging.TraceWarning("Abbruch des TCP-Listeners", ex, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only)
            End Try
            ' Stopping before the one-second sleep closes the listening socket, so the next pass
            ' can call Start again.
            Try
                If myListener IsNot Nothing Then
                    myListener.Stop()
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
            Threading.Thread.Sleep(1000)

        End While
    End Sub
    ''' <summary>
    ''' The NewClient handlers decide whether an accepted connection is kept or closed at once.
    ''' </summary>
    Private Sub BeginAcceptCallback(ByVal ar As IAsyncResult)

        '' Get the listener that handles the client request.
        Dim newClient As TCP_Client = Nothing
        Try
            Dim listener As TcpListener = CType(ar.AsyncState, TcpListener)
            Dim InterpreterClass As Object = Nothing
            ' With several handlers, each sees the same variable, so the last assignment wins.
            RaiseEvent NewClient(InterpreterClass)
            If InterpreterClass IsNot Nothing Then
                newClient = New TCP_Client
                newClient.InterpreterClass = InterpreterClass
                newClient.ID = ID
                ' Late-bound; if the object has no settable Client member, the exception is logged
                ' by the Catch below.
                InterpreterClass.Client = newClient
                SyncLock _Clients
                    _Clients.Add(newClient)
                End SyncLock
                Logging.TraceInformation("<" & newClient.ID & "> TCP Socket Accepted " & myListener.LocalEndpoint.ToString & " Nb of connected clients: " & _Clients.Count)
                ' EndAcceptTcpClient completes the accept; only the underlying Socket is handed to
                ' the client, together with this server.
                newClient.BindToServer(Me, listener.EndAcceptTcpClient(ar).Client)
            Else
                Logging.TraceWarning("TCP_Server::ListenTCP | No interpreter - closing socket")
                ' Without an interpreter, the accept is still completed and the connection closed
                ' immediately.
                listener.EndAcceptTcpClient(ar).Close()
            End If
        Catch ex As Exception
            ' The client may already be in _Clients at this point, since it is added before
            ' binding.
            If newClient IsNot Nothing Then newClient.Dispose()
            Logging.TraceError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Exceptions from one client, such as a failed Send or an index made stale by a concurrent
    ''' removal, are swallowed so the remaining clients still receive the data.
    ''' </summary>
    Public Sub SendToAll(Data As String)
        For i = 0 To _Clients.Count - 1
            Dim client As TCP_Client
            Try
                client = _Clients(i)
                client.Send(Data)
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Appends vbNewLine after every item, e.g. items "A" and "B" give "A" &amp; vbNewLine &amp;
    ''' "B" &amp; vbNewLine, and sends that as one message.
    ''' </summary>
    Public Sub SendToAll(Col As Collection)
        Dim D As String = ""
        For Each s As String In Col
            D &= s & vbNewLine
        Next
        SendToAll(D)

    End Sub

    ''' <summary>
    ''' For a client that is no longer listed, it does nothing and logs nothing.
    ''' </summary>
    Public Sub RemoveClient(TCP_Client As TCP_Client)
        SyncLock _Clients
            If _Clients.Contains(TCP_Client) Then
                _Clients.Remove(TCP_Client)
                Logging.TraceInformation("Client <" & TCP_Client.ID & "> removed. - Nb of connected Clients:" & _Clients.Count)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' LocalIP "." selects IPAddress.Any, i.e. all local interfaces; any other value must parse as
    ''' an IP address or IPAddress.Parse throws. Nothing is bound here; the listener thread is only
    ''' created.
    ''' </summary>
    Public Sub New(LocalIP As String, ListenPort As Integer)


        Dim permission = New SocketPermission(PermissionState.Unrestricted)

        Me.localPort = ListenPort

        If LocalIP <> "." Then
            Me.localAddr = IPAddress.Parse(LocalIP)
            Me.myListener = New TcpListener(localAddr, ListenPort)
        Else
            myListener = New TcpListener(IPAddress.Any, ListenPort)
        End If


        Me.myThread = New System.Threading.Thread(AddressOf Me.ListenTCP)
        myThread.Name = "TCP-Server"

    End Sub

    ''' <summary>
    ''' Call once only; a second call throws, because a Thread cannot be started twice.
    ''' </summary>
    Public Sub Start()

        myThread.Start()
        Start_Thread_Watchdog()
    End Sub

    Private Thread_Watchdog As System.Threading.Thread
    Private Thread_Watchdog_Lock As Object = New Object
    ''' <summary>
    ''' Under the lock, an existing but dead watchdog is discarded and a new one is created with a
    ''' 256 KB stack. A live watchdog is left alone, so repeated calls keep a single one.
    ''' </summary>
    Private Sub Start_Thread_Watchdog()
        SyncLock Thread_Watchdog_Lock
            Try
                If Thread_Watchdog IsNot Nothing Then
                    If Not Thread_Watchdog.IsAlive Then
                        Logging.TraceInformation(">>KillWathchdog")

                        Thread_Watchdog.Abort()
                        Thread_Watchdog = Nothing
                    End If
                End If

                If Thread_Watchdog Is Nothing Then
                    Thread_Watchdog = New System.Threading.Thread(AddressOf ServerWatchdog, 256 * 1024)
                    Thread_Watchdog.Name = "Server Watchdog"
                    Thread_Watchdog.Priority = Threading.ThreadPriority.Normal
                    _StopWatchdog = False
                    Thread_Watchdog.Start()
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Runs until Dispose sets _StopWatchdog or disposedValue. Work is queued on the thread pool
    ''' only for clients whose CheckingWatchdogAndSendQueue is False, so a slow client does not
    ''' delay the others.
    ''' </summary>
    Private Sub ServerWatchdog()
        ThreadTracker.AddThread("TCP_Server ServerWatchdog")
        Do While (disposedValue = False) And (_StopWatchdog = False)
            Try
                Dim WTime As Date = Now
                For i = 0 To _Clients.Count - 1
                    Try
                        Dim client As TCP_Client = _Clients(i)
                        If client IsNot Nothing Then
                            If Not client.CheckingWatchdogAndSendQueue Then
                                Dim ThCTime As Date = Now
                                Threading.ThreadPool.QueueUserWorkItem(AddressOf client.CheckWatchdogAndSendQueue, Nothing)
                                ' Measures only the queuing call, not the client's work.
                                If Now.Subtract(ThCTime).TotalMilliseconds > 500 Then
                                    Logging.TraceWarning("ServerWatchdog takes long ..:" & Now.Subtract(ThCTime).TotalMilliseconds &
                                                         "  NbOf Clients: " & _Clients.Count & " CLIENT: " & client.ID)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                Next

                If Now.Subtract(WTime).TotalMilliseconds > 500 Then
                    Logging.TraceWarning("ServerWatchdog takes long: " & Now.Subtract(WTime).TotalMilliseconds & "ms   Nb of Clients: " & _Clients.Count)
                    ThreadTracker.LogAllThreads()
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

            Threading.Thread.Sleep(100)
        Loop
        ' Clearing the field lets Start_Thread_Watchdog create a fresh thread on its next call.
        Thread_Watchdog = Nothing
    End Sub

    Private _StopWatchdog As Boolean
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Shutdown order: the watchdog stops first so it no longer walks _Clients. Then running is
        ' cleared and the listener stopped so no new clients arrive. Each client is disposed next,
        ' and finally the listener thread gets up to 5 seconds to finish before it is aborted.
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    Try
                        If Thread_Watchdog IsNot Nothing Then
                            _StopWatchdog = True
                            Logging.TraceInformation("TCP_Server stop Watchdog")
                            Thread_Watchdog.Abort()
                            Thread_Watchdog = Nothing
                        End If
                    Catch ex As Exception

                    End Try

                    Logging.TraceInformation("TCP_Server stoping TCP-Listener")
                    running = False
                    myListener.Stop()
                    Logging.TraceInformation("TCP_Server stoping TCP-Clients")
                    ' Removes the client itself if C.Dispose did not already do so, so each pass
                    ' shrinks the list.
                    While _Clients.Count <> 0
                        Dim C As TCP_Client = _Clients(0)
                        C.Dispose()
                        If _Clients.Contains(C) Then
                            _Clients.Remove(C)
                        End If
                    End While
                    ' From here on, NbOfClients returns 0 and Clients returns Nothing.
                    _Clients = Nothing
                    Logging.TraceInformation("TCP-Server waiting for shutdown")
                    myThread.Join(5000)
                    myThread.Abort()
                    myThread = Nothing
                    Logging.TraceInformation("TCP-Server shutdown done")
                Catch ex As Exception
                    Logging.TraceError(ex)
                Finally
                    ' Cleared even when a step above throws, so the Nothing check in ListenTCP
                    ' ends that thread.
                    myListener = Nothing
                    myThread = Nothing
                End Try
            End If

        End If
        ' Set even when disposing is False, so later calls do nothing.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        '  Bereinigungscode in Die Methode Dispose(ByVal disposing as Boolean) einfügen.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
