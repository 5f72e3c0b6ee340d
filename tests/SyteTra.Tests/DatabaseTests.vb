Imports System.Threading
Imports SyteTra
Imports SyteTra.DB
Imports SyteTra.Tests.ServicesTests

''' <summary>
''' Database work of the base library over DBConnection's ODBC branch, against the PostgreSQL DSN
''' written by .ci/db-setup (name in SYTETRA_ODBC_DSN, default SyteTraTest).
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Table handler for the tests: CreateObject answers with a fresh DBRowHandler, which is why
    ''' the tests cast the results of Load and Item to DBRowHandler and read rows by column name.
    ''' </summary>
    Public Class Kunden
        Inherits DBTableHandler
        Public Overrides Function CreateObject(NewDBItem As Object) As Object
            Return New DBRowHandler
        End Function
    End Class

    ''' <summary>
    ''' Target object for ReadRowValue; the tests pass the lower-case column names name, aktiv and
    ''' seit as member names, and these reach the properties Name, Aktiv and Seit.
    ''' </summary>
    Public Class Kunde
        Public Property Name As String
        Public Property Aktiv As Boolean
        Public Property Seit As Date
    End Class

    Friend Shared ReadOnly Property DSN As String
        Get
            ' When the variable is unset, GetEnvironmentVariable returns Nothing and If falls back
            ' to the default DSN name.
            Return If(Environment.GetEnvironmentVariable("SYTETRA_ODBC_DSN"), "SyteTraTest")
        End Get
    End Property

    ''' <summary>
    ''' Name is the connection name that table handlers later refer to through ConnectionName, so
    ''' each test gives its handler the same name it opened its connection under; the log writer is
    ''' set up before the connection is built.
    ''' </summary>
    Friend Shared Function OpenConnection(Name As String) As DBConnection
        NewLogWriter()
        Dim Con As New DBConnection(Name, "DSN=" & DSN, DBConnection.ConnectionTyps.ODBC, "", "")
        ' On failure the assertion message carries the text of the exception the connection kept,
        ' or nothing when it kept none.
        Assert.True(Con.IsOpen, If(Con.LastExection Is Nothing, "", Con.LastExection.ToString))
        Return Con
    End Function

    ''' <summary>Runs SQL with Values as its ODBC parameters (?) and gives the first value of the answer.</summary>
    Private Shared Function Query(Con As DBConnection, SQL As String, ParamArray Values As Object()) As Object
        ' Parameters are positional: ODBC binds each ? in the order the parameters are added, so
        ' Values must follow the order of the placeholders; ExecuteScalar gives the first column
        ' of the first row.
        Using Cmd = Con.GetCommand(SQL)
            For Each Value In Values
                Dim Parameter = Cmd.CreateParameter()
                Parameter.Value = Value
                Cmd.Parameters.Add(Parameter)
            Next
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Creates a table of its own for one test and fills it with the given rows.</summary>
    Friend Shared Function NewTable(Con As DBConnection, Columns As String, ParamArray Rows As Object()()) As String
        ' Format "N" gives 32 hex digits without hyphens; eight of them make the table name unique
        ' per test, so parallel or repeated runs don't collide on a table.
        Dim T = "kunden_" & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' CreateTable_Statement gives the head of the statement, and Columns supplies the
        ' parenthesised column list.
        Con.SqlExecuteNonQuery(Con.CreateTable_Statement(T) & Columns)
        For Each Row In Rows
            ' One ? per value of the row, so {1, "Anna"} gives "values (?,?)" bound to 1 and
            ' "Anna"; only the table name enters the SQL text, never the values.
            Query(Con, "insert into " & T & " values (" & String.Join(",", Row.Select(Function(V) "?")) & ")", Row)
        Next
        Return T
    End Function

    Private Shared Function Names(Rows As ArrayList) As String()
        ' Keeps the order Load returned, so the assertions check sorting as well as content.
        Return Rows.Cast(Of DBRowHandler).Select(Function(R) CStr(R("name"))).ToArray
    End Function

    <Fact>
    Public Sub TableHandlerLoadsFindsChangesAndDeletesRowsByKey()
        Dim Con = OpenConnection("Stamm")
        Dim T = NewTable(Con, "(id integer primary key, name varchar(20))", {1, "Anna"}, {2, "Bernd"}, {3, "Carl"})
        Try
            Dim Handler As New Kunden With {.TableName = T, .ConnectionName = "Stamm"}
            ' The first argument of Load is the filter and the fourth the sort order: with id > 1
            ' and name desc, Anna is left out and Carl comes before Bernd.
            Assert.Equal({"Carl", "Bernd"}, Names(Handler.Load("id > 1", , , "name desc")))

            ' Item takes the key as text, "2", although the id column is an integer.
            Dim Bernd As DBRowHandler = Handler.Item("2")
            Bernd("name") = "Berta"
            Bernd.Update()
            ' The query reads the table directly, so it proves that Update wrote the change back
            ' and didn't only alter the row in memory.
            Assert.Equal("Berta", Query(Con, "select name from " & T & " where id = ?", 2))

            ' A key that is not loaded gives a new row, which its first Update inserts.
            Dim Dora As DBRowHandler = Handler.Item("9")
            ' Detached means the row belongs to no DataTable yet, so Update must insert it rather
            ' than update it.
            Assert.Equal(DataRowState.Detached, Dora.Row.RowState)
            Dora("id") = 9
            Dora("name") = "Dora"
            Dora.Update()
            Assert.Equal("Dora", Query(Con, "select name from " & T & " where id = ?", 9))

            CType(Handler.Item("3"), DBRowHandler).Delete()
            ' A count of zero shows that Delete removed row 3 in the database itself.
            Assert.Equal(0, CInt(Query(Con, "select count(*) from " & T & " where id = ?", 3)))

            ' A handler that is no reference table fetches a key it has not loaded from the database.
            Dim Einzeln As New Kunden With {.TableName = T, .ConnectionName = "Stamm", .IsRefTable = False}
            ' This handler has loaded only row 1, so its lookup of key 2 has to come from the
            ' database, where it sees the earlier rename to Berta.
            Assert.Equal({"Anna"}, Names(Einzeln.Load("id = 1")))
            Assert.Equal("Berta", CType(Einzeln.Item("2"), DBRowHandler)("name"))
        Finally
            ' Finally drops the table and closes the connection even when an assertion fails, so a
            ' failing test leaves no table behind.
            Con.SqlExecuteNonQuery("drop table " & T)
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReloadLeavesOutRowsDeletedInTheDatabase()
        Dim Con = OpenConnection("Abgleich")
        Dim T = NewTable(Con, "(id integer primary key, name varchar(20))", {1, "Anna"}, {2, "Bernd"}, {3, "Carl"})
        Try
            Dim Handler As New Kunden With {.TableName = T, .ConnectionName = "Abgleich"}
            ' An empty filter loads all three rows.
            Assert.Equal(3, Handler.Load("").Count)
            Query(Con, "delete from " & T & " where id = ?", 2)
            ' With the third argument True, Load reloads: the row deleted behind the handler's
            ' back is gone from the result, and DBObjects drops from three entries to two.
            Assert.Equal({"Anna", "Carl"}, Names(Handler.Load("", , True, "name")))
            Assert.Equal(2, Handler.DBObjects.Count)
        Finally
            Con.SqlExecuteNonQuery("drop table " & T)
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ANewRowIsSavedWithItsCreatorAndCreationDate()
        Dim Con = OpenConnection("Anlage")
        Dim T = NewTable(Con, "(id integer primary key, name varchar(20), angelegt_von varchar(20), angelegt_am varchar(40))")
        ' CurrentPersonalID is Shared, so its old value is kept here and restored in Finally;
        ' otherwise "agent1" would carry over into other tests.
        Dim Creator = DBTableHandler.CurrentPersonalID
        Try
            DBTableHandler.CurrentPersonalID = "agent1"
            ' CreatePersonKey and CreateDateKey name the columns that the handler fills when it
            ' saves a new row.
            Dim Handler As New Kunden With {.TableName = T, .ConnectionName = "Anlage", .CreatePersonKey = "angelegt_von", .CreateDateKey = "angelegt_am"}
            ' The row from Add is only written once Adding is called, after its key and name are
            ' set.
            Dim Row = Handler.Add()
            Row("id") = 1
            Row("name") = "Anna"
            Handler.Adding(Row)
            Assert.Equal("agent1", Query(Con, "select angelegt_von from " & T & " where id = ?", 1))
            ' angelegt_am is varchar(40), so the check is only that a text value was stored, not
            ' its form.
            Assert.IsType(Of String)(Query(Con, "select angelegt_am from " & T & " where id = ?", 1))
        Finally
            DBTableHandler.CurrentPersonalID = Creator
            Con.SqlExecuteNonQuery("drop table " & T)
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RowValuesAreConvertedByTheTypeOfTheirColumn()
        Dim Con = OpenConnection("Werte")
        Dim T = NewTable(Con, "(id integer primary key, name varchar(10), menge integer, rabatt double precision, seit timestamp, aktiv boolean)",
                         {1, "Anna", 3, 1.5, #1/2/2024#, True})
        Try
            Dim Handler As New Kunden With {.TableName = T, .ConnectionName = "Werte"}
            ' Row is the DataRow behind the handler; SetRowValue changes it in memory only, and
            ' nothing reaches the database until Update.
            Dim Row = CType(Handler.Item("1"), DBRowHandler).Row

            ' Numbers are read up to the first character that is not part of one; "" and Nothing store DBNull.
            DBFunctions.SetRowValue(Row, "menge", "42 Stück")
            DBFunctions.SetRowValue(Row, "rabatt", "7.5 Prozent")
            ' Both values are compared as Double because the integer and double precision columns
            ' hand back different types.
            Assert.Equal({42.0, 7.5}, {CDbl(Row("menge")), CDbl(Row("rabatt"))})
            DBFunctions.SetRowValue(Row, "menge", "")
            DBFunctions.SetRowValue(Row, "rabatt", Nothing)
            Assert.Equal({True, True}, {IsDBNull(Row("menge")), IsDBNull(Row("rabatt"))})
            ' Text is cut to the column's length, then trimmed.
            DBFunctions.SetRowValue(Row, "name", "Annabella Maria")
            ' name is varchar(10): "Annabella Maria" cut to ten characters is "Annabella " with a
            ' trailing space, and trimming leaves "Annabella".
            Assert.Equal("Annabella", Row("name"))
            DBFunctions.SetRowValue(Row, "seit", #3/4/2025#)

            Dim Kunde As New Kunde
            For Each Column In {"name", "aktiv", "seit"}
                DBFunctions.ReadRowValue(Row, Column, Kunde, Column)
            Next
            Assert.Equal("Annabella", Kunde.Name)
            Assert.True(Kunde.Aktiv)
            Assert.Equal(#3/4/2025#, Kunde.Seit)

            Handler.Update(Row)
            ' coalesce shows the DBNull in menge as -1 and the cast keeps only the date of seit,
            ' so the expected text proves that Update stored the trimmed name, the null and the
            ' new date together.
            Assert.Equal("Annabella/-1/2025-03-04", Con.ExecuteSingleCommand("select name || '/' || coalesce(menge, -1) || '/' || cast(seit as date) from " & T))
        Finally
            Con.SqlExecuteNonQuery("drop table " & T)
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReadingARowValueTellsWhetherTheColumnWasRead()
        NewLogWriter()
        ' No database is needed here: a DataTable built in memory whose aktiv column holds DBNull.
        Dim Table As New System.Data.DataTable
        Table.Columns.Add("name", GetType(String))
        Table.Columns.Add("aktiv", GetType(String))
        Dim Row = Table.Rows.Add("Anna", DBNull.Value)
        Dim Name As Object = "", Kunde As New Kunde With {.Aktiv = True}
        Assert.True(DBFunctions.ReadRowValue(Row, "name", Name))
        ' The column exists, so this reads True although its value is DBNull, and Kunde.Aktiv is
        ' turned from True to False.
        Assert.True(DBFunctions.ReadRowValue(Row, "aktiv", Kunde, "aktiv"))
        ' A missing column gives False and leaves Name at the "Anna" read before.
        Assert.False(DBFunctions.ReadRowValue(Row, "fehlt", Name))
        Assert.Equal({"Anna", False}, {Name, Kunde.Aktiv})
    End Sub

    <Fact>
    Public Sub SqlIdentifiersAreCheckedAndCleaned()
        ' Empty text means no finding; each finding is one line ending in vbCrLf, so a name with a
        ' space and a leading # gives two lines.
        Assert.Equal("", DBFunctions.CheckValidSQLIdentifier("Kunden"))
        Assert.Equal("Identifier contains Spaces - This may result in unexpected behaviour!" & vbCrLf &
                     "Identifier may not start with #!" & vbCrLf, DBFunctions.CheckValidSQLIdentifier("#Neue Kunden"))
        ' The space becomes an underscore, the hyphen is dropped and Ä becomes AE.
        Assert.Equal("Preis_nettoAErger", DBFunctions.ReplaceInvalidCharacters("Preis netto-Ärger"))
        ' A name in brackets comes back unchanged, spaces included.
        Assert.Equal("[Preis netto]", DBFunctions.ReplaceInvalidCharacters("[Preis netto]"))
    End Sub

    <Fact>
    Public Sub GridHandlerSavesADeletedRowAndItsRefreshButtonReloads()
        Dim Con = OpenConnection("Liste")
        Dim T = NewTable(Con, "(id integer primary key, name varchar(20))", {1, "Anna"}, {2, "Bernd"})
        Try
            Using Form As New Form
                Dim Source As New BindingSource
                Dim Grid As New DataGridView With {.Dock = DockStyle.Fill, .DataSource = Source}
                Dim Navigator As New BindingNavigator(True)
                Dim Save As New ToolStripButton("Speichern")
                Dim Refresh As New ToolStripButton("Neu laden")
                Navigator.Items.AddRange({Save, Refresh})
                Form.Controls.AddRange({Grid, Navigator})
                Dim Handler As New Kunden With {.TableName = T, .ConnectionName = "Liste"}
                Dim GridHandler As New TS_GridHandler(Grid, Source, Navigator, Handler, Save, Refresh)
                ' The form is shown so the grid binds and creates its rows; DoEvents lets pending
                ' window messages run before the checks.
                Form.Show()
                GridHandler.Load("", , , "name")
                Application.DoEvents()

                Source.Position = 0
                ' Position 0 is Anna because loading sorted by name; the deletion happens in the
                ' binding first and enables Save until it is written.
                Navigator.DeleteItem.PerformClick()
                Assert.True(Save.Enabled)
                Save.PerformClick()
                Assert.False(Save.Enabled)
                ' string_agg over the rows left gives "Bernd" alone once the deletion of Anna is
                ' saved.
                Assert.Equal("Bernd", Con.ExecuteSingleCommand("select string_agg(name, ',') from " & T))

                ' The row goes straight into the table, so only the reload button can bring it
                ' into both the handler's table and the grid.
                Query(Con, "insert into " & T & " values (?, ?)", 3, "Carl")
                Refresh.PerformClick()
                Application.DoEvents()
                Assert.Equal({"Bernd", "Carl"}, Handler.Table.Rows.Cast(Of DataRow).Select(Function(R) CStr(R("name"))).ToArray)
                Assert.Equal({"Bernd", "Carl"}, {Grid.Rows(0).Cells("name").Value, Grid.Rows(1).Cells("name").Value})
            End Using
        Finally
            Con.SqlExecuteNonQuery("drop table " & T)
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OdbcConnectionOpensAgainAfterTheServerDroppedIt()
        Dim Con = OpenConnection("Verbindung")
        Dim Other As New DBConnection("Verwaltung", "DSN=" & DSN, DBConnection.ConnectionTyps.ODBC, "", "")
        Try
            ' pg_backend_pid gives the server process of this session, which the second connection
            ' then terminates.
            Dim Pid = Con.ExecuteSingleCommand("select pg_backend_pid()")
            Query(Other, "select pg_terminate_backend(?)", Pid)
            ' Termination does not finish at once, so the loop polls every 50 ms, for at most ten
            ' seconds, until the process leaves pg_stat_activity.
            Dim Until = Now.AddSeconds(10)
            While CInt(Query(Other, "select count(*) from pg_stat_activity where pid = ?", Pid)) > 0 AndAlso Now < Until
                Thread.Sleep(50)
            End While

            ' The failed query hands back its error instead of throwing, and the next one opens the connection again.
            Assert.IsAssignableFrom(Of Exception)(Con.ExecuteSingleCommand("select 1"))
            Assert.Equal(2, CInt(Con.ExecuteSingleCommand("select 2")))
        Finally
            Other.Dispose()
            Con.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OdbcConnectionWithAWrongPasswordStaysClosedAndKeepsItsError()
        NewLogWriter()
        ' uid and pwd in the connection string replace the login of the DSN, so the server refuses
        ' the connection.
        Using Con As New DBConnection("Falsch", "DSN=" & DSN & ";uid=sytetra;pwd=falsch", DBConnection.ConnectionTyps.ODBC, "", "")
            Assert.False(Con.IsOpen)
            Assert.Contains("password authentication failed", Con.LastExection.Message)
            ' Unlike ExecuteSingleCommand, which hands back its error, SqlExecuteNonQuery throws
            ' its own exception and keeps the cause as InnerException.
            Dim Failed = Assert.Throws(Of Exception)(Sub() Con.SqlExecuteNonQuery("select 1"))
            Assert.Equal("Error executing DML.", Failed.Message)
            Assert.NotNull(Failed.InnerException)
        End Using
    End Sub

    ''' <summary>SQL Server can't be had here: its CREATE/ALTER statements are built without a server.</summary>
    <Fact>
    Public Sub SqlServerCreateAndAlterStatementsAreWrittenInTSql()
        Using Con As New DBConnection("Bau", "Data Source=sqlserver;Initial Catalog=Agent;Integrated Security=True", DBConnection.ConnectionTyps.SQL, "", "", False)
            ' DataTypes is looked up by number; the expected text below shows keys 4, 3, -9 and 5
            ' giving int, decimal, nvarchar and smallint.
            Dim Types = Con.DataTypes
            ' Seed and increment "1" and "1" with the key flag give IDENTITY(1,1) NOT NULL, length
            ' 10 gives decimal(10,2), and CreatePrimary_Statement closes the column list itself.
            Assert.Equal("CREATE TABLE [Orders] ([ID] [int]  IDENTITY(1,1) NOT NULL , [Price] [decimal](10,2) NULL ," & vbNewLine &
                         "CONSTRAINT [PK_Orders] PRIMARY KEY  CLUSTERED([ID])  ON [PRIMARY] ) ON [PRIMARY]",
                         Con.CreateTable_Statement("Orders") & "(" & Con.CreateField_Statement("ID", Types(4), 0, True, "1", "1") & ", " &
                         Con.CreateField_Statement("Price", Types(3), 10, False, "", "") & Con.CreatePrimary_Statement("Orders", {"ID"}))
            ' Each field passed to AlterTable_Statement goes on its own tab-indented line after
            ' ADD, separated by commas; the "x" of Qty leaves no trace because the field is no
            ' identity.
            Assert.Equal("ALTER TABLE [Orders] " & vbNewLine & " ADD " & vbNewLine & vbTab & "[Note] [nvarchar](50) NULL , " & vbNewLine & vbTab & "[Qty] [smallint] NULL ",
                         Con.AlterTable_Statement("Orders", {Con.CreateField_Statement("Note", Types(-9), 50, False, "", ""),
                                                             Con.CreateField_Statement("Qty", Types(5), 0, False, "", "x")}))
        End Using
    End Sub
End Class
