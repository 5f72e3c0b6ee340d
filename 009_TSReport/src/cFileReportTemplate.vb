''' <summary>
''' Bildet ein Report-Template ab, das als Datei vorliegt.
''' </summary>
Public Class cFileReportTemplate
    Implements iReportTemplate

    'Für Berichte die aus einer Datei gerendert werden
    Friend WithEvents TemplateSlot As New PerpetuumSoft.Reporting.Components.FileReportSlot

    Public Sub New()
    End Sub

    Public Sub New(ByVal ReportName As String, ByVal ReportPath As String, Optional ByVal ExcMode As iReportTemplate.enExMode = iReportTemplate.enExMode.Warning)
        TemplateSlot.ReportName = ReportName
        TemplateSlot.FilePath = ReportPath
        TemplateSlot.ExceptionMode = ExcMode
    End Sub

#Region "Funktionen"

    ''' <summary>
    ''' True when the template file is there.
    ''' </summary>
    Public Function TemplateExists() As Boolean Implements iReportTemplate.TemplateExists
        Return TemplateSlot.FilePath <> "" AndAlso IO.File.Exists(TemplateSlot.FilePath)
    End Function

#End Region

#Region "Properties"

    Public Property ReportName() As String Implements iReportTemplate.ReportName
        Get
            Return TemplateSlot.ReportName
        End Get
        Set(ByVal value As String)
            TemplateSlot.ReportName = value
        End Set
    End Property

    Public Property ExMode() As iReportTemplate.enExMode Implements iReportTemplate.ExMode
        Get
            Return TemplateSlot.ExceptionMode
        End Get
        Set(ByVal value As iReportTemplate.enExMode)
            TemplateSlot.ExceptionMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an welche Datei dieser Report verwendet
    ''' </summary>
    Public Property ReportPath() As String
        Get
            Return TemplateSlot.FilePath
        End Get
        Set(ByVal value As String)
            If TemplateSlot.FilePath <> value Then
                RaiseEvent Report_TemplateHasChanged(value, TemplateSlot.FilePath)
            End If
            TemplateSlot.FilePath = value
        End Set
    End Property

#End Region

#Region "Events"

    Public Event Report_TemplateHasChanged(ByVal value As String, ByVal Old_Value As String) Implements iReportTemplate.Report_TemplateHasChanged

    Public Event Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Implements iReportTemplate.Report_RenderCompleted

    Private Sub TemplateSlot_RenderCompleted(sender As Object, e As EventArgs) Handles TemplateSlot.RenderCompleted
        RaiseEvent Report_RenderCompleted(sender, e)
    End Sub

    Private Sub TemplateSlot_RenderingError(sender As Object, e As PerpetuumSoft.Reporting.Components.RenderingErrorEventArgs) Handles TemplateSlot.RenderingError
        SyteTra.Logging.TraceError("Fehler beim Rendern von " & TemplateSlot.ReportName & ".", e.Exception)
    End Sub

#End Region

End Class
