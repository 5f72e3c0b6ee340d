Public Class DataGridView_Functions

	''' <summary>
	''' Returns Nothing for a Nothing grid or on any exception, e.g. no current row.
	''' </summary>
	Public Shared ReadOnly Property SelectedRows(ByVal mDataGridView As DataGridView) As DataRow()
		Get
			Try
				If mDataGridView Is Nothing Then
					Return Nothing
				End If
				Dim myDataRows As DataRow() = New DataRow(mDataGridView.SelectedRows.Count - 1) {}
				If mDataGridView.SelectedRows.Count > 0 Then
					Dim i As Int32 = 0
					For Each myrow As DataGridViewRow In mDataGridView.SelectedRows
						' Unbound rows are skipped, which leaves Nothing entries at the end of the
						' array.
						If myrow.DataBoundItem IsNot Nothing Then
							myDataRows(i) = myrow.DataBoundItem.row
							i = i + 1
						End If
					Next
				Else
					'There is no row detected as selected so get the respective DataRow from the DataGridView current row,
					' which is true row selector (when not using multi-select enabled)
					myDataRows = New DataRow(0) {}
					myDataRows(0) = mDataGridView.CurrentRow.DataBoundItem.row
				End If
				Return myDataRows
			Catch ex As Exception
			End Try
			Return Nothing
		End Get
	End Property

End Class
