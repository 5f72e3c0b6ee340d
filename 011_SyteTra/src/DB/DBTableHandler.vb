Imports System.IO
Imports System.Data.Common
Imports System.ComponentModel
Imports SyteTra.Log

Namespace DB


''' <summary>
''' Wraps one database table. Rows are read through a DbDataAdapter into a DataTable, and each row
''' is wrapped in a DBRowHandler cached in DBObjects under a key string built from its primary key
''' values. Changes are written back through commands generated by a DbCommandBuilder. Load and Item
''' build select text, place it on the adapter and call Fill or Refill. Fill marks cached wrappers
''' invalid, refills, revalidates the wrappers whose rows come back and drops the rest. FillSchema,
''' Fill and both Update overloads bracket their database work with WaitForNotExecution,
''' BeginExecute and EndExecute on the shared connection. Through IListSource the table's
''' DefaultView is offered for data binding.
''' </summary>
Public Class DBTableHandler
	Implements IDisposable, ComponentModel.IListSource

	''' <summary>
	''' When True, GetSelectCommandTextLoad and GetSelectCommandTextItem leave out the Order By
	''' clause even when OrderByText is set.
	''' </summary>
	Public FillTableWithoutOrderBy As Boolean

	''' <summary>
	''' Shared by all instances. SetUpdateInfo writes it only when it is not empty, while
	''' SetCreateInfo writes it unconditionally.
	''' </summary>
	Public Shared CurrentPersonalID As String = ""

	Public Event ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)

	Public SelectCommands As New Collection
	''' <summary>
	''' Cache of DBRowHandler objects keyed by the GetRowKeySelect string, e.g. "ID ='5'", so the
	''' same row yields the same wrapper across loads.
	''' </summary>
	Public DBObjects As New Collection
	Public PrimaryKeys As New ArrayList
	''' <summary>
	''' When not empty, replaces TableName after From in both select builders, so a join or other
	''' source expression can be queried.
	''' </summary>
	Public FromText As String = ""
	''' <summary>
	''' True means Item fetches without a Where and looks the key up locally, and Load filters only
	''' in memory. False sends the filter to the database.
	''' </summary>
	Public IsRefTable As Boolean = True

	''' <summary>
	''' Used after From when FromText is empty, and as part of the XML schema file name.
	''' </summary>
	Public TableName As String

	''' <summary>
	''' Interne Variable für die Eigenschaft DBConnection
	''' </summary>
	Private mDBConnection As DB.DBConnection
	Public ConnectionName As String

	Public ReadOnly Property DBConnection As DB.DBConnection
		Get
			' Looked up by ConnectionName in the shared Connections collection and cached. It
			' stays Nothing while the name is empty or not registered, and is looked up again on
			' the next access.
			If mDBConnection Is Nothing Then
				Try
					If ConnectionName <> "" AndAlso DBConnection.Connections.Contains(ConnectionName) Then
						mDBConnection = DirectCast(DBConnection.Connections(ConnectionName), DBConnection)
					End If
				Catch ex As exception
					Logging.TraceError("Fehler bei:" & TableName & " " & Me.ConnectionName, ex)
				End Try
			End If

			Return Me.mDBConnection
		End Get
	End Property


	''' <summary>
	''' The setter disposes any previous table before replacing it. The getter creates a DBDataTable
	''' on first use, so Table is never Nothing.
	''' </summary>
	Public Property Table As DataTable
		Set(ByVal tTable As DataTable)
			If mTable IsNot Nothing Then mTable.Dispose()

			mTable = tTable
		End Set
		Get
			If mTable Is Nothing Then
				mTable = New DBDataTable
			End If
			Return mTable
		End Get
	End Property

	''' <summary>
	''' WithEvents lets the handlers below attach automatically to whichever table is assigned.
	''' </summary>
	Private WithEvents mTable As DataTable

	Private WithEvents mDataAdapter As Common.DbDataAdapter
	Private mCommandBuilder As Common.DbCommandBuilder

	Public ReadOnly Property DataAdapter As Common.DbDataAdapter
		Get
			' Created once with the unfiltered select text. Load and Item later overwrite
			' SelectCommand.CommandText instead of creating a new adapter. The property stays
			' Nothing while no connection is available.
			If mDataAdapter Is Nothing Then
				If DBConnection IsNot Nothing Then
					mDataAdapter = DBConnection.GetDataAdapter(GetSelectCommandTextLoad(""))
				End If
			End If
			Return mDataAdapter
		End Get
	End Property

	Public ReadOnly Property CommandBuilder As Common.DbCommandBuilder
		<DebuggerStepThrough()> Get
			' Depends on DataAdapter. Fill discards both when the connection object changes, so
			' they are rebuilt together.
			If mCommandBuilder Is Nothing Then
				mCommandBuilder = DBConnection.GetCommandBuilder(DataAdapter)
			End If
			Return mCommandBuilder
		End Get
	End Property

	Public ConnectionId As Int32

	Public OrderByText As String

	Public SelectField As String = "*"
	''' <summary>
	''' Set from Environment.TickCount after each successful fill. Update resets it to 0, which
	''' makes Refill query again.
	''' </summary>
	Public LastFilledTick As Int32

	''' <summary>
	''' Appended to TableName in the XML schema cache file name.
	''' </summary>
	Public Suffix As String

	'Tabllenverwaltungsinformationen
	Public UpdatePersonKey, UpdateDateKey, CreatePersonKey, CreateDateKey As String

	Public TableID As Int32

	''' <summary>
	''' For Firebird connections the schema is cached as XML in an XML folder under the application
	''' directory. The file is reused when ChangeDate is not a date or is older than the file's last
	''' write. Otherwise the schema is queried again and the file rewritten. Other connection types
	''' always query the schema.
	''' </summary>
	Public Sub FillSchema(Optional ByVal ChangeDate As String = "")
		If DBConnection.IsOpen(False) = False Then
			Return
		End If

		DBConnection.WaitForNotExecution()
		DBConnection.BeginExecute()

		Try
			If DBConnection.ConnectionTyp = DBConnection.ConnectionTyps.FIRE Then
				Dim di As New DirectoryInfo(My.Application.Info.DirectoryPath & "\XML")
				Try
					If Not di.Exists Then
						di.Create()
					End If

					Dim fi As New FileInfo(di.FullName & "\" & TableName & Suffix & ".xml")

					If fi.Exists Then
						' An empty ChangeDate is not a date, so an existing file is read. The
						' AndAlso guards CDate from receiving a non-date.
						If IsDate(ChangeDate) = False Or (IsDate(ChangeDate) AndAlso CDate(ChangeDate) < fi.LastWriteTime) Then
							Table.ReadXmlSchema(fi.FullName)
						Else
							DataAdapter.FillSchema(Table, SchemaType.Source)
							Table.WriteXmlSchema(fi.FullName)
						End If
					Else
						DataAdapter.FillSchema(Table, SchemaType.Source)
						Table.WriteXmlSchema(fi.FullName)
					End If
				Catch ex As Exception
					Logging.TraceError("Fehler bei Schemaerstellung in Tabelle Alias " & Table.TableName & ": ", ex)
				End Try
			Else
				DataAdapter.FillSchema(Table, SchemaType.Source)
			End If
		Catch ex As Exception
			Logging.TraceError("Fehler Schemaerstellung in Tabelle Alias " & Table.TableName & ": ", ex)
		End Try
		' Placed after both catch blocks so the execution mark is released even when schema
		' loading fails.
		DBConnection.EndExecute()
	End Sub

	''' <summary>
	''' Returns the exception instead of throwing it. Returns Nothing on success or when the
	''' connection is closed. A Filter of "-1" skips invalidating cached wrappers.
	''' </summary>
	Public Overridable Function Fill(ByVal Table As DataTable, Optional ByVal Filter As String = "-1") As Exception
		Dim Exception As Exception = Nothing

		If DBConnection.IsOpen(False) = False Then
			Return Exception
		End If

		DBConnection.Executing = True
		Try
			' When the connection object has been replaced, adapter and builder are dropped.
			' Reading DataAdapter rebuilds them with the default text, the saved text is restored,
			' and SetCommands regenerates the write commands.
			If DataAdapter.SelectCommand.Connection.Equals(DBConnection.Connection) = False Then
				Dim t As String = DataAdapter.SelectCommand.CommandText
				Me.mDataAdapter = Nothing
				Me.mCommandBuilder = Nothing
				DataAdapter.SelectCommand.CommandText = t
				SetCommands()
			End If

			If Table.Columns.Count = 0 Then
				FillSchema()
			End If

			' Without a primary key, the first column becomes the key so that Rows.Find and the
			' key strings work.
			If Table.PrimaryKey.Length = 0 Then Table.PrimaryKey = New System.Data.DataColumn() {(Table.Columns(0))}

			Try
				If Filter <> "-1" Then
					If Table.PrimaryKey.Length > 0 Then
						' Wrappers of rows matching the filter get Valid = 0. Rows returned by the
						' fill are revalidated in LoadDBObjects, and FindDeleted removes those
						' still at 0.
						SetUnvalid(Table.Select(Filter))
					End If
				End If
			Catch ex As Exception
				Logging.TraceError(ex)
			End Try

			DBConnection.WaitForNotExecution()
			DBConnection.BeginExecute()

			Try
				If TypeOf Me.mTable Is DBDataTable Then
					DirectCast(Me.mTable, DBDataTable).SetAllUnValid()
				End If

				' Allows the select 60 seconds before the provider times out.
				DataAdapter.SelectCommand.CommandTimeout = 60

				Dim ret As Integer = DataAdapter.Fill(Table)
				LoadDBObjects(Table.Select())
				FindDeleted()

				LastFilledTick = System.Environment.TickCount

				Logging.WriteLine("Füllen der Tabelle: " & TableName & vbNewLine & vbNewLine & DataAdapter.SelectCommand.CommandText &
								  vbNewLine & vbNewLine & "Anzahl der Datensätze: " & ret)
				If ret > 1000 Then
					Logging.WriteLine("ACHTUNG! Sehr viele Datensätze wurden geladen! Anzahl: " & ret)
				End If
			Catch ex As Exception
				Logging.TraceError("Fehler beim füllen einer Tabelle", TableName & vbNewLine & DataAdapter.SelectCommand.CommandText, ex)
				Exception = ex
			End Try

			DBConnection.EndExecute()
		Catch ex As Exception
			Try
				' The code treats this Firebird error code as a lost connection and starts the
				' connection's reconnection timer. Errors while inspecting the exception are
				' swallowed so the normal logging below still runs.
				If ex.Source = "FirebirdSql.Data.FirebirdClient" Then
					If ex.InnerException IsNot Nothing Then
						Dim fex As Object = ex.InnerException

						If fex.ErrorCode = 335544726 Then '-- Keine Verbindung zur DB
							Logging.TraceError("Keine Verbindung zur Datenbank!", "Die Datenbankverbindung wird geschlossen.", ex)
							Me.DBConnection.StartReconnectionTimer(1000, 30000)
						End If
					End If
				End If
			Catch
			End Try

			Logging.TraceError("Fehler beim füllen einer Tabelle", TableName & vbNewLine & DataAdapter.SelectCommand.CommandText, ex)
			Exception = ex
		End Try
		DBConnection.Executing = False

		Return Exception
	End Function

	''' <summary>
	''' Queries only when Reload is set or the table was never filled or was invalidated by Update.
	''' Otherwise it returns Nothing and leaves the cached rows.
	''' </summary>
	Public Function Refill(ByVal Table As DataTable, ByVal Reload As Boolean, ByVal Filter As String) As Exception
		If Reload = True Or LastFilledTick = 0 Then
			Return Fill(Table, Filter)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Writes a single row. With ContinueUpdateOnError False a failing row throws, and the error is
	''' logged. Success marks the table stale.
	''' </summary>
	Public Overridable Sub Update(ByVal Row As DataRow)
		If DBConnection Is Nothing Then Return

		DBConnection.WaitForNotExecution()
		DBConnection.BeginExecute()

		Try
			SetCommands()

			SetUpdateInfo(Row)

			DataAdapter.ContinueUpdateOnError = False
			' DataAdapter.Update takes an array, so the row is wrapped in a one-element array.
			Dim Rows(0) As DataRow
			Rows(0) = Row
			Try
				DataAdapter.Update(Rows)
				LastFilledTick = 0
			Catch ex As Exception
				Logging.TraceError("Beim Speichern ist ein Fehler aufgetreten!", "Fehler bei Update ROW " & TableName, ex)
			End Try
		Catch
		End Try

		DBConnection.EndExecute()
	End Sub

	''' <summary>
	''' Each modified row is sent on its own with ContinueUpdateOnError True, so one failing row
	''' does not stop the others. A table-wide Update then sends the remaining inserts and deletes.
	''' </summary>
	Public Overridable Sub Update()
		If DBConnection Is Nothing Then Return

		DBConnection.WaitForNotExecution()
		DBConnection.BeginExecute()

		Try
			SetCommands()

			Dim Rows(0) As DataRow

			' ModifiedCurrent selects only edited rows. Added and deleted rows are left for the
			' table-wide update.
			For Each Row As DataRow In Table.Select("", "", DataViewRowState.ModifiedCurrent)
				SetUpdateInfo(Row)

				Rows(0) = Row
				DataAdapter.ContinueUpdateOnError = True
				DataAdapter.Update(Rows)

			Next

			DataAdapter.ContinueUpdateOnError = False
			Try
				Me.DataAdapter.Update(Me.Table)
				Me.LastFilledTick = 0
			Catch ex As Exception
				Logging.TraceError("Beim Speichern ist ein Fehler aufgetreten!", "Fehler bei Update " & TableName & " ", ex)

				' On failure, all pending local changes are discarded and the table is sent again.
				' An exception from this retry reaches the outer catch.
				Table.RejectChanges()

				Me.DataAdapter.Update(Me.Table)
			End Try
		Catch ex As Exception
			Logging.TraceError("Beim Speichern ist ein Fehler aufgetreten!", "Fehler bei Update " & TableName & " ", ex)
		End Try

		DBConnection.EndExecute()
	End Sub

	''' <summary>
	''' Only Modified rows receive update info. Added rows get theirs from SetCreateInfo in Adding.
	''' Dates are stored as Now.ToString text in the current culture format.
	''' </summary>
	Private Sub SetUpdateInfo(ByVal Row As DataRow)
		If Row.RowState = DataRowState.Modified Then
			If UpdatePersonKey IsNot Nothing Then
				If CurrentPersonalID <> "" Then
					Try
						Row.Item(UpdatePersonKey) = CurrentPersonalID
					Catch ex As Exception
						Logging.TraceError("UpdatePersonKey konnte nicht gesetzt werden! " ,ex)
					End Try
				Else
					Logging.TraceWarning("'CurrentPersonalID' wurde nicht gesetzt! ")
				End If
			End If
			If UpdateDateKey IsNot Nothing Then
				Try
					Row.Item(UpdateDateKey) = Now.ToString
				Catch ex As Exception
					Logging.TraceError("UpdateDateKey konnte nicht gesetzt werden! ", ex)
				End Try
			End If
		End If
	End Sub

	Private Sub SetCreateInfo(ByVal Row As DataRow)
		If CreatePersonKey IsNot Nothing Then
			Try
				Row.Item(CreatePersonKey) = CurrentPersonalID
			Catch ex As Exception
				Logging.TraceError("CreatePersonKey konnte nicht gesetzt werden! ", ex)
			End Try
		End If
		If CreateDateKey IsNot Nothing Then
			Try
				Row.Item(CreateDateKey) = Now.ToString
			Catch ex As Exception
				Logging.TraceError("CreateDateKey konnte nicht gesetzt werden! ", ex)
			End Try
		End If
	End Sub

	''' <summary>
	''' Runs the Deleting hook, removes the cached wrapper by its key, marks the row deleted and
	''' calls Update(). That call also sends every other pending change in the table.
	''' </summary>
	Public Sub Delete(ByVal Row As DataRow)
		SetCommands()

		Try
			Deleting(Row)
			DBObjects.Remove(GetRowKeySelect(Row))
			Row.Delete()
			Update()
		Catch ex As Exception
			Logging.TraceError(ex)
		End Try
	End Sub

	''' <summary>
	''' Overridable hook run before a row is deleted. It does nothing here.
	''' </summary>
	Public Overridable Sub Deleting(ByVal Row As DataRow)

	End Sub

	''' <summary>
	''' Relies on CreateObject returning an instance, while the base implementation returns its
	''' argument. The new row is detached and is stored only when Adding is called.
	''' </summary>
	Public Function Add() As DBRowHandler
		Dim NewObject As DBRowHandler = CreateObject(Nothing)
		If Table.Columns.Count = 0 Then
			FillSchema()
		End If

		NewObject.Parent = Me
		NewObject.Row = Table.NewRow

		Return NewObject
	End Function

	''' <summary>
	''' The cache key comes from the new row's primary key values before the row is added. The row
	''' is then added, stamped and written, and the wrapper is cached. Errors, such as a duplicate
	''' key in Rows.Add or Collection.Add, are logged, not thrown.
	''' </summary>
	Public Overridable Sub Adding(ByVal DBObject As DBRowHandler)
		Try
			Dim Row_Key As String = GetRowKeySelect(DBObject.Row)

			DBObject.Row_Key = Row_Key

			Me.mTable.Rows.Add(DBObject.Row)
			SetCreateInfo(DBObject.Row)
			Update(DBObject.Row)

			DBObjects.Add(DBObject, Row_Key)
		Catch ex As Exception

			Logging.TraceError("Beim Speichern von " & DBObject.ToString & " ist ein Fehler aufgetreten!",
							   "Fehler beim Adding ", ex)
		End Try
	End Sub

	''' <summary>
	''' With IgnoreExistingRows, a row whose primary key values already exist in the table is
	''' skipped silently. ExceptionDisplayType controls how the logged error is shown.
	''' </summary>
	Public Overridable Sub Adding(ByVal DBObject As DBRowHandler, ByVal IgnoreExistingRows As Boolean, ByVal ExceptionDisplayType As TraceMessage.DisplayTypes)
		Dim Row_Key As String = ""
		Try
			Row_Key = GetRowKeySelect(DBObject.Row)

			DBObject.Row_Key = Row_Key

			If IgnoreExistingRows = True Then
				If Me.mTable.Rows.Contains(Me.GetRowKeySelectArray(DBObject.Row)) = False Then
					Me.mTable.Rows.Add(DBObject.Row)
					SetCreateInfo(DBObject.Row)
					Update(DBObject.Row)
					DBObjects.Add(DBObject, Row_Key)
				End If
			Else
				Me.mTable.Rows.Add(DBObject.Row)
				SetCreateInfo(DBObject.Row)
				Update(DBObject.Row)
				DBObjects.Add(DBObject, Row_Key)
			End If

		Catch ex As Exception
			Logging.TraceError("Beim Speichern von '" & DBObject.ToString & "' für Key '" & Row_Key & "' ist ein Fehler aufgetreten!",
							   "Fehler beim Adding ", ex, ExceptionDisplayType)
		End Try
	End Sub

	''' <summary>
	''' Commands are generated only while UpdateCommand is Nothing, so normally once per adapter.
	''' CompareRowVersion makes the builder check a row version column when one exists, otherwise
	''' all searchable original values. SetAllValues False limits UPDATE to changed columns. A
	''' failed generation is only logged and leaves that command Nothing.
	''' </summary>
	Public Sub SetCommands()
		With DataAdapter
			If .UpdateCommand Is Nothing Then
				CommandBuilder.ConflictOption = ConflictOption.CompareRowVersion
				CommandBuilder.SetAllValues = False
				Try
					.DeleteCommand = CommandBuilder.GetDeleteCommand
				Catch ex As Exception
					Logging.TraceWarning(DataAdapter.SelectCommand.CommandText, ex, TraceMessage.DisplayTypes.Log_Only)
				End Try
				Try
					.UpdateCommand = CommandBuilder.GetUpdateCommand
				Catch ex As Exception
					Logging.TraceWarning(DataAdapter.SelectCommand.CommandText, ex, TraceMessage.DisplayTypes.Log_Only)
				End Try
				Try
					.InsertCommand = CommandBuilder.GetInsertCommand
				Catch ex As Exception
					Logging.TraceWarning(DataAdapter.SelectCommand.CommandText, ex, TraceMessage.DisplayTypes.Log_Only)
				End Try
			End If
		End With
	End Sub

	Private Sub mTable_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles mTable.ColumnChanged
	End Sub

	Private Sub mTable_ColumnChanging(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles mTable.ColumnChanging

	End Sub

	Private Sub mTable_RowChanged(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mTable.RowChanged

		If e.Action = DataRowAction.ChangeCurrentAndOriginal Then


		End If
	End Sub

	Private Sub mTable_RowDeleting(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles mTable.RowDeleting
	End Sub

	Public Overridable Sub mTable_TableNewRow(ByVal sender As Object, ByVal e As System.Data.DataTableNewRowEventArgs) Handles mTable.TableNewRow
	End Sub

	''' <summary>
	''' Loads without replacing OrderByText when OrderBy is empty... the default "" passes an empty
	''' order. The result then gets a fresh, unsaved wrapper from Add at index 0.
	''' </summary>
	Public Function LoadWithEmptyRow(ByVal Filter As String, Optional ByVal OrderBy As String = "") As ArrayList
		Dim ret As ArrayList = Load(Filter, "", False, OrderBy, True, False)
		ret.Insert(0, Add)
		Return ret
	End Function

	''' <summary>
	''' An OrderBy of "-" reuses OrderByText. Any other value, including "", overwrites it and so
	''' changes later command text.
	''' </summary>
	Public Function Load(ByVal Filter As String, Optional ByVal LoadFilter As String = "", Optional ByVal Reload As Boolean = False,
								  Optional ByVal OrderBy As String = "-", Optional ByVal ReplaceWhere As Boolean = True,
								  Optional ByVal RetunNothingIfError As Boolean = False) As ArrayList
		Dim Result As ArrayList = New ArrayList
		Dim Exeption As Exception = Nothing

		If OrderBy = "-" Then
			OrderBy = OrderByText
		Else
			OrderByText = OrderBy
		End If

		Try
			If ReplaceWhere = True Then
				' Removes every case-insensitive occurrence of "Where", so callers may pass "Where
				' x=1".
				Filter = Replace(Filter, "Where", "", , , CompareMethod.Text)
			End If

			' For non-reference tables the filter also becomes the SQL Where, so only matching
			' rows are fetched. Reference tables fetch all rows and filter locally.
			If IsRefTable = False And LoadFilter = "" Then LoadFilter = Filter

			Dim t As Object = GetSelectCommandTextLoad(LoadFilter)

			If DBConnection.IsOpen(False) = True Then

				' Changed SQL text forces a full Fill. Unchanged text goes through Refill, which
				' may skip the database.
				If DataAdapter.SelectCommand.CommandText <> t Then
					DataAdapter.SelectCommand.CommandText = t
					Exeption = Fill(Table, Filter)
				Else
					Exeption = Refill(Table, Reload, Filter)
				End If
				If Exeption IsNot Nothing Then
					' On a fill error the method returns Nothing when asked to. Otherwise it beeps
					' and returns whatever rows the table still holds.
					If RetunNothingIfError Then Return Nothing
					Beep()
				End If

				' Filter is applied in memory with DataTable.Select expression syntax. When it is
				' also the LoadFilter, it has to be valid as both SQL and a DataColumn expression.
				Result = LoadDBObjects(Table.Select(Filter, OrderBy))
			End If
		Catch Ex As Exception
			Logging.TraceError("Fehler beim Load ", DataAdapter.SelectCommand.CommandText & vbCrLf & Filter & TableName & " " & Filter & " ", Ex)
		End Try

		Return Result
	End Function

	''' <summary>
	''' Example: TableName T, SelectField "*", Filter "ID=5" and OrderByText "Name" give "select *
	''' From T Where ID=5 Order By Name".
	''' </summary>
	Public Overridable Function GetSelectCommandTextLoad(ByVal Filter As String) As String
		Dim Result As String

		If FromText = "" Then
			Result = "select " & SelectField & " From " & TableName
		Else
			Result = "select " & SelectField & " From " & FromText
		End If

		If Filter > "" Then
			Result &= " Where " & Filter
		End If

		If OrderByText <> "" And FillTableWithoutOrderBy = False Then
			Result &= " Order By " & OrderByText
		End If

		Return Result
	End Function

#Region "Item"
	''' <summary>
	''' Returns Nothing for an empty key or a closed or missing connection. When no row matches and
	''' AddNew is True, it returns an unsaved new wrapper from Add.
	''' </summary>
	Public Function Item(ByVal Key As String, Optional ByVal Reload As Boolean = False, Optional ByVal AddNew As Boolean = True) As Object
		If Key = "" Then Return Nothing

		Try
			If (Me.DBConnection IsNot Nothing) AndAlso (DBConnection.IsOpen(False) = True) Then

				Dim Row As DataRow = Nothing


				' With Reload, reference tables drop the Where and refill completely, and "-1"
				' keeps cached wrappers valid. Without Reload the cache is tried first.
				' Non-reference tables fall back to an exact key query, which first invalidates
				' that key's wrapper.
				If Table.PrimaryKey.Length > 0 Then
					If Reload = True Then
						DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), False)
						Fill(Table, "-1")

						Row = Table.Rows.Find(Key)
					Else
						Refill(Table, False, GetRowSelect(Key))

						Row = Table.Rows.Find(Key)
						If (Row Is Nothing) And IsRefTable = False Then
							DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), True)
							Fill(Table, GetRowSelect(Key))

							Row = Table.Rows.Find(Key)
						End If
					End If
				Else
					' Without a primary key, schema and data are loaded in full. Fill makes the
					' first column the key.
					FillSchema()
					DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), False)
					Fill(Table, "-1")

					LoadDBObjects(Table.Select)

					Try
						' Kept inside Try because Find throws when the table still has no primary
						' key.
						Row = Table.Rows.Find(Key)
					Catch
					End Try
				End If

				If (Row Is Nothing) And AddNew = True Then
					Return Add()
				Else
					Return LoadDBObject(Row)
				End If
			Else
				Return Nothing
			End If
		Catch ex As Exception
			Logging.TraceError("Fehler bei DB.ITEM  " & TableName & " " & ConnectionName, ex)
			' Logs the key column names, since a key mismatch is a common cause of Find failing.
			For Each Col As Data.DataColumn In Table.PrimaryKey
				Logging.WriteLine("PK:  " & Col.ColumnName)
			Next
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Composite-key lookup. Extra values are dropped, e.g. three values for a two-column key keep
	''' the first two. Unlike the string overload, there is no connection check and a missing row
	''' always returns Add().
	''' </summary>
	Public Function Item(ByVal Key() As String, Optional ByVal Reload As Boolean = False) As Object
		Try

			Dim Row As DataRow = Nothing

			If Table.PrimaryKey.Length > 0 Then
				If Key.Length > Table.PrimaryKey.Length Then
					Dim nKey As New ArrayList
					For i As Integer = 0 To Table.PrimaryKey.Length - 1
						nKey.Add(Key(i))
					Next
					Key = nKey.ToArray(GetType(String))
				End If

				If Reload = True Then
					DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), False)
					Fill(Table, "-1")

					Row = Table.Rows.Find(Key)
				Else
					Refill(Table, False, GetRowSelect(Key))

					Row = Table.Rows.Find(Key)
					If (Row Is Nothing) And IsRefTable = False Then
						DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), True)
						Fill(Table, GetRowSelect(Key))

						Row = Table.Rows.Find(Key)
					End If
				End If
			Else
				FillSchema()
				DataAdapter.SelectCommand.CommandText = GetSelectCommandTextItem(GetRowSelect(Key), False)
				Fill(Table, "-1")

				LoadDBObjects(Table.Select)

				Try
					Row = Table.Rows.Find(Key)
				Catch
				End Try
			End If

			If Row Is Nothing Then
				Return Add()
			Else
				Return LoadDBObject(Row)
			End If
		Catch ex As Exception
			Logging.TraceError("Fehler bei DB.ITEM  " & TableName & " " & ConnectionName, ex)
			For Each Col As Data.DataColumn In Table.PrimaryKey
				Logging.WriteLine("PK: " & Col.ColumnName)
			Next
			Return Nothing
		End Try
	End Function
#End Region

	''' <summary>
	''' Like GetSelectCommandTextLoad, but the Where is applied only for non-reference tables or
	''' when Exact is True. A reference table without Exact selects the whole table.
	''' </summary>
	Public Overridable Function GetSelectCommandTextItem(ByVal Filter As String, ByVal Exact As Boolean) As String
		Dim Result As String

		If FromText = "" Then
			Result = "select " & SelectField & " From " & TableName
		Else
			Result = "select " & SelectField & " From " & FromText
		End If

		If IsRefTable = False Or Exact = True Then
			If Filter > "" Then
				Result &= " Where " & Filter
			End If
		End If

		If OrderByText <> "" And FillTableWithoutOrderBy = False Then
			Result &= " Order By " & OrderByText
		End If

		Return Result
	End Function

	''' <summary>
	''' Sets Valid = 0 on the cached wrappers of the given rows. The returned list is always empty.
	''' </summary>
	Private Function SetUnvalid(ByVal Rows() As DataRow) As ArrayList
		Dim Result As New ArrayList
		For Each Row As DataRow In Rows
			Dim RowKey As String = GetRowKeySelect(Row)
			If RowKey IsNot Nothing Then
				If DBObjects.Contains(RowKey) Then
					Dim DBRow As DBRowHandler = DBObjects(RowKey)
					DBRow.Valid = 0
				End If
			End If
		Next
		Return Result
	End Function
	''' <summary>
	''' Wrappers still at 0 after a fill are set to -1 and removed from the cache. The returned list
	''' is always empty.
	''' </summary>
	Private Function FindDeleted() As ArrayList
		Dim Deleted As New ArrayList
		For Each o As DBRowHandler In DBObjects
			If o.Valid = 0 Then
				o.Valid = -1
				DBObjects.Remove(o.Row_Key)
			End If
		Next
		Return Deleted
	End Function
	''' <summary>
	''' DBDataRow rows with Valid False are skipped. Any other row type is always wrapped. An entry
	''' may be Nothing when CreateObject returns Nothing.
	''' </summary>
	Private Function LoadDBObjects(ByVal Rows() As DataRow) As ArrayList
		Dim Result As New ArrayList
		For Each Row As DataRow In Rows
			If TypeOf Row Is DBDataRow Then
				If CType(Row, DBDataRow).Valid = True Then
					Result.Add(LoadDBObject(Row))
				End If
			Else
				Result.Add(LoadDBObject(Row))
			End If
		Next
		Return Result
	End Function

	''' <summary>
	''' An existing wrapper is rebound to the current row and set to Valid = 1, which keeps
	''' FindDeleted from removing it. A new wrapper is cached only when CreateObject returns an
	''' instance.
	''' </summary>
	Protected Function LoadDBObject(ByVal Row As DataRow) As Object
		Dim Row_KeySelect As String = GetRowKeySelect(Row)
		If Row_KeySelect Is Nothing Then
			Return Nothing
		ElseIf DBObjects.Contains(Row_KeySelect) Then
			Dim tObject As DBRowHandler = DirectCast(DBObjects(Row_KeySelect), DBRowHandler)
			tObject.Parent = Me
			tObject.Row_Key = GetRowKeySelect(Row)
			tObject.Row = Row
			tObject.Valid = 1
			Return tObject
		Else
			Dim tObject As DBRowHandler = DirectCast(CreateObject(Nothing), DBRowHandler)
			If tObject IsNot Nothing Then
				tObject.Parent = Me
				tObject.Row_Key = GetRowKeySelect(Row)
				tObject.Row = Row
				DBObjects.Add(tObject, Row_KeySelect)
				tObject.Valid = 1
			End If
			Return tObject
		End If
	End Function

	''' <summary>
	''' Joins key values with "|", e.g. values 5 and A give "5|A".
	''' </summary>
	Private Function GetRowKey(ByVal Row As DataRow) As String
		Dim Result As String = ""
		For Each Column As System.Data.DataColumn In Table.PrimaryKey
			If Result <> "" Then
				Result &= "|"
			End If
			Result &= Row.Item(Column.ColumnName)
		Next
		Return Result
	End Function

	''' <summary>
	''' Example: key columns ID and Nr with values 5 and A give "ID ='5' AND Nr ='A'". The result
	''' serves as cache key and as a DataTable.Select filter. It returns an empty string when the
	''' table has no primary key.
	''' </summary>
	Private Function GetRowKeySelect(ByVal Row As DataRow) As String
		If Row Is Nothing Then
			Return Nothing
		Else
			Dim Result As String = ""
			For Each Column As System.Data.DataColumn In Table.PrimaryKey
				If Result <> "" Then
					Result &= " AND "
				End If
				Result &= Column.ColumnName & " ='" & Row.Item(Column.ColumnName) & "'"
			Next
			Return Result
		End If
	End Function

	''' <summary>
	''' Key values in primary key column order, grown by one slot per column, in the form
	''' Rows.Contains expects. The result stays Nothing when there are no key columns.
	''' </summary>
	Private Function GetRowKeySelectArray(ByVal Row As DataRow) As String()
		If Row Is Nothing Then
			Return Nothing
		Else
			Dim Result() As String = Nothing
			For Each Column As System.Data.DataColumn In Table.PrimaryKey
				If Result Is Nothing Then
					ReDim Result(0)
				Else
					ReDim Preserve Result(Result.Length)
				End If

				Result(Result.GetUpperBound(0)) = Row.Item(Column.ColumnName)
			Next

			Return Result
		End If
	End Function

	''' <summary>
	''' Applies the same value to every key column and doubles single quotes, so a'b becomes 'a''b'.
	''' </summary>
	Private Function GetRowSelect(ByVal Key1 As String) As String
		Dim Result As String = ""
		For Each Column As System.Data.DataColumn In Table.PrimaryKey
			If Result <> "" Then
				Result &= " AND "
			End If
			Result &= Column.ColumnName & " ='" & Replace(Key1, "'", "''") & "'"
		Next
		Return Result
	End Function

	''' <summary>
	''' Pairs Key1(i) with PrimaryKey(i), so Key1 needs at least as many entries as there are key
	''' columns.
	''' </summary>
	Private Function GetRowSelect(ByVal Key1() As String) As String
		Dim Result As String = ""
		For i As Integer = 0 To Table.PrimaryKey.Length - 1
			If Result <> "" Then
				Result &= " AND "
			End If
			Result &= Table.PrimaryKey(i).ColumnName & " ='" & Replace(Key1(i), "'", "''") & "'"
		Next
		Return Result
	End Function

	''' <summary>
	''' Collects every column value of the row, keyed by column name.
	''' </summary>
	Private Function GetRowValues(ByVal Row As DataRow) As Collection
		Dim Result As New Collection
		For Each Column As System.Data.DataColumn In Row.Table.Columns
			Result.Add(Row.Item(Column), Column.ColumnName)
		Next

		Return Result
	End Function

	''' <summary>
	''' Muss das Objekte zurückgeben, welches verwendet wird um auf die Datenbank zuzugreifen!
	''' </summary>
	Public Overridable Function CreateObject(ByVal NewDBItem As Object) As Object
		' The base version returns its argument, which is Nothing in Add and LoadDBObject.
		' Subclasses override it to supply their wrapper type.
		Return NewDBItem
	End Function


	''' <summary>
	''' Returns wrappers for all rows in the stored order, querying only when the table is stale.
	''' </summary>
	Public Overloads Function Recordsets() As ArrayList
		Return Load("", , , "-", True)
	End Function


#Region "IDisposable Support"
	Private disposedValue As Boolean = False        ' Ermitteln überflüssiger Aufrufe

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' On Error Resume Next lets teardown continue when one step throws.
		If Not Me.disposedValue Then
			If disposing Then
				On Error Resume Next
				If Me.mTable IsNot Nothing Then
					Me.mTable.PrimaryKey = Nothing
					Me.mTable.Clear()
					Me.mTable.Dispose()
					Me.mTable = Nothing
				End If
				If Me.mDataAdapter IsNot Nothing Then
					Me.mDataAdapter.Dispose()
				End If
				Me.mDataAdapter = Nothing
				Me.SelectCommands.Clear()
				Me.SelectCommands = Nothing
				If Me.mCommandBuilder IsNot Nothing Then
					mCommandBuilder.Dispose()
				End If
				Me.mCommandBuilder = Nothing
				DBObjects.Clear()
				DBObjects = Nothing
				mDBConnection = Nothing
				TableName = Nothing
				ConnectionName = Nothing
			End If

		End If
		' Set outside the inner If, so later calls do nothing.
		Me.disposedValue = True
	End Sub

	' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	''' <summary>
	''' Uses mTable rather than Table, so no table is created. If none exists, the failed access is
	''' caught and Nothing is returned.
	''' </summary>
	Function GetList() As System.Collections.IList Implements IListSource.GetList
		Try
			Return Me.mTable.DefaultView
		Catch
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' The list holds the rows themselves, not a collection of lists.
	''' </summary>
	ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
		Get
			Return False
		End Get
	End Property

End Class
End Namespace
