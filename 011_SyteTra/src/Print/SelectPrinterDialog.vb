' A printer picker form. Setting PrinterName first stores the name in the shared Result field,
' then fills the list with the installed printers and preselects the one whose name matches.
' ShowDialog returns OK only after the OK button confirmed a selection.
Imports System.Drawing.Printing

Namespace Print
Public Class SelectPrinterDialog
	''' <summary>
	''' Name des gewählten Druckers
	''' </summary>
	Public Shared Result As String = ""

	Public Property PrinterName() As String
		Get
			Return Result
		End Get
		Set
			Result = Value
			Dim Count As Integer = 0
			For Each installedPrinter As String In PrinterSettings.InstalledPrinters
				ListBoxPrinter.Items.Add(installedPrinter)
				If installedPrinter = Result Then
					' Count equals the index of the item just added, so a match is selected in
					' place; if no name matches, nothing is selected.
					ListBoxPrinter.SelectedIndex = Count
				End If
				Count = Count + 1
			Next installedPrinter
		End Set
	End Property

	Private m_result As DialogResult = DialogResult.Cancel

	Public Sub New()
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()
		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
	End Sub

	Public Function ShowDialog(Optional ByVal owner As IWin32Window = Nothing) As DialogResult
		' Reset first, so closing the form any way other than OK yields Cancel.
		m_result = DialogResult.Cancel
		If owner IsNot Nothing Then
			MyBase.ShowDialog(owner)
		Else
			MyBase.ShowDialog()
		End If
		Return m_result
	End Function

	Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
		m_result = Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
		If ListBoxPrinter.SelectedItem Is Nothing Then
			MessageBox.Show("Bitte einen Drucker wählen.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
			Return
		End If
		m_result = Windows.Forms.DialogResult.OK
		' Result is shared, so every instance's PrinterName now returns this choice.
		Result = ListBoxPrinter.SelectedItem.ToString()

		Me.Close()
	End Sub
End Class
End Namespace
