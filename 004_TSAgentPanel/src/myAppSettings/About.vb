' Tree-bindable leaf entry that adds an About item to the settings tree, with no child node
' classes, the help image as its icon and an About_PropertyControl as its detail view.
Imports SyteTra.Tree

Namespace myAppSettings
Public Class About
	Inherits BindObjectToTreeNode
	Implements IDisposable

#Region "IDisposable Support"
	Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Nothing needs releasing here; Dispose only marks the object as disposed.
		If Not Me.disposedValue Then
		End If
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	Public Sub New()
		Me.Name = "Über"
	End Sub
	Public Sub New(ByVal Name As String)
		Me.Name = Name
	End Sub

	''' <summary>
	''' Returning an empty list means the tree never creates child nodes under this entry.
	''' </summary>
	Public Overrides Function GetSubNodeClasses() As System.Collections.Generic.List(Of NodeBindable_ObjectList)
		Return New List(Of NodeBindable_ObjectList)
	End Function

	Public Overrides ReadOnly Property Image1() As System.Drawing.Image
		Get
			Return My.Resources.help
		End Get
	End Property

	Public Overrides Function CreatePropertyControl() As System.Windows.Forms.Control
		Return New About_PropertyControl()
	End Function
End Class
End Namespace
