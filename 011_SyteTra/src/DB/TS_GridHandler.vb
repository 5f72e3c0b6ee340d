' Connects a DataGridView, its BindingSource and BindingNavigator to a DBTableHandler, then loads
' rows through that handler and writes edits back through its DataAdapter. Load stores its
' arguments so that Reload and the refresh button can repeat the same query. The save button is
' enabled when a cell edit starts or a row is deleted. It is disabled again after a load, a save,
' or an answer in AskForChanges. The table's RowDeleted and TableNewRow events are handled on the
' DataTable captured in the constructor.
Namespace DB
	Public Class TS_GridHandler

		''' <summary>
		''' Forwards the bound table's TableNewRow event with the original sender and arguments.
		''' </summary>
		Public Event TableNewRow(ByVal sender As Object, ByVal e As System.Data.DataTableNewRowEventArgs)
		Protected WithEvents m_datagridview As DataGridView
		Protected WithEvents m_bindingsource As BindingSource
		Protected WithEvents m_binding_navigator As BindingNavigator
		Protected WithEvents m_tablehandler As DBTableHandler
		Protected WithEvents m_table As DataTable
		Protected WithEvents m_savebutton As ToolStripButton
		Protected WithEvents m_refreshbutton As ToolStripButton
		''' <summary>
		''' These fields hold the arguments of the latest Load call, and Reload replays them. Before
		''' the first Load, Reload passes an empty OrderBy instead of Load's default of "-".
		''' </summary>
		Protected m_last_filter As String = ""
		Protected m_last_load_filter As String = ""
		Protected m_last_reload As Boolean = False
		Protected m_last_order_by As String = ""

		Public Sub New(ByRef GridView As DataGridView, ByRef BindingSource As BindingSource, ByRef BindingNavigator As BindingNavigator, ByRef TableHandler As DBTableHandler, Optional ByRef SaveItem As ToolStripButton = Nothing, Optional ByRef RefreshItem As ToolStripButton = Nothing)
			'DB
			m_datagridview = GridView
			m_bindingsource = BindingSource
			m_tablehandler = TableHandler
			' This table instance is fixed here for the event handlers and AskForChanges, while
			' Load and save go through m_tablehandler.Table.
			m_table = TableHandler.Table
			m_savebutton = SaveItem
			m_refreshbutton = RefreshItem
			m_binding_navigator = BindingNavigator
			' Binding the navigator to the same source makes its position and add/delete buttons
			' act on the grid's rows.
			m_binding_navigator.BindingSource = m_bindingsource
			If m_savebutton IsNot Nothing Then
				m_savebutton.Enabled = False
				m_savebutton.ToolTipText = "Änderungen Speichern"
			End If
			If m_refreshbutton IsNot Nothing Then
				m_refreshbutton.ToolTipText = "Daten neu laden"
			End If
		End Sub

		Public Function Reload() As ArrayList
			Return Load(m_last_filter, m_last_load_filter, m_last_reload, m_last_order_by)
		End Function

		Private Sub m_DataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles m_datagridview.CellBeginEdit
			If m_savebutton IsNot Nothing Then
				m_savebutton.Enabled = True
			End If
		End Sub

		''' <summary>
		''' The arguments are stored before anything else, so Reload repeats this query even if the
		''' handler's Load throws. The existing rows are cleared and LastFilledTick is reset to 0
		''' before the handler loads. The ArrayList it returns is passed back unchanged.
		''' </summary>
		Public Function Load(ByVal Filter As String, Optional ByVal LoadFilter As String = "", Optional ByVal Reload As Boolean = False, Optional ByVal OrderBy As String = "-") As ArrayList
			m_last_filter = Filter
			m_last_load_filter = LoadFilter
			m_last_reload = Reload
			m_last_order_by = OrderBy

			m_tablehandler.Table.Clear()
			m_tablehandler.LastFilledTick = 0
			Dim ErrString As ArrayList = m_tablehandler.Load(Filter, LoadFilter, Reload, OrderBy, True, False)
			m_bindingsource.DataSource = m_tablehandler
			m_bindingsource.ResetBindings(True)
			' A grid bound before the load (as a designer binds it) shows no rows under Mono until it is bound again.
			If m_datagridview.DataSource Is m_bindingsource Then
				m_datagridview.DataSource = Nothing
				m_datagridview.DataSource = m_bindingsource
			End If
			' Freshly loaded data counts as unchanged.
			If m_savebutton IsNot Nothing Then
				m_savebutton.Enabled = False
			End If
			Return ErrString
		End Function

		Protected Sub m_savebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_savebutton.Click
			' EndEdit and Validate push the value still in the cell editor into the DataTable, so
			' that Update also sees that last edit.
			m_datagridview.EndEdit()
			Dim form As System.Windows.Forms.Form
			form = m_datagridview.FindForm()
			form.Validate()
			With m_tablehandler
				' SetCommands runs before Update, which writes the added, modified and deleted
				' rows through the adapter.
				.SetCommands()
				.DataAdapter.Update(.Table)
			End With
			' AskForChanges passes Nothing as sender, so this step skips that case and the caller
			' disables the button itself.
			If m_savebutton IsNot Nothing And sender IsNot Nothing Then
				CType(sender, ToolStripButton).Enabled = False
			End If
		End Sub

		Protected Sub m_table_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs) Handles m_table.RowDeleted
			If m_savebutton IsNot Nothing Then
				m_savebutton.Enabled = True
			End If
		End Sub

		Protected Sub m_refreshbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_refreshbutton.Click
			Reload()
		End Sub

		Private Sub m_DataGridView_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles m_datagridview.DataError
			' Suppresses the grid's default data-error exception.
			e.Cancel = True
		End Sub

		Private Sub m_table_TableNewRow(ByVal sender As Object, ByVal e As System.Data.DataTableNewRowEventArgs) Handles m_table.TableNewRow
			RaiseEvent TableNewRow(sender, e)
		End Sub

		Function AskForChanges(ByVal Text As String) As Boolean
			' The row-state flags select added, deleted and modified rows. When none exist, the
			' method returns False without asking.
			If m_table.Select("", "", Data.DataViewRowState.Added Or Data.DataViewRowState.Deleted Or Data.DataViewRowState.ModifiedCurrent Or Data.DataViewRowState.ModifiedOriginal).Length > 0 Then
				Select Case MessageBox.Show("Möchten Sie die Änderungen speichern?" & vbCrLf & Text, "Speichern von " & Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
					Case System.Windows.Forms.DialogResult.Yes
						m_savebutton_Click(Nothing, Nothing)
						If m_savebutton IsNot Nothing Then
							m_savebutton.Enabled = False
						End If
						Return True
					Case System.Windows.Forms.DialogResult.No
						If m_savebutton IsNot Nothing Then
							m_savebutton.Enabled = False
						End If
						' Discards the edits: added rows are removed, and modified or deleted rows
						' get their original values back.
						m_table.RejectChanges()
						Return True
					Case Else
						' Neither Yes nor No was chosen, so nothing is saved or discarded.
						Return False
				End Select
			End If
			Return False
		End Function

	End Class
End Namespace
