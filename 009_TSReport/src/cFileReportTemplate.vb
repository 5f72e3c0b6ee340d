''' <summary>
''' Bildet ein Report-Template ab, das als Datei vorliegt.
''' </summary>
Public Class cFileReportTemplate
    'Für Berichte die aus einer Datei gerendert werden
    Inherits cSlotReportTemplate(Of PerpetuumSoft.Reporting.Components.FileReportSlot)

    Public Sub New()
    End Sub

    Public Sub New(ByVal ReportName As String, ByVal ReportPath As String, Optional ByVal ExcMode As iReportTemplate.enExMode = iReportTemplate.enExMode.Warning)
        MyBase.New(ReportName, ExcMode)
        TemplateSlot.FilePath = ReportPath
    End Sub

    ''' <summary>
    ''' True when the template file is there.
    ''' </summary>
    Public Overrides Function TemplateExists() As Boolean
        Return TemplateSlot.FilePath <> "" AndAlso IO.File.Exists(TemplateSlot.FilePath)
    End Function

    ''' <summary>
    ''' Gibt an welche Datei dieser Report verwendet
    ''' </summary>
    Public Property ReportPath() As String
        Get
            Return TemplateSlot.FilePath
        End Get
        Set(ByVal value As String)
            OnTemplateChanging(value, TemplateSlot.FilePath)
            TemplateSlot.FilePath = value
        End Set
    End Property

End Class
