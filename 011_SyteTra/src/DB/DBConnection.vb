' Wraps one database connection of ODBC, SQL Server or FIRE kind and keeps every instance in a
' shared registry keyed by name. It also builds commands, adapters, schema lists and DDL text in
' the dialect of that kind. The constructor stores the credentials and builds the provider
' connection from FullConnectionString, replacing any registered connection of the same name.
' GetCommand opens the connection before every command. A failed open or a broken state starts a
' thread-pool timer that keeps retrying until the connection reports Open. ExecuteSingleCommand
' runs its calls one at a time through the ExecuteList queue, waiting up to 30 seconds while
' pumping window messages. CheckTable reads the schema and then creates or extends a table from a
' late-bound table object.
Imports System.Data.Common
Imports System.Threading
Imports SyteTra.Log
Namespace DB
Public Class DBConnection
    Implements IDisposable

    ''' <summary>
    ''' Registry shared by all instances, keyed by Name. VB Collection keys ignore case, so "Main"
    ''' and "MAIN" share one slot. The constructor evicts an older holder of the same key. Dispose
    ''' removes the entry only while it still points at the disposing instance.
    ''' </summary>
    Public Shared Connections As Collection = New Collection
    ''' <summary>
    ''' Set at the end of every Dispose(Boolean) call, so the cleanup inside runs at most once.
    ''' </summary>
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe.
    ''' <summary>
    ''' OpenConnection sets this to True on every call. A reconnect tick that finds the connection
    ''' not open resets it to False.
    ''' </summary>
    Public TryedToOpen As Boolean = False
    ''' <summary>
    ''' Once FullConnectionString has been read for SQL or ODBC, this holds the merged string,
    ''' including the user and password taken from UserName and Password.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary> 
    ''' Connection to Database, if it is ODBC, SQL or Fire
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents Connection As System.Data.Common.DbConnection
    ''' <summary>
    ''' Exists only while a reconnect is pending. While it exists, OpenConnection leaves the opening
    ''' to this timer instead of calling Open itself. Its callback runs on a thread-pool thread, not
    ''' on the caller's thread.
    ''' </summary>
    Dim Timer_Reconnect As System.Threading.Timer
    ''' <summary>
    ''' Only the direct Open in OpenConnection records its failure here. Failures inside the
    ''' reconnect tick are only logged.
    ''' </summary>
    Public LastExection As Exception
    ''' <summary>
    ''' A Password that starts with "#" is treated as encrypted. FullConnectionString decrypts the
    ''' rest and trims it before putting it into the connection string.
    ''' </summary>
    Public Password, UserName As String
    Public Name As String = ""
    ''' <summary>
    ''' CreateConnection sets QuoteStart and QuoteEnd to double quotes for ODBC and to square
    ''' brackets for SQL. For FIRE both stay empty, so GetQuotedName returns names unchanged.
    ''' </summary>
    Public QuoteStart As String = ""
    Public QuoteEnd As String = ""
    Public ConnectionTyp As ConnectionTyps

    ''' <summary>
    ''' The numeric values let the kind be stored or passed as an integer, for example a stored 1
    ''' selects SQL.
    ''' </summary>
    Public Enum ConnectionTyps
        ODBC = 0
        SQL = 1
        FIRE = 2
    End Enum

    ''' <summary>
    ''' One row of GetTableInfo's result. Owner is left empty when the source reports no schema.
    ''' </summary>
    Class TableInfo
        Public TableName, Owner As String
    End Class
    ''' <summary>
    ''' One row of GetTableColumns's result. Which properties are filled depends on the connection
    ''' kind.
    ''' </summary>
    Class ColumnInfo
        Private m_Defined_Lenght As Integer
        Public Property TableName As String
        Public Property Owner As String
        Public Property Primary As Boolean
        Public Property Nullable As Boolean
        Public Property ColumnName As String
        Public Property TypName As String
        ''' <summary>
        ''' Backed by an Integer, so the setter needs numeric text: "12" reads back as "12", and
        ''' text that is not a number, such as an empty string, throws in CInt.
        ''' </summary>
        Public Property Defined_Lenght As String
            Get
                Return CStr(m_Defined_Lenght)
            End Get
            Set(value As String)
                m_Defined_Lenght = CInt(value)
            End Set
        End Property
        ''' <summary>
        ''' Provider type code kept as text. In the FIRE branch it holds the same value as TypName.
        ''' </summary>
        Public Property TypNb As String
    End Class

#Region "Execute Information"

    Public Executing As Boolean = False
    ''' <summary>
    ''' Holds one start time per running ExecuteSingleCommand call; a non-empty queue means a call
    ''' is in progress. Dispose sets it to Nothing, which turns BeginExecute, EndExecute and
    ''' WaitForNotExecution into no-ops.
    ''' </summary>
    Public ExecuteList As New Queue(Of Object)
    Private WaitForNotExecution_Lock As New Object
    ''' <summary>
    ''' Waits for the queue to drain before enqueuing, so a new entry is only added once earlier
    ''' calls have finished or timed out.
    ''' </summary>
    Public Sub BeginExecute()
        If ExecuteList Is Nothing Then Exit Sub
        WaitForNotExecution()
        ExecuteList.Enqueue(Now)
    End Sub
    ''' <summary>
    ''' Removes one entry per call. A call on an empty queue does nothing, so an unmatched
    ''' EndExecute cannot throw.
    ''' </summary>
    Public Sub EndExecute()
        If ExecuteList Is Nothing Then Exit Sub
        If ExecuteList.Count > 0 Then
            ExecuteList.Dequeue()
        End If
    End Sub

    ''' <summary>
    ''' Polls the queue instead of blocking, and DoEvents keeps the window message loop running
    ''' during the wait. The lock lets only one thread wait at a time; the same thread can still
    ''' re-enter it. If the queue is still busy after 30 seconds, the queue is cleared so that later
    ''' callers do not wait again. For example, a call stuck since 10:00:00 is dropped from the
    ''' queue at about 10:00:30.
    ''' </summary>
    Public Sub WaitForNotExecution()
        If ExecuteList Is Nothing Then Exit Sub
        SyncLock WaitForNotExecution_Lock
            Dim Start As Date = Now
            Do Until (ExecuteList.Count = 0 Or Now.Subtract(Start).TotalSeconds > 30)
                Windows.Forms.Application.DoEvents()
            Loop
            ' Decides on elapsed time alone. A queue that empties only after the 30 seconds are up
            ' still gets cleared and a warning logged.
            If Now.Subtract(Start).TotalSeconds > 30 Then
                ExecuteList.Clear()
                Logging.TraceWarning("Connection-WaitForNotExecution -TimeOut")
            End If
        End SyncLock
    End Sub

#End Region

#Region "Connection"
    ''' <summary>
    ''' Gets If Connection is Open or not
    ''' </summary>
    ''' <value>true, if connection is open</value>
    ''' <returns>True, if connection state is set to open</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsOpen(Optional ByVal CheckConnection As Boolean = False) As Boolean
        Get
            ' Returns False only when no connection object exists. Otherwise, if the connection is
            ' not open, the getter calls OpenConnection, so reading this property can open the
            ' connection or restart the reconnect timer. With CheckConnection it also sends a
            ' GetDate query to the server. A missing answer is only logged and does not change the
            ' result.
            If Connection Is Nothing = False Then
                If CheckConnection AndAlso Connection.State = ConnectionState.Open Then
                    ' On failure ExecuteSingleCommand returns the Exception object itself, and
                    ' IsDate is False for it, so a failed round trip lands here.
                    If (IsDate(ExecuteSingleCommand("Select GetDate()")) = False) Then
                        Logging.TraceWarning("DBConnection - IsOpen -> No Respose from Server in OpenState", Nothing, TraceMessage.DisplayTypes.Log_Only)
                    End If
                End If

                If Connection.State = ConnectionState.Open Then
                    Return True
                Else
                    ' If a reconnect timer exists, this call only restarts the timer and sleeps,
                    ' so the second check may still find the connection closed.
                    OpenConnection()
                    If Connection.State = ConnectionState.Open Then Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Creates a new DBconnection
    ''' </summary>
    ''' <param name="Name">Name of Connection</param>
    ''' <param name="ConnectionString">Connectionstring</param>
    ''' <param name="ConnectionTyp">What Kind is this Connection? (ODBC,SQL,FIRE)</param>
    ''' <param name="UserName">Username, will be saved to </param>
    ''' <param name="Password">Saved Password from INI</param>
    ''' <param name="OpenConnectionEmediately">Autoopen Database, set True, if not needed</param>
    ''' <remarks>Password must be Decoded (If encoded) by user</remarks>
    Public Sub New(ByVal Name As String, ByVal ConnectionString As String, ByVal ConnectionTyp As ConnectionTyps, ByVal UserName As String, ByVal Password As String, Optional ByVal OpenConnectionEmediately As Boolean = True)
        ' These fields must be set before CreateConnection runs, because FullConnectionString
        ' reads ConnectionTyp, UserName and Password.
        Me.ConnectionTyp = ConnectionTyp
        Me.Name = Name
        Me.Password = Password
        Me.UserName = UserName
        Me.ConnectionString = ConnectionString
        CreateConnection()

        ' Replaces the registered connection of the same name. Its timer is stopped and its
        ' connection disposed, but the old DBConnection object itself stays alive. Its later
        ' Dispose will not remove the new entry, because Dispose compares instances first.
        If Connections.Contains(Name) Then
            Dim ActiveConnection As DBConnection = Connections(Name)
            If ActiveConnection.Timer_Reconnect Is Nothing = False Then
                ActiveConnection.Timer_Reconnect.Dispose()
                ActiveConnection.Timer_Reconnect = Nothing
            End If
            ActiveConnection.Connection.Dispose()
            Connections.Remove(Name)
        End If
        ' Collection.Add throws if the key is already present, so the eviction above must come
        ' first.
        Connections.Add(Me, Name)
        ' Opening is the default. Passing False only creates the connection object; GetCommand or
        ' IsOpen opens it later.
        If OpenConnectionEmediately Then Me.OpenConnection()

    End Sub

    ''' <summary>
    ''' Merges UserName and Password into the configured string without overwriting values it
    ''' already holds. The merged result is written back to ConnectionString as a side effect. FIRE
    ''' connections get the string unchanged.
    ''' </summary>
    Private ReadOnly Property FullConnectionString As String
        Get
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL

                    Dim CSB As New SqlClient.SqlConnectionStringBuilder(ConnectionString)
                    ' With integrated security no user or password is added.
                    If CSB.IntegratedSecurity = False Then
                        ' Fills only empty slots. For example, "User ID=a" in the string wins over
                        ' UserName "b".
                        If String.IsNullOrEmpty(CSB.UserID) AndAlso String.IsNullOrEmpty(Me.UserName) = False Then
                            CSB.UserID = Me.UserName
                        End If
                        If String.IsNullOrEmpty(CSB.Password) AndAlso String.IsNullOrEmpty(Me.Password) = False Then
                            Dim Pwd As String = Me.Password
                            ' A leading "#" marks encrypted text: the rest goes through
                            ' Security.Cryptography.Decrypt and is trimmed before use.
                            If Pwd.StartsWith("#") Then
                                Pwd = Security.Cryptography.Decrypt(Pwd.Substring(1), Nothing).Trim
                            End If
                            CSB.Password = Pwd
                        End If

                    End If
                    ConnectionString = CSB.ConnectionString
                    Return CSB.ConnectionString
                Case ConnectionTyps.ODBC
                    ' In this branch Password must not be Nothing, because StartsWith is called on
                    ' it before any null check.
                    Dim CSB As New Odbc.OdbcConnectionStringBuilder(ConnectionString)
                    Dim Pwd As String = Me.Password
                    If Pwd.StartsWith("#") Then
                        Pwd = Security.Cryptography.Decrypt(Pwd.Substring(1), Nothing).Trim
                    End If
                    If String.IsNullOrEmpty(Pwd) = False Then
                        ' Fills whichever of pwd or password is present but empty. It adds pwd
                        ' only when neither key exists. A key that already holds a value is left
                        ' untouched.
                        If CSB.ContainsKey("pwd") AndAlso String.IsNullOrEmpty(CSB.Item("pwd").ToString) Then
                            CSB.Item("pwd") = Pwd
                        ElseIf CSB.ContainsKey("password") AndAlso String.IsNullOrEmpty(CSB.Item("password").ToString) Then
                            CSB.Item("password") = Pwd
                        ElseIf CSB.ContainsKey("password") = False And CSB.ContainsKey("pwd") = False Then
                            CSB.Add("pwd", Pwd)
                        End If
                    End If
                    ' Only the uid key is looked at. An empty uid is filled, a missing one is
                    ' added, and a filled one is kept.
                    If String.IsNullOrEmpty(UserName) = False Then
                        If CSB.ContainsKey("uid") AndAlso String.IsNullOrEmpty(CSB.Item("uid").ToString) Then
                            CSB.Item("uid") = UserName
                        ElseIf CSB.ContainsKey("uid") = False Then
                            CSB.Add("uid", UserName)
                        End If
                    End If
                    ConnectionString = CSB.ConnectionString
                    Return CSB.ConnectionString
                Case Else
            End Select
            Return ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Die Connection()-String mit kaschiertem Passwort wiedergeben
    ''' </summary>
    ''' <value></value>
    ''' <returns>Connection()-String mit kaschiertem Passwort</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnectionStringBlindPassword() As String
        Get
            ' Produces a string fit for logging. It rebuilds the full string (which also rewrites
            ' ConnectionString) and then masks the password. The SQL builder always gets a masked
            ' Password, even when none was set. ODBC masks only the pwd or password keys that
            ' exist.
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Dim CSB As New SqlClient.SqlConnectionStringBuilder(FullConnectionString)
                    CSB.Password = "******"
                    Return CSB.ConnectionString
                Case ConnectionTyps.ODBC
                    Dim CSB As New Odbc.OdbcConnectionStringBuilder(FullConnectionString)

                    For Each ToReplace In {"pwd", "password"}
                        If CSB.ContainsKey(ToReplace) Then
                            CSB.Item(ToReplace) = "********"
                        End If
                    Next

                    Return CSB.ConnectionString
            End Select
            ' For FIRE, the live connection's string is returned with a fixed placeholder text
            ' replaced by asterisks. This path needs Connection to be non-Nothing.
            Return Connection.ConnectionString.Replace("YOUR_MASTER_PASSWORD", "********")
        End Get
    End Property

    ''' <summary>
    ''' Wiedrholt das öffnen der Connection nach 10s, so lange bis es geklappt hat
    ''' </summary>
    ''' <remarks></remarks>
    Public Function OpenConnection() As Boolean
        ' Returns the real open state after the attempt. An already open connection returns True
        ' without logging. If a reconnect timer exists, the timer is restarted with a 10 ms delay
        ' and a 30 s period, then the thread sleeps 500 ms to give the first tick a chance.
        ' Otherwise Open is called directly. A failure is logged, stored in LastExection and
        ' starts the timer, so the first retry comes after 1 s and later ones every 30 s.
        TryedToOpen = True
        If Connection.State <> ConnectionState.Open Then
            Try
                ' The masked variant is used, so the log never shows the real password.
                Logging.WriteLine("Try to open connection " & Name & " " & ConnectionStringBlindPassword)
                If Timer_Reconnect Is Nothing = False Then
                    StartReconnectionTimer(10, 30000)
                    Thread.Sleep(500)
                Else
                    Connection.Open()
                    Logging.TraceInformation("Opening connection " & Name & " successfully:" & ConnectionStringBlindPassword)
                    ' A successful direct open discards the cached provider type table, so the
                    ' DataTypes property reloads it from the new connection.
                    If _DataTypes_Table Is Nothing = False Then
                        _DataTypes_Table.Dispose()
                        _DataTypes_Table = Nothing
                    End If
                End If
            Catch ex As Exception
                Logging.TraceError("Opening connection " & Name & " failed. ", ex)
                LastExection = ex
                If Connection.State <> ConnectionState.Open Then 'Nur New, wenn es noch nicht offen ist,, weil Connection  regeneriert wurde
                    ' The 1000 and 30000 are milliseconds: first retry one second after the
                    ' failure, then every 30 seconds until a tick sees Open.
                    StartReconnectionTimer(1000, 30000)
                End If
            End Try

        End If
        Return Connection.State = ConnectionState.Open
    End Function

    ''' <summary>
    ''' Gets The raw connection object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateConnection() As System.Data.Common.DbConnection

        ' Disposes any previous connection before building the new one. Because Connection is
        ' declared WithEvents, assigning it moves the StateChange handler to the new object.
        ' Errors from the provider constructor, such as a malformed string, are logged and not
        ' thrown.
        If Connection Is Nothing = False Then
            Connection.Dispose()
        End If

        Select Case Me.ConnectionTyp
            Case ConnectionTyps.ODBC

                Try
                    Connection = New Odbc.OdbcConnection(FullConnectionString)
                    ' The quote characters set here feed GetQuotedName and match those that
                    ' GetCommandBuilder uses for the same kind.
                    QuoteStart = """"
                    QuoteEnd = """"
                Catch ex As Exception
                    Logging.TraceError("Fehler beim Verbinden von ODBC-Connection " & Name, ex)
                End Try
            Case ConnectionTyps.SQL
                Try
                    Connection = New SqlClient.SqlConnection(FullConnectionString)
                    QuoteStart = "["
                    QuoteEnd = "]"
                Catch ex As Exception
                    Logging.TraceError("Fehler beim Verbinden von SQL-Connection " & Name, ex)
                End Try
            Case ConnectionTyps.FIRE
        End Select
        Return Connection
    End Function

    ''' <summary>
    ''' Execute a Single SQL Command to get a Single value (Max(ID),GetDate())
    ''' </summary>
    ''' <param name="SQLStatement"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExecuteSingleCommand(ByVal SQLStatement As String) As Object
        ' Same as the two-argument overload with a command timeout of 60 seconds.
        Return ExecuteSingleCommand(SQLStatement, 60)
    End Function

    ''' <summary>
    ''' Führt ein SQL-Statement aus (liefert dem Programm die hier benötigte Zahl zurück) 
    ''' </summary>
    ''' <param name="SQLStatement"></param>
    ''' <returns>Value-Object, das von der Datenbank ruckgemeldet wurde</returns>
    ''' <remarks></remarks>
    Public Function ExecuteSingleCommand(ByVal SQLStatement As String, ByVal CommandTimeout As Integer) As Object

        ' Returns the first column of the first row, or Nothing when there are no rows. A failure
        ' is not thrown: the Exception object itself is returned and logged. Callers must
        ' therefore check the type of the result, as IsOpen does with IsDate. The queue calls
        ' bracket the work so concurrent callers run one after another, and because the catch
        ' swallows errors, EndExecute is reached after a failed query.
        WaitForNotExecution()
        BeginExecute()
        Dim ResultObject As Object = Nothing
        ' GetCommand calls OpenConnection first, so a closed connection is reopened (or its
        ' reconnect scheduled) before the query runs.
        Dim CMD As DbCommand = Me.GetCommand(SQLStatement)
        CMD.CommandTimeout = CommandTimeout
        Try


            Using Reader As DbDataReader = CMD.ExecuteReader
                ' Stops after the first row; for "Select GetDate()" that is the server time as a
                ' Date.
                Do While Reader.Read
                    ResultObject = Reader.Item(0)
                    Exit Do
                Loop

                Reader.Close()
            End Using

        Catch ex As Exception
            ResultObject = ex
            Logging.TraceError("SQL Fehler: ", SQLStatement, ex)
        End Try
        If CMD Is Nothing = False Then CMD.Dispose()
        EndExecute()
        Return ResultObject
    End Function

    ''' <summary>
    ''' Returns new Command for Connection
    ''' </summary>
    ''' <param name="CommandText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCommand(ByVal CommandText As String) As DbCommand
        ' OpenConnection runs on every call. If it fails, the command is still built on the closed
        ' connection and fails only when executed. FIRE gets Nothing.
        OpenConnection()
        Select Case Me.ConnectionTyp
            Case ConnectionTyps.ODBC
                Dim Cmd As New Odbc.OdbcCommand(CommandText, Connection)
                Return Cmd
            Case ConnectionTyps.SQL
                Dim Cmd As New SqlClient.SqlCommand(CommandText, Connection)
                Return Cmd
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns new DataAdapter for Connection
    ''' </summary>
    ''' <param name="SelectCommandText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataAdapter(ByVal SelectCommandText As String) As DbDataAdapter
        ' The connection is not opened here; Fill opens a closed connection itself and closes it
        ' again. With OverwriteChanges, rows loaded again replace both the current and the
        ' original values of matching rows.
        Select Case Me.ConnectionTyp
            Case ConnectionTyps.ODBC
                Dim DA As New Odbc.OdbcDataAdapter(SelectCommandText, Me.Connection)
                DA.FillLoadOption = LoadOption.OverwriteChanges 'LoadOption.PreserveChanges <= hängt sich auf, sobald Spalten hinzugefügt wurden und mit Neuer Adapter gefüllt wird
                Return DA
            Case ConnectionTyps.SQL
                Dim DA As New SqlClient.SqlDataAdapter(SelectCommandText, Me.Connection)
                DA.FillLoadOption = LoadOption.OverwriteChanges
                Return DA
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns new DataAdapter for Connection
    ''' </summary>
    ''' <param name="DataAdapter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCommandBuilder(ByVal DataAdapter As DbDataAdapter) As Data.Common.DbCommandBuilder
        ' SetAllValues True makes the ODBC update commands write every column. False makes the SQL
        ' ones write only changed columns. Returns Nothing for FIRE.
        Select Case Me.ConnectionTyp
            Case ConnectionTyps.ODBC
                Dim DA As New Odbc.OdbcCommandBuilder(DataAdapter)
                DA.QuotePrefix = """"
                DA.QuoteSuffix = """"
                DA.SetAllValues = True
                Return DA
            Case ConnectionTyps.SQL
                Dim DA As New SqlClient.SqlCommandBuilder(DataAdapter)
                DA.QuotePrefix = "["
                DA.QuoteSuffix = "]"
                DA.SetAllValues = False
                Return DA
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns name, quoted in [ and ]
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuotedName(ByVal Name As String) As String
        ' Wraps with the kind's quote characters and escapes nothing inside. For example, Order
        ' becomes [Order] on SQL and "Order" on ODBC, and stays Order on FIRE.
        Return QuoteStart & Name & QuoteEnd
    End Function

    ''' <summary>
    ''' A broken connection schedules a reconnect 10 s later, retrying every 30 s. Reaching Open
    ''' stops any pending reconnect, which is how a successful tick or direct open ends the timer.
    ''' </summary>
    Private Sub Connection_StateChange(ByVal sender As Object, ByVal e As System.Data.StateChangeEventArgs) Handles Connection.StateChange
        If Connection.State = ConnectionState.Broken Then
            StartReconnectionTimer(10000, 30000)

        ElseIf Connection.State = ConnectionState.Open Then
            If Timer_Reconnect Is Nothing = False Then
                Timer_Reconnect.Dispose()
                Timer_Reconnect = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' StartIn and RetryIn are milliseconds. Any existing timer is disposed and the connection
    ''' closed before the new timer starts. For example, (10000, 30000) gives a first attempt after
    ''' 10 s and then one every 30 s. Errors are logged, not thrown.
    ''' </summary>
    Public Sub StartReconnectionTimer(ByVal StartIn As Integer, ByVal RetryIn As Integer)
        Try
            If Timer_Reconnect Is Nothing = False Then
                Timer_Reconnect.Dispose()
            End If
            Me.Connection.Close()
            If Me.ConnectionTyp = ConnectionTyps.FIRE Then
                Me.CreateConnection()
            End If
            Timer_Reconnect = New System.Threading.Timer(AddressOf Timer_Reconnect_Tick, Nothing, StartIn, RetryIn)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Timer, der sich versucht neu zu verbinden
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Private Sub Timer_Reconnect_Tick(ByVal state As Object)
        ' Each tick tries one Open and only logs a failure. The timer keeps firing at RetryIn
        ' until a tick finds the connection open, or until the StateChange handler disposes the
        ' timer on reaching Open.
        If Connection.State <> ConnectionState.Open Then
            ' Resetting this marks that the next open was triggered by the timer rather than by a
            ' caller.
            TryedToOpen = False
            Try
                If Connection.State = ConnectionState.Closed Then
                    Connection.Close()
                End If
            Catch ex As Exception
            End Try
            Try
                Connection.Open()
            Catch ex As Exception
                Logging.TraceWarning("Erneuter Verbindungsversuch zu " & Name & " fehlgeschlagen!", ex, TraceMessage.DisplayTypes.Log_Only)
            End Try
        Else
            If Timer_Reconnect Is Nothing = False Then
                Timer_Reconnect.Dispose()
                Timer_Reconnect = Nothing
            End If

        End If
    End Sub

#End Region

#Region "Database structure"

    ''' <summary>
    ''' The default "%" matches all tables, and a name containing " JOIN " returns an empty list at
    ''' once. If the connection cannot be opened, or the schema branch fails, Nothing is returned. A
    ''' failed SQL or FIRE query returns the list collected so far. CheckTable relies on the
    ''' difference between Nothing and an empty list.
    ''' </summary>
    Public Function GetTableInfo(Optional ByVal TableName As String = "%") As List(Of TableInfo)
        If TableName.ToUpper.Contains(" JOIN ") Then Return New List(Of TableInfo)
        If Me.IsOpen Then
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Dim Rep As New List(Of TableInfo)
                    ' Single quotes are doubled inside the literal, so O'Brien becomes
                    ' N'O''Brien'. The reader's columns 1 and 2 hold owner and table name.
                    Dim CMD As DbCommand = GetCommand("sp_tables N'" & TableName.Replace("'", "''") & "', N'%', NULL, N'''TABLE'''")
                    Try
                        Using Reader As DbDataReader = CMD.ExecuteReader
                            Do While Reader.Read
                                Dim TI As New TableInfo
                                TI.Owner = Reader.Item(1)
                                TI.TableName = Reader.Item(2)
                                Rep.Add(TI)
                            Loop
                            Reader.Close()
                        End Using
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                    CMD.Dispose()
                    Return Rep
                Case ConnectionTyps.FIRE
                    Dim Rep As New List(Of TableInfo)
                    Dim SQL = "Select RDB$RELATION_NAME, RDB$OWNER_NAME " & _
                    "FROM RDB$RELATIONS " & _
                    "WHERE RDB$FLAGS ='1' AND UPPER(RDB$RELATION_NAME) "
                    ' A name containing % is matched with LIKE, any other name with =. Both are
                    ' compared in upper case against the upper-cased relation name.
                    If TableName.Contains("%") Then
                        SQL &= " LIKE '" & TableName.ToUpper.Replace("'", "''") & "'"
                    Else
                        SQL &= " = '" & TableName.ToUpper.Replace("'", "''") & "'"
                    End If
                    SQL &= " ORDER BY RDB$RELATION_NAME"
                    Dim Cmd = Me.GetCommand(SQL)


                    Try
                        Dim Reader = Cmd.ExecuteReader
                        Do While Reader.Read
                            Dim TI As New TableInfo
                            ' TrimEnd removes trailing padding from the returned names.
                            TI.Owner = Reader.Item(1).ToString.TrimEnd
                            TI.TableName = Reader.Item(0).ToString.TrimEnd
                            Rep.Add(TI)
                        Loop
                        Reader.Close()
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                    Cmd.Dispose()
                    Return Rep
                Case Else
                    Try
                        Dim TableNameToFind As String = TableName
                        ' The restriction array is catalog, schema, table, and Nothing means no
                        ' restriction, so "%" becomes all tables here instead of a pattern.
                        If TableName = "%" Then TableNameToFind = Nothing
                        Dim SchemaTable = Connection.GetSchema("Tables", {Nothing, Nothing, TableNameToFind})
                        Dim Source As New BindingSource
                        Source.DataSource = SchemaTable
                        ' Sorting through a BindingSource yields the rows ordered by TABLE_NAME
                        ' without changing the schema table itself.
                        Source.Sort = "TABLE_NAME"
                        Dim RT As New List(Of TableInfo)
                        For Each ERow As DataRowView In Source
                            Dim TI As New TableInfo
                            ' Providers name the schema column TABLE_SCHEMA or TABLE_SCHEM, so
                            ' both are tried. With neither, Owner stays empty.
                            If SchemaTable.Columns.Contains("TABLE_SCHEMA") Then
                                TI.Owner = ERow("TABLE_SCHEMA").ToString.TrimEnd
                            ElseIf SchemaTable.Columns.Contains("TABLE_SCHEM") Then
                                TI.Owner = ERow("TABLE_SCHEM").ToString.TrimEnd
                            End If
                            TI.TableName = ERow("TABLE_NAME").ToString.TrimEnd
                            RT.Add(TI)
                        Next
                        Return RT
                    Catch ex As Exception
                        Logging.TraceError(ex)

                    End Try
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same open and Nothing rules as GetTableInfo. WithEmptyItem puts a blank first entry into the
    ''' SQL result only, and only once the column query has started reading. The ColumnName filter
    ''' is applied only in the SQL branch.
    ''' </summary>
    Public Function GetTableColumns(ByVal TableName As String, Optional ByVal ColumnName As String = "%", Optional WithEmptyItem As Boolean = False) As List(Of ColumnInfo)
        If Me.IsOpen Then

            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Dim PrimaryRows As New List(Of String)
                    ' Primary key columns are gathered first so each column row can be flagged. A
                    ' failure here is ignored and leaves every Primary False.
                    Dim CMD As DbCommand = GetCommand("sp_pkeys N'" & TableName.Replace("'", "''") & "'")
                    Try
                        Using Reader = CMD.ExecuteReader
                            Do While Reader.Read
                                PrimaryRows.Add(Reader.Item(3).ToString)
                            Loop
                            Reader.Close()
                        End Using
                    Catch ex As Exception

                    End Try

                    Dim RTi As New List(Of ColumnInfo)
                    ' The sp_columns arguments are table, owner pattern %, qualifier NULL and
                    ' column pattern, each with quotes doubled.
                    CMD = GetCommand("sp_columns N'" & TableName.Replace("'", "''") & "', N'%', NULL, N'" & ColumnName.Replace("'", "''") & "'")
                    Try
                        Using Reader As DbDataReader = CMD.ExecuteReader
                            If WithEmptyItem Then
                                Dim TI As New ColumnInfo
                                TI.ColumnName = ""
                                RTi.Add(TI)
                            End If
                            Do While Reader.Read
                                Dim TI As New ColumnInfo
                                TI.Owner = Reader.Item(1).ToString
                                TI.TableName = Reader.Item(2).ToString
                                TI.ColumnName = Reader.Item(3).ToString
                                TI.TypName = Reader.Item(5).ToString
                                TI.TypNb = Reader.Item(4).ToString
                                TI.Defined_Lenght = Reader.Item(6).ToString
                                ' A nonzero value in column 10 means the column accepts nulls.
                                TI.Nullable = IIf(Reader.Item(10) = 0, False, True)
                                ' The List lookup compares exactly, so the key column name must
                                ' match in case.
                                TI.Primary = PrimaryRows.Contains(TI.ColumnName)
                                RTi.Add(TI)
                            Loop
                            Reader.Close()
                        End Using
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                    CMD.Dispose()
                    Return RTi

                ' Returns name, numeric type code and length in field-position order. Owner,
                ' Nullable and Primary stay at their defaults.
                Case ConnectionTyps.FIRE
                    Dim RT As New List(Of ColumnInfo)
                    Dim CMD As DbCommand = GetCommand("Select  RDB$RELATION_FIELDS.RDB$RELATION_NAME, " & _
                                                      "RDB$RELATION_FIELDS.RDB$FIELD_NAME, " & _
                                                      "RDB$FIELDS.RDB$FIELD_TYPE, " & _
                                                      "RDB$FIELDS.RDB$FIELD_LENGTH " & _
                                                      "FROM RDB$RELATION_FIELDS, RDB$FIELDS " & _
                                                      "WHERE RDB$RELATION_FIELDS.RDB$FIELD_SOURCE = RDB$FIELDS.RDB$FIELD_NAME " & _
                                                      "AND  RDB$RELATION_FIELDS.RDB$RELATION_NAME = '" & TableName.Trim.ToUpper.Replace("'", "''") & "' " & _
                                                      "ORDER BY RDB$FIELD_POSITION")
                    Try
                        Dim Reader = CMD.ExecuteReader
                        Do While Reader.Read
                            Dim TI As New ColumnInfo
                            TI.TableName = Reader.Item(0).ToString.TrimEnd
                            TI.ColumnName = Reader.Item(1).ToString.TrimEnd
                            TI.TypName = Reader.Item(2).ToString.TrimEnd
                            TI.TypNb = Reader.Item(2).ToString.TrimEnd
                            TI.Defined_Lenght = Reader.Item(3).ToString.TrimEnd
                            RT.Add(TI)
                        Loop
                        Reader.Close()
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                    CMD.Dispose()
                    Return RT

                Case Else
                    Try
                        Dim TestName As String = TableName
                        If TableName = "%" Then TestName = Nothing
                        ' Same restriction layout as in GetTableInfo. Rows are sorted by
                        ' ORDINAL_POSITION, so with "%" the columns of all tables are mixed by
                        ' position.
                        Dim SchemaTable = Connection.GetSchema("Columns", {Nothing, Nothing, TestName})
                        Dim Source As New BindingSource
                        Source.DataSource = SchemaTable
                        Source.Sort = "ORDINAL_POSITION"
                        Dim RT As New List(Of ColumnInfo)
                        For Each ERow As DataRowView In Source
                            ' Each row has its own Try, so one row that cannot be converted is
                            ' logged and skipped while the rest are still returned.
                            Try
                                Dim TI As New ColumnInfo
                                If SchemaTable.Columns.Contains("TABLE_SCHEMA") Then
                                    TI.Owner = ERow("TABLE_SCHEMA").ToString.TrimEnd
                                ElseIf SchemaTable.Columns.Contains("TABLE_SCHEM") Then
                                    TI.Owner = ERow("TABLE_SCHEM").ToString.TrimEnd
                                End If
                                TI.TableName = ERow("TABLE_NAME").ToString
                                TI.ColumnName = ERow("COLUMN_NAME").ToString
                                ' TYPE_NAME is preferred, with DATA_TYPE as the numeric code.
                                ' Without TYPE_NAME the name comes from DATA_TYPE or
                                ' COLUMN_DATA_TYPE.
                                If SchemaTable.Columns.Contains("TYPE_NAME") Then
                                    TI.TypName = ERow("TYPE_NAME").ToString
                                    If SchemaTable.Columns.Contains("DATA_TYPE") Then TI.TypNb = Val(ERow("DATA_TYPE").ToString)
                                Else
                                    If SchemaTable.Columns.Contains("DATA_TYPE") Then
                                        TI.TypName = ERow("DATA_TYPE")
                                    ElseIf SchemaTable.Columns.Contains("COLUMN_DATA_TYPE") Then
                                        TI.TypName = ERow("COLUMN_DATA_TYPE")
                                    End If

                                End If
                                If SchemaTable.Columns.Contains("COLUMN_SIZE") Then
                                    TI.Defined_Lenght = ERow("COLUMN_SIZE")
                                ElseIf SchemaTable.Columns.Contains("CHARACTER_MAXIMUM_LENGTH") Then
                                    TI.Defined_Lenght = Val(ERow("CHARACTER_MAXIMUM_LENGTH").ToString)
                                End If
                                ' Providers report nullability as "YES" or "True". Any other text
                                ' counts as not nullable.
                                If ERow("IS_NULLABLE").ToString = "YES" Then
                                    TI.Nullable = True
                                ElseIf ERow("IS_NULLABLE").ToString = "True" Then
                                    TI.Nullable = True
                                Else
                                    TI.Nullable = False
                                End If
                                RT.Add(TI)
                            Catch ex As Exception
                                Logging.TraceError(ex)
                            End Try
                        Next
                        Return RT
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Legt bei nicht exitent Table die Table mit allen FeldInfos an und prüft, ob die Spalten alle vorhanden sind
    ''' </summary>
    ''' <param name="Table"></param>
    ''' <remarks></remarks>
    Public Sub CheckTable(ByVal Table As Object)
        ' Table is late-bound and needs TableName, Fields and Indexes, and optionally fillFirst.
        ' Resume Next also catches errors raised inside the called procedures: an error there ends
        ' that procedure, and CheckTable carries on after the call.
        On Error Resume Next

        Dim TInfo As List(Of TableInfo) = Me.GetTableInfo(Table.TableName)
        ' Only an empty list means the table is missing. Nothing (connection not open or lookup
        ' failed) goes to CheckFields.
        If TInfo Is Nothing = False AndAlso TInfo.Count = 0 Then
            CreateTable(Table)
        Else
            CheckFields(Table)
        End If

    End Sub

    ''' <summary>
    ''' Legt eine Tabelle nach Vorgaben aussem Tabellenobjekt an
    ''' </summary>
    ''' <param name="Table"></param>
    ''' <remarks></remarks>
    Private Sub CreateTable(ByVal Table As Object)
        ' Builds CREATE TABLE with square brackets whatever the connection kind. Each Fields entry
        ' is followed by ", ". Table.Indexes is appended as-is and has to complete the statement,
        ' including the closing parenthesis. After a successful create, Table.fillFirst runs for
        ' initial rows; if it is missing, that is only logged.
        Dim SQL As String
        Dim Integer1 As Integer
        Dim C As Microsoft.VisualBasic.Collection
        C = Table.Fields
        Dim Command As DbCommand
        SQL = "CREATE TABLE [" & Table.TableName & "] (" & vbCrLf
        ' VB Collection items are numbered from 1, hence the 1-to-Count loop.
        For Integer1 = 1 To C.Count
            SQL = SQL & C.Item(Integer1) & ", " & vbCrLf
        Next
        SQL = SQL & Table.Indexes
        Logging.WriteLine(SQL)
        Err.Clear()
        Command = GetCommand(SQL)
        Try
            Command.ExecuteNonQuery()
            Try
                Table.fillFirst()
            Catch ex As Exception
                Logging.WriteLine("No FillFirst Information in " & Table.TableName)
            End Try
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Command.Dispose()
    End Sub

    ''' <summary>
    ''' Prüfen, ob Alle Rows in der Datenbank angelegt sind
    ''' </summary>
    ''' <param name="Table"></param>
    ''' <remarks></remarks>
    Private Sub CheckFields(ByVal Table As Object)
        ' Adds every field definition whose column is missing. The name is read between the first
        ' "[" and the next "]": for "[Price] decimal(10,2) NULL", PFrom is 2, PTo is 7, and Mid
        ' returns Price. The comparison with the existing columns ignores case.
        Dim SQL As String
        Dim Integer1 As Integer
        Dim Collection As New Microsoft.VisualBasic.Collection
        Collection = Table.Fields
        If Collection Is Nothing Then Exit Sub
        Dim Command As DbCommand
        Dim FN, TN As String
        Dim PFrom, PTo As Integer
        Dim Exist As Boolean
        Dim BestN As List(Of ColumnInfo) = GetTableColumns(Table.tableName)
        For Integer1 = 1 To Collection.Count
            TN = Collection.Item(Integer1)
            PFrom = InStr(1, TN, "[") + 1
            PTo = InStr(PFrom, TN, "]")
            FN = Mid(TN, PFrom, PTo - PFrom)
            Exist = False
            For Each Item In BestN
                If Item.ColumnName.ToUpper = FN.ToUpper Then
                    Exist = True
                    Exit For
                End If
            Next
            If Exist = False Then
                ' The whole definition string follows ADD, so each missing column is created with
                ' its type and nullability.
                SQL = "ALTER TABLE [" & Table.TableName & "] ADD " & Collection(Integer1)


                Command = GetCommand(SQL)
                Try

                    Command.ExecuteNonQuery()
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
                Command.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns only the statement head, for example "CREATE TABLE [Orders] " on SQL. The caller
    ''' appends the column list.
    ''' </summary>
    Public Function CreateTable_Statement(ByVal TableName As String) As String
        Return "CREATE TABLE " & GetQuotedName(TableName) & " "
    End Function

    ''' <summary>
    ''' SQL puts one ADD before a comma-separated list. FIRE writes ADD before every definition,
    ''' such as "ADD A, ADD B". On ODBC only the "ALTER TABLE" head comes back. An empty array
    ''' returns "".
    ''' </summary>
    Public Function AlterTable_Statement(TableName As String, ByVal FieldText() As String) As String
        If FieldText.Length > 0 Then
            Dim SQL As String = "ALTER TABLE " & GetQuotedName(TableName) & " " & vbNewLine
            Dim Converted As String = ""
            For Each f In FieldText
                Select Case Me.ConnectionTyp
                    Case ConnectionTyps.SQL
                        If Converted = "" Then
                            Converted &= " ADD " & vbNewLine
                        Else
                            Converted &= ", " & vbNewLine
                        End If
                        Converted &= vbTab & f
                    Case ConnectionTyps.FIRE
                        If Converted = "" Then

                        Else
                            Converted &= ", " & vbNewLine
                        End If
                        Converted &= vbTab & " ADD " & f
                End Select

            Next
            Return SQL & Converted
        End If
        Return ""
    End Function

    ''' <summary>
    ''' For SQL, the name is quoted unless it already starts with "[", and the type name is quoted
    ''' too. Types with IDs 3 and 2 (decimal and numeric in the SQL table) get length and decimals;
    ''' other non-fixed types get the length only. Identity is added when both identity arguments
    ''' are numeric. Example: Price, decimal, 10, nullable gives "[Price] [decimal](10,2) NULL ".
    ''' </summary>
    Public Function CreateField_Statement(ByVal FieldName As String, ByVal DataType As DataTypes, ByVal Lenght As Integer, ByVal NotNull As Boolean, ByVal IDENTITY_Start As String, ByVal IDENTITY_Step As String, Optional Decimals As Integer = 2) As String
        Select Case Me.ConnectionTyp
            Case ConnectionTyps.SQL
                Dim Rep As String = ""

                If FieldName.StartsWith("[") = False Then FieldName = GetQuotedName(FieldName)
                Rep &= FieldName & " "
                Rep &= GetQuotedName(DataType.Name)
                If DataType.LengthIsFix Then
                    Rep &= " "
                Else
                    If DataType.ID = 3 Or DataType.ID = 2 Then
                        Rep &= "(" & Lenght.ToString & "," & Decimals.ToString & ") "
                    Else
                        Rep &= "(" & Lenght.ToString & ") "
                    End If

                End If
                If IsNumeric(IDENTITY_Start) And IsNumeric(IDENTITY_Step) Then

                    Rep &= " IDENTITY(" & Val(IDENTITY_Start) & "," & Val(IDENTITY_Step) & ") "
                End If
                If NotNull Then
                    Rep &= "NOT NULL "
                Else
                    Rep &= "NULL "
                End If
                Return Rep
            ' The FIRE variant has no identity or scale. A nullable column gets DEFAULT NULL, and
            ' names stay unquoted because QuoteStart is empty.
            Case ConnectionTyps.FIRE
                Dim Rep As String = ""

                FieldName = GetQuotedName(FieldName)
                Rep &= FieldName & " "
                Rep &= vbTab & GetQuotedName(DataType.Name)
                If DataType.LengthIsFix Then
                    Rep &= " "
                Else
                    Rep &= "(" & Lenght & ") "
                End If
                If NotNull Then
                    Rep &= vbTab & "NOT NULL "
                Else
                    Rep &= vbTab & "DEFAULT NULL "
                End If
                Return Rep
            Case ConnectionTyps.ODBC
                Return ""
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Joins the quoted key names, for example "[ID], [Pos]". The SQL and FIRE forms begin with a
    ''' comma and end with ")", closing the column list that CREATE TABLE opened. An empty array
    ''' returns just ")", and ODBC returns "".
    ''' </summary>
    Public Function CreatePrimary_Statement(ByVal TableName As String, ByVal FieldNames() As String) As String
        If FieldNames.Length > 0 Then
            Dim Rep As String = ""
            For Each FN In FieldNames
                If Rep <> "" Then Rep &= ", "
                Rep &= GetQuotedName(FN)
            Next
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Return "," & vbNewLine & "CONSTRAINT [PK_" & TableName & "] PRIMARY KEY  CLUSTERED(" & Rep & ")  ON [PRIMARY] ) ON [PRIMARY]"
                Case ConnectionTyps.FIRE
                    Return "," & vbNewLine & "CONSTRAINT PK_" & TableName & " PRIMARY KEY  (" & Rep & ") )"
                Case Else

            End Select
            Return ""

        Else
            Return ")"
        End If
    End Function

#End Region

#Region "Database Objects"

    ''' <summary>
    ''' Cache of the provider's DataTypes schema, used by the ODBC path. A successful direct open
    ''' and Dispose both drop it.
    ''' </summary>
    Private _DataTypes_Table As DataTable
    ''' <summary>
    ''' SQL and FIRE return a new fixed table on each call, keyed by the type code that
    ''' CreateField_Statement reads through ID. Other kinds read the provider schema once and key it
    ''' by SQLType, with the first row winning for a duplicate code. If the connection cannot be
    ''' opened or reading fails, the result is empty.
    ''' </summary>
    Public ReadOnly Property DataTypes As Dictionary(Of Integer, DataTypes)
        Get
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Dim Rep As New Dictionary(Of Integer, DataTypes)
                    Rep.Add(4, New DataTypes(4, "int", "", True))
                    Rep.Add(-5, New DataTypes(-5, "bigint", "", True))
                    Rep.Add(-2, New DataTypes(-2, "binary", "", False))
                    Rep.Add(-7, New DataTypes(-7, "bit", "", True))
                    Rep.Add(1, New DataTypes(1, "char", "", False))
                    Rep.Add(11, New DataTypes(11, "datetime", "", True))
                    Rep.Add(3, New DataTypes(3, "decimal", "", False))
                    Rep.Add(6, New DataTypes(6, "float", "", True))
                    Rep.Add(-4, New DataTypes(-4, "image", "", True))
                    Rep.Add(-8, New DataTypes(-8, "nchar", "", False))
                    Rep.Add(-10, New DataTypes(-10, "ntext", "", True))
                    Rep.Add(2, New DataTypes(2, "numeric", "", False))
                    Rep.Add(-9, New DataTypes(-9, "nvarchar", "", False))
                    Rep.Add(7, New DataTypes(7, "real", "", True))
                    Rep.Add(-11, New DataTypes(-11, "smalldatetime", "", True))
                    Rep.Add(5, New DataTypes(5, "smallint", "", True))
                    Rep.Add(-3, New DataTypes(-3, "varbinary", "", False))
                    Rep.Add(-150, New DataTypes(-150, "sql_variant", "", True))
                    Rep.Add(-1, New DataTypes(-1, "text", "", True))
                    Rep.Add(12, New DataTypes(12, "varchar", "", False))
                    Return Rep
                Case ConnectionTyps.FIRE
                    Dim Rep As New Dictionary(Of Integer, DataTypes)
                    Rep.Add(8, New DataTypes(8, "INTEGER", "", True))
                    Rep.Add(261, New DataTypes(261, "BLOB SUB_TYPE TEXT ", "Memo (Blob)", True))
                    Rep.Add(37, New DataTypes(37, "VARCHAR", "", False))
                    Rep.Add(7, New DataTypes(7, "SMALLINT", "", True))
                    Rep.Add(35, New DataTypes(35, "TIMESTAMP", "", True))
                    Rep.Add(27, New DataTypes(27, "DOUBLE PRECISION", "", True))
                    Return Rep
            End Select
            If Connection.State <> ConnectionState.Open Then OpenConnection()
            If Connection.State = ConnectionState.Open Then
                Try
                    If _DataTypes_Table Is Nothing Then
                        _DataTypes_Table = Connection.GetSchema("DataTypes")

                    End If
                    Dim Rep As New Dictionary(Of Integer, DataTypes)
                    For Each Row As DataRow In _DataTypes_Table.Rows
                        ' The last argument is the fixed-length flag, taken here from
                        ' IsFixedLength. CreateField_Statement writes no size for fixed-length
                        ' types.
                        Dim DT As New DataTypes(CInt(Row("SQLType")), CStr(Row("TypeName")), CStr(Row("TypeName")), CBool(Row("IsFixedLength")))
                        If Rep.ContainsKey(CInt(Row("SQLType"))) = False Then
                            Rep.Add(CInt(Row("SQLType")), DT)
                        End If
                    Next
                    Return Rep
                Catch ex As Exception
                    Logging.TraceError(ex)
                End Try
            End If
            Return New Dictionary(Of Integer, DataTypes)
        End Get
    End Property

    ''' <summary>
    ''' Gets the String that is needed in SQL-Select, when lines should be limited
    ''' </summary>
    ''' <value></value>
    ''' <returns>(TOP )</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NameOfTop As String
        Get
            ' Returns the row-limit keyword with a trailing space, so a caller can write "Select "
            ' & NameOfTop & "10 *". FIRE gets FIRST, every other kind TOP.
            Select Case Me.ConnectionTyp
                Case ConnectionTyps.SQL
                    Return "TOP "
                Case ConnectionTyps.FIRE
                    Return "FIRST "
                Case ConnectionTyps.ODBC
                    Return "TOP "
                Case Else
                    Return "TOP "
            End Select
        End Get
    End Property

#End Region

#Region "IDisposable Support"

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The timer is stopped before the connection is closed and disposed. Clearing ExecuteList
        ' to Nothing turns BeginExecute, EndExecute and WaitForNotExecution into no-ops
        ' afterwards. Because disposedValue is set outside the If, a call with disposing False
        ' also blocks any later cleanup.
        If Not Me.disposedValue Then
            If disposing Then
                ' Removes this instance's entry from the shared list, if it still holds the name.
                If Connections.Contains(Name) AndAlso Connections(Name) Is Me Then Connections.Remove(Name)
                If Timer_Reconnect Is Nothing = False Then
                    Timer_Reconnect.Dispose()
                    Timer_Reconnect = Nothing
                End If
                If _DataTypes_Table Is Nothing = False Then
                    _DataTypes_Table.Dispose()
                    _DataTypes_Table = Nothing
                End If
                If Me.Connection Is Nothing = False Then
                    Me.Connection.Close()
                    Me.Connection.Dispose()
                End If
                If Me.ExecuteList Is Nothing = False Then
                    Me.ExecuteList.Clear()
                    Me.ExecuteList = Nothing
                End If
                Me.Connection = Nothing
                Me.Name = Nothing
                Me.LastExection = Nothing
                Me.ConnectionTyp = ConnectionTyps.ODBC
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    ''' <summary>
    ''' Executes SQL Non Query Transaction
    ''' </summary>
    ''' <param name="SQL">Insert, update, delete statements</param>
    ''' <param name="DBCon">DBConnection</param>
    ''' <returns>If -2, then exception has been triggered</returns>
    ''' <remarks></remarks>
    Public Shared Function SqlExecuteNonQuery(ByVal SQL As String, ByVal DBCon As DBConnection) As Integer
        ' Returns the affected row count. A missing connection or a command that could not be
        ' built (FIRE) throws at once. Execution errors are rethrown with the provider exception
        ' as InnerException, not returned as a code. Unlike ExecuteSingleCommand, it does not wait
        ' on the ExecuteList queue.
        Dim sqlCmd As DbCommand = Nothing
        If DBCon Is Nothing = False Then sqlCmd = DBCon.GetCommand(SQL)
        If sqlCmd Is Nothing Then Throw New Exception("Cannot execute DML because DBCommand Is Nothing.")
        Dim RowsAffected As Integer = 0
        Try
            RowsAffected = sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception("Error executing DML.", ex)
        End Try
        Return RowsAffected
    End Function

    ''' <summary>
    ''' Executes SQL Non Query Transaction
    ''' </summary>
    ''' <param name="SQL">Insert, update, delete statements</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SqlExecuteNonQuery(ByVal SQL As String) As Integer
        ' Same behavior as the shared overload, on this instance.
        Dim sqlCmd As DbCommand = Nothing
        sqlCmd = GetCommand(SQL)
        If sqlCmd Is Nothing Then Throw New Exception("Cannot execute DML because DBCommand Is Nothing.")
        Dim RowsAffected As Integer = 0
        Try
            RowsAffected = sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw New Exception("Error executing DML.", ex)
        End Try
        Return RowsAffected
    End Function


    ''' <summary>
    ''' Executes SQL Non Query Transaction
    ''' </summary>
    ''' <param name="SQL">Select Statement to execute</param>
    ''' <param name="DBCon">DBConnection</param>
    ''' <returns>Datatable, if executed succesfully else throws exception</returns>
    ''' <remarks></remarks>
    Public Shared Function SqlExecuteReader(ByVal SQL As String, ByVal DBCon As DBConnection, TableName As String) As DataTable
        ' Loads the whole result into a new DataTable named TableName and returns it. Errors are
        ' rethrown wrapped, like SqlExecuteNonQuery. The Finally closes the reader and disposes
        ' the command on both outcomes.
        Dim resTable As DataTable = Nothing
        Dim sqlCmd As DbCommand = Nothing
        If DBCon Is Nothing = False Then sqlCmd = DBCon.GetCommand(SQL)
        If sqlCmd Is Nothing Then Throw New Exception("Cannot execute DML because DBCommand Is Nothing.")
        Dim sqlReader As DbDataReader = Nothing
        Try
            sqlReader = sqlCmd.ExecuteReader()
            resTable = New DataTable(TableName)
            resTable.Load(sqlReader, LoadOption.PreserveChanges)
            sqlReader.Close()
        Catch ex As Exception
            resTable = Nothing
            Throw New Exception("Error executing DML.", ex)
        Finally
            If sqlReader Is Nothing = False Then sqlReader.Close()
            sqlCmd.Dispose()
        End Try
        Return resTable
    End Function

    ''' <summary>
    ''' Executes SQL Non Query Transaction
    ''' </summary>
    ''' <param name="SQL">Select Statement to execute</param>
    ''' <returns>Datatable, if executed succesfully else throws exception</returns>
    ''' <remarks></remarks>
    Public Function SqlExecuteReader(ByVal SQL As String, TableName As String) As DataTable
        ' Instance form of the shared reader above, with the same loading, wrapping and cleanup.
        Dim resTable As DataTable = Nothing
        Dim sqlCmd As DbCommand = Nothing
        sqlCmd = GetCommand(SQL)
        If sqlCmd Is Nothing Then Throw New Exception("Cannot execute DML because DBCommand Is Nothing.")
        Dim sqlReader As DbDataReader = Nothing
        Try
            sqlReader = sqlCmd.ExecuteReader()
            resTable = New DataTable(TableName)
            resTable.Load(sqlReader, LoadOption.PreserveChanges)
            sqlReader.Close()
        Catch ex As Exception
            resTable = Nothing
            Throw New Exception("Error executing DML.", ex)
        Finally
            If sqlReader Is Nothing = False Then sqlReader.Close()
            sqlCmd.Dispose()
        End Try
        Return resTable
    End Function


End Class
End Namespace
