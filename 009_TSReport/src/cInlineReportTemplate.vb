''' <summary>
''' Bildet ein Report-Template ab, das als Zeichenkette vorliegt (z.B. aus der DB).
''' </summary>
Public Class cInlineReportTemplate
    Implements iReportTemplate

    'Für Berichte deren Template als String übergeben wird
    Friend WithEvents TemplateSlot As New PerpetuumSoft.Reporting.Components.InlineReportSlot

    Public Sub New()
    End Sub

    Public Sub New(ByVal ReportName As String, ByVal DocumentStream As String, Optional ByVal ExcMode As iReportTemplate.enExMode = iReportTemplate.enExMode.Warning)
        TemplateSlot.ReportName = ReportName
        TemplateSlot.DocumentStream = DocumentStream
        TemplateSlot.ExceptionMode = ExcMode
    End Sub

#Region "Funktionen"

    ''' <summary>
    ''' True when a template string is set.
    ''' </summary>
    Public Function TemplateExists() As Boolean Implements iReportTemplate.TemplateExists
        Return TemplateSlot.DocumentStream <> ""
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
    ''' Das Template als Zeichenkette
    ''' </summary>
    Public Property DocumentStream() As String
        Get
            Return TemplateSlot.DocumentStream
        End Get
        Set(ByVal value As String)
            If TemplateSlot.DocumentStream <> value Then
                RaiseEvent Report_TemplateHasChanged(value, TemplateSlot.DocumentStream)
            End If
            TemplateSlot.DocumentStream = value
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
