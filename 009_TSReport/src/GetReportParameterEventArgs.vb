''' <summary>
''' Event data carrying a dictionary of report parameters keyed by name, starting empty unless one
''' is supplied.
''' </summary>
Public Class GetReportParameterEventArgs
    Inherits System.EventArgs
    Public Property Parameters As New Dictionary(Of String, cReportParameter) '<Parametername, Parameter>
    Public Sub New()
    End Sub
    Public Sub New(Parameters As Dictionary(Of String, cReportParameter))
        ' Stores the caller's dictionary itself, so handler changes reach the caller.
        Me.Parameters = Parameters
    End Sub
End Class
