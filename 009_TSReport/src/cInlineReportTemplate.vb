''' <summary>
''' Bildet ein Report-Template ab, das als Zeichenkette vorliegt (z.B. aus der DB).
''' </summary>
Public Class cInlineReportTemplate
    'Für Berichte deren Template als String übergeben wird
    Inherits cSlotReportTemplate(Of PerpetuumSoft.Reporting.Components.InlineReportSlot)

    Public Sub New()
    End Sub

    Public Sub New(ByVal ReportName As String, ByVal DocumentStream As String, Optional ByVal ExcMode As iReportTemplate.enExMode = iReportTemplate.enExMode.Warning)
        MyBase.New(ReportName, ExcMode)
        TemplateSlot.DocumentStream = DocumentStream
    End Sub

    ''' <summary>
    ''' True when a template string is set.
    ''' </summary>
    Public Overrides Function TemplateExists() As Boolean
        Return TemplateSlot.DocumentStream <> ""
    End Function

    ''' <summary>
    ''' Das Template als Zeichenkette
    ''' </summary>
    Public Property DocumentStream() As String
        Get
            Return TemplateSlot.DocumentStream
        End Get
        Set(ByVal value As String)
            OnTemplateChanging(value, TemplateSlot.DocumentStream)
            TemplateSlot.DocumentStream = value
        End Set
    End Property

End Class
