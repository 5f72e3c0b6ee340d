' Shows a dialog where the user edits SQL Server connection settings. It can also test the
' connection, create a database, and fill the database and language lists from the server. The
' form's controls and one shared SqlConnectionStringBuilder are copied back and forth: UpdateGUI
' copies builder to controls, and UpdateSqlConnectionStringBuilder copies controls to builder
' before any server access. The connection test opens a connection on a worker thread while the UI
' thread polls a shared field and keeps pumping messages. ShowDialog returns OK only after Apply
' has passed validation and a successful connection test; ConnectionString is set at that same
' moment.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms

Namespace DB
''' <summary>
''' Microsoft SQL Database Connection Setup Dialog.
''' </summary>
Public Class MSSQLDatabaseSetupDialog

    ''' <summary>
    ''' Points the default string at this computer by name, so "Data Source=.\SQLExpress" on a
    ''' machine named HOST becomes "Data Source=HOST\SQLExpress".
    ''' </summary>
    Public Shared ReadOnly Property DefaultMachineConnectionString() As String
        Get
            Return MSSQLDatabaseSetupDialog.DefaultConnectionString.Replace("Data Source=.\", "Data Source=" & My.Computer.Name & "\")
        End Get
    End Property

    ''' <summary>
    ''' Fallback settings used when the caller passes an empty connection string or one that cannot
    ''' be parsed.
    ''' </summary>
    Public Shared ReadOnly DefaultConnectionString As String = "Data Source=.\SQLExpress;Initial Catalog=Databasename;Persist Security Info=True;Integrated Security=True;Current Language=German"
    ''' <summary>
    ''' Value returned by both ShowDialog overloads, in place of the form's own DialogResult; only a
    ''' successful Apply sets it to OK.
    ''' </summary>
    Private result As DialogResult = DialogResult.Cancel
    ''' <summary>
    ''' Working copy of the settings that every server call connects with; it is rebuilt from the
    ''' controls before each test, create or list refresh.
    ''' </summary>
    Private sqlConnectionStringBuilder As SqlConnectionStringBuilder = Nothing
    ''' <summary>
    ''' Stays empty until Apply succeeds, so a cancelled dialog leaves ConnectionString as it was.
    ''' </summary>
    Private _connectionString As String = String.Empty
    ''' <summary>
    ''' Written by the worker thread in CheckConnectionAsync; CheckConnection treats Nothing as
    ''' still running.
    ''' </summary>
    Private connectionCheckResult As CheckConnectionResult = Nothing

    ''' <summary>
    ''' get current value
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
    End Property

    ''' <summary>
    ''' Leaves the builder empty and does not call UpdateGUI, so the controls keep their designer
    ''' values.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer. 
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call. 
        sqlConnectionStringBuilder = New SqlConnectionStringBuilder
    End Sub

    ''' <summary>
    ''' Loads the controls from the given connection string. An empty or unparsable string is
    ''' replaced by DefaultMachineConnectionString, and the parse error is only traced.
    ''' </summary>
    Public Sub New(connectionString As String, Optional headline As String = "")
        ' This call is required by the Windows Form Designer. 
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If String.IsNullOrEmpty(headline) = False Then LabelHeadline.Text = headline
        If String.IsNullOrEmpty(connectionString) Then connectionString = DefaultMachineConnectionString
        Try
            sqlConnectionStringBuilder = New SqlConnectionStringBuilder(connectionString)
        Catch ex As Exception
            Trace.TraceError("MSSQLDatabaseSetupDialog::MSSQLDatabaseSetupDialog | Cannot parse connectionstring - using default: '{0}'", ex.Message)
            sqlConnectionStringBuilder = New SqlConnectionStringBuilder(DefaultMachineConnectionString)
        End Try
        UpdateGUI()
    End Sub

    ''' <summary>
    ''' Resets result first, so closing the window by any route other than a successful Apply
    ''' returns Cancel.
    ''' </summary>
    Public Overloads Function ShowDialog() As System.Windows.Forms.DialogResult
        result = DialogResult.Cancel
        MyBase.ShowDialog()
        Return result
    End Function

    Public Overloads Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        result = DialogResult.Cancel
        MyBase.ShowDialog(owner)
        Return result
    End Function

    ''' <summary>
    ''' verwendet die Connectiongstring und excuted eine SQL
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String) As Boolean
        Dim Con As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Try
            Con = New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
            Con.Open()
            ' SqlCommand cannot run batch separators. Every line holding only an uppercase "GO"
            ' is removed.
            sql = Regex.Replace(sql, "^[ \t]*GO[ \t]*\r?$", "", RegexOptions.Multiline)
            cmd = New SqlCommand(sql, Con)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Logging.TraceError("SQL-Fehler", "MSSQLDatabaseSetupDialog::ExecuteNonQuery", ex)
            Return False
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If Con IsNot Nothing Then
                If Con.State = ConnectionState.Open Then Con.Close()
            End If
            cmd = Nothing
            Con = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' executes a statement of type select and return a datatable.
    ''' </summary>
    Public Function GetTable(ByVal sql As String) As DataTable
        Dim table As DataTable = New DataTable
        Dim Con As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim r As System.Data.Common.DbDataReader = Nothing
        Try
            Con = New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
            Con.Open()
            cmd = New SqlCommand(sql, Con)
            r = cmd.ExecuteReader()
            table.Load(r, LoadOption.PreserveChanges)
        Catch ex As Exception
            Trace.TraceError("MSSQLDatabaseSetupDialog::GetTable | {0}", ex.Message)
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If r IsNot Nothing Then
                r.Close()
            End If
            If Con IsNot Nothing Then
                If Con.State = ConnectionState.Open Then
                    Con.Close()
                End If
            End If
            cmd = Nothing
            Con = Nothing
            r = Nothing
        End Try
        Return table
    End Function

    Private Sub DatabaseSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Brings this dialog into the foreground and activates it.
        WinAPI.User32.SetForegroundWindow(Me.Handle)
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so checking either one re-enables or disables the
    ''' user and password boxes from the integrated-security state.
    ''' </summary>
    Private Sub RadioButtonIntegratedSecurity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonIntegratedSecurity.CheckedChanged
        With Me.RadioButtonIntegratedSecurity
            Me.DatabaseUser.Enabled = Not .Checked
            Me.DatabasePassword.Enabled = Not .Checked
        End With
    End Sub

    Private Sub RadioButtonSqlAuthSecurity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonSqlAuthSecurity.CheckedChanged
        RadioButtonIntegratedSecurity_CheckedChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. It sets connectionCheckResult only as its last step, after the
    ''' connection has been opened and closed or the exception captured, so a non-Nothing value
    ''' means the outcome is final.
    ''' </summary>
    Private Sub CheckConnectionAsync()
        Dim result As New CheckConnectionResult(CheckConnectionResult.ErrorCodes.Success, "")
        Try
            Using sqlConnection As New SqlConnection(sqlConnectionStringBuilder.ConnectionString)
                sqlConnection.Open()
            End Using
        Catch ex As Exception
            result.ErrorCode = CheckConnectionResult.ErrorCodes.Failed
            result.Message = ex.Message
        End Try
        Me.connectionCheckResult = result
    End Sub

    ''' <summary>
    ''' Blocks the caller while the UI stays responsive. The controls are disabled, the worker is
    ''' started, and the loop sleeps 10 ms and pumps messages until the worker publishes a result.
    ''' The controls are then enabled again. The field is cleared before the thread starts so that a
    ''' result left from an earlier check is not mistaken for this one.
    ''' </summary>
    Private Function CheckConnection() As CheckConnectionResult
        Me.LabelWaitingAnimation.Visible = True
        Me.LockGui(False)
        Me.connectionCheckResult = Nothing
        Dim connectionCheckJob As New Threading.Thread(AddressOf CheckConnectionAsync)
        connectionCheckJob.Start()
        While Me.connectionCheckResult Is Nothing
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        End While
        connectionCheckJob.Join()
        connectionCheckJob = Nothing
        Me.LabelWaitingAnimation.Visible = False
        Me.LockGui(True)
        Application.DoEvents()
        Return Me.connectionCheckResult
    End Function

    ''' <summary>
    ''' Validation failure, connection failure and success are checked in that order; the settings
    ''' are stored only after a successful live connection.
    ''' </summary>
    Private Sub buttonApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonApply.Click
        If (ValidateForm() = False) Then
            Exit Sub
        End If

        ' Testing new connection...
        UpdateSqlConnectionStringBuilder()
        Dim checkResult As CheckConnectionResult = CheckConnection()
        If (checkResult.ErrorCode <> CheckConnectionResult.ErrorCodes.Success) Then
            ' Apply stays disabled until a later test or apply runs CheckConnection, whose
            ' LockGui(True) enables it again.
            buttonApply.Enabled = False
            ' If there is a problem with the connection, the error message is displayed.
            MessageBox.Show(Me, checkResult.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        ' If there is no error, it is safe to save the new connection string and close the dialog.
        _connectionString = sqlConnectionStringBuilder.ConnectionString
        result = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        ' Close this dialog
        result = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub buttonTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTestConnection.Click
        If Not ValidateForm() Then
            Exit Sub
        End If

        ' Testing new connection...
        UpdateSqlConnectionStringBuilder()
        Dim checkResult As CheckConnectionResult = CheckConnection()

        If checkResult.ErrorCode = CheckConnectionResult.ErrorCodes.Success Then
            MessageBox.Show(Me, "Verbindung erfolgreich hergestellt.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' If there is a problem with the connection, the error message is displayed.
        buttonApply.Enabled = False
        MessageBox.Show(Me, checkResult.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' The name is trimmed and written back to the box, so the created database, the confirmation
    ''' text and the saved catalog all use the same value.
    ''' </summary>
    Private Sub buttonCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCreateDatabase.Click
        Me.Databasename.Text = Me.Databasename.Text.Trim()

        If (String.IsNullOrEmpty(Databasename.Text) = True) Then
            MessageBox.Show(Me, "Bitte tragen sie einen Datenbanknamen ein.", "Datenbank erstellen", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Not (MessageBox.Show(Me, "Datenbank '" & Me.Databasename.Text & "' erstellen?", "Datenbank erstellen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes) Then
            Exit Sub
        End If

        ' State "Dialog"
        UpdateSqlConnectionStringBuilder()

        ' {0} is placed inside an N'...' literal and {1} inside [...]. For the name a'b]c, the
        ' arguments become a''b]c and a'b]]c.
        Dim sql As String = "IF NOT EXISTS (SELECT name FROM sys.databases WHERE name = N'{0}')"
        sql = sql & "BEGIN"
        sql = sql & "    CREATE DATABASE [{1}] COLLATE Latin1_General_CI_AS;"
        sql = sql & "    ALTER DATABASE [{1}] SET RECOVERY SIMPLE;"
        sql = sql & "END"

        ' The catalog is cleared so the connection goes to the server's default database; the
        ' target database may not exist yet. The user's choice is restored afterwards.
        Dim tmp As String = sqlConnectionStringBuilder.InitialCatalog
        sqlConnectionStringBuilder.InitialCatalog = String.Empty
        If ExecuteNonQuery(String.Format(sql, Me.Databasename.Text.Replace("'", "''"), Me.Databasename.Text.Replace("]", "]]"))) Then
            MessageBox.Show(Me, "Datenbank erfolgreich erstellt.", "Datenbank erstellen", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(Me, "Die Datenbank konnte nicht erstellt werden.", "Datenbank erstellen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        sqlConnectionStringBuilder.InitialCatalog = tmp
    End Sub

    Private Sub Databasename_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Databasename.DropDown
        RefreshDatabaseNames()
    End Sub

    Private Sub ComboboxLanguage_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxLanguage.DropDown
        RefreshLanguages()
    End Sub

    ''' <summary>
    ''' The user and password boxes are filled only under SQL authentication; with integrated
    ''' security they keep whatever text they held before.
    ''' </summary>
    Private Sub UpdateGUI()
        With sqlConnectionStringBuilder
            Me.DatabaseServer.Text = .DataSource

            Me.RadioButtonIntegratedSecurity.Checked = .IntegratedSecurity
            Me.RadioButtonSqlAuthSecurity.Checked = Not .IntegratedSecurity
            If (.IntegratedSecurity = False) Then
                Me.DatabaseUser.Text = .UserID
                Me.DatabasePassword.Text = .Password
            End If
            Me.ComboBoxLanguage.Text = .CurrentLanguage
            Me.Databasename.Text = .InitialCatalog
        End With
    End Sub

    ''' <summary>
    ''' Even with enabled True, the user and password boxes stay disabled while integrated security
    ''' is checked, matching the radio-button handler.
    ''' </summary>
    Private Sub LockGui(enabled As Boolean)
        Me.buttonApply.Enabled = enabled
        Me.buttonCancel.Enabled = enabled
        Me.buttonTestConnection.Enabled = enabled
        Me.buttonCreateDatabase.Enabled = enabled

        Me.DatabaseServer.Enabled = enabled
        Me.DatabaseUser.Enabled = enabled AndAlso Not Me.RadioButtonIntegratedSecurity.Checked
        Me.DatabasePassword.Enabled = enabled AndAlso Not Me.RadioButtonIntegratedSecurity.Checked
        Me.ComboBoxLanguage.Enabled = enabled
        Me.Databasename.Enabled = enabled
        Me.RadioButtonIntegratedSecurity.Enabled = enabled
        Me.RadioButtonSqlAuthSecurity.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Clear drops every keyword not set below, so options from the original string such as Persist
    ''' Security Info are not in the stored result. Only server, security mode, credentials,
    ''' language and catalog remain.
    ''' </summary>
    Private Sub UpdateSqlConnectionStringBuilder()
        With sqlConnectionStringBuilder
            .Clear()
            .DataSource = DatabaseServer.Text
            .IntegratedSecurity = RadioButtonIntegratedSecurity.Checked
            If Not .IntegratedSecurity Then
                .UserID = DatabaseUser.Text
                .Password = DatabasePassword.Text
            End If
            .CurrentLanguage = ComboBoxLanguage.Text
            .InitialCatalog = Databasename.Text
        End With
    End Sub

    ''' <summary>
    ''' Later checks overwrite earlier messages, so only one message is shown. A missing server wins
    ''' over a missing user, and a missing user wins over a missing database name.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim errorMessage As String = String.Empty
        If Databasename.Text = String.Empty Then
            errorMessage = "Bitte wählen Sie eine Datenbank."
        End If

        If RadioButtonSqlAuthSecurity.Checked Then
            If DatabaseUser.Text = String.Empty Then
                errorMessage = "Bitte tragen Sie einen Benutzer ein."
            End If
        End If

        If DatabaseServer.Text = String.Empty Then
            errorMessage = "Bitte tragen Sie eine Datenbankinstanz ein."
        End If

        If errorMessage <> String.Empty Then
            MessageBox.Show(Me, errorMessage, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs when the list drops down. It uses the server and credentials currently typed, with an
    ''' empty catalog, so the database list can load before a database is chosen.
    ''' </summary>
    Private Sub RefreshDatabaseNames()
        ' State "Dialog"
        UpdateSqlConnectionStringBuilder()

        Dim tmp As String = sqlConnectionStringBuilder.InitialCatalog
        sqlConnectionStringBuilder.InitialCatalog = String.Empty

        ' The list is emptied before the query, so a failed query leaves it empty instead of
        ' showing names from another server.
        Databasename.Items.Clear()
        Dim tbl As DataTable = Nothing
        Try
            tbl = GetTable("SELECT name FROM master..sysdatabases ORDER BY name")
            For Each row As DataRow In tbl.Rows
                Databasename.Items.Add(row.Item("name"))
            Next
        Catch ex As Exception
            ' GetTable already handles query errors; this catch handles failures while reading
            ' rows or adding items.
            Trace.TraceError("MSSQLDatabaseSetupDialog::GetTable | {0}", ex.Message)
        Finally
            If tbl IsNot Nothing Then
                tbl.Clear()
                tbl.Dispose()
            End If
            tbl = Nothing
        End Try

        sqlConnectionStringBuilder.InitialCatalog = tmp
    End Sub

    ''' <summary>
    ''' Same pattern as RefreshDatabaseNames, filling the language box from the server's language
    ''' aliases.
    ''' </summary>
    Private Sub RefreshLanguages()
        ' State "Dialog"
        UpdateSqlConnectionStringBuilder()

        Dim tmp As String = sqlConnectionStringBuilder.InitialCatalog
        sqlConnectionStringBuilder.InitialCatalog = String.Empty

        ComboBoxLanguage.Items.Clear()
        Dim tbl As DataTable = Nothing
        Try
            tbl = GetTable("SELECT alias FROM master..syslanguages ORDER BY alias")
            For Each row As DataRow In tbl.Rows
                ComboBoxLanguage.Items.Add(row.Item("alias"))
            Next
        Catch ex As Exception
            Trace.TraceError("MSSQLDatabaseSetupDialog::GetTable | {0}", ex.Message)
        Finally
            If tbl IsNot Nothing Then
                tbl.Clear()
                tbl.Dispose()
            End If
            tbl = Nothing
        End Try

        sqlConnectionStringBuilder.InitialCatalog = tmp
    End Sub

    ''' <summary>
    ''' Result passed from the worker thread to the UI thread. Message holds the exception text on
    ''' Failed and is empty on Success.
    ''' </summary>
    Private Class CheckConnectionResult
        Public Enum ErrorCodes
            Success = 0
            Failed = 1
        End Enum

        Public Property ErrorCode As ErrorCodes
        Public Property Message As String

        Public Sub New(ByVal errorCode As ErrorCodes, ByVal message As String)
            Me.ErrorCode = errorCode
            Me.Message = message
        End Sub
    End Class

End Class
End Namespace
