''' <summary>
''' A DataGridView subclass that adds nothing to the base control.
''' </summary>
Public Class TS_DataGridView
    Inherits DataGridView

#Region "Windows"
    Public Sub New()

    End Sub
#End Region
End Class
