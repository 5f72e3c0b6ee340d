''' <summary>
''' Bildet ein Report-Template ab.
''' </summary>
''' <remarks>
''' </remarks>
Public Class cUrlReportTemplate
    Implements iReportTemplate

    'Für Berichte die via Url gerendert werden werden
    Friend WithEvents TemplateSlot As New PerpetuumSoft.Reporting.Components.UrlReportSlot

    ''' <summary>
    ''' With this constructor the slot keeps its own name and URL until ReportName and ReportURL are
    ''' assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments go straight to the slot without checks; the exception mode is Warning unless a
    ''' caller passes another.
    ''' </summary>
    Public Sub New(ByVal ReportName As String, ByVal ReportURL As String, Optional ByVal ExcMode As iReportTemplate.enExMode = iReportTemplate.enExMode.Warning)
        TemplateSlot.ReportName = ReportName
        TemplateSlot.Url = ReportURL
        TemplateSlot.ExceptionMode = ExcMode
    End Sub


#Region "Funktionen"

    ''' <summary>
    ''' Always True: a template behind a URL is not looked up here, and render failures show up
    ''' through RenderingError instead.
    ''' </summary>
    Public Function TemplateExists() As Boolean Implements iReportTemplate.TemplateExists
        Return True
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
    ''' Gibt an Welchen Url dieses Report verwendet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Property ReportURL() As String
        Get
            Return TemplateSlot.Url
        End Get
        Set(ByVal value As String)
            'Event "Report_TemplateHasChanged" auslösen bei einer Veränderung der Url
            If TemplateSlot.Url <> value Then
                ' Raised before the slot's Url changes, so handlers still read the old URL through
                ' ReportURL. Assigning the same URL raises nothing.
                RaiseEvent Report_TemplateHasChanged(value, TemplateSlot.Url)
            End If
            TemplateSlot.Url = value
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Wird ausgelöst wenn sich ein Report durch die Zuweisung einer Anderen URL verändert.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="Old_Value"></param>
    ''' <remarks></remarks>
    Public Event Report_TemplateHasChanged(ByVal value As String, ByVal Old_Value As String) Implements iReportTemplate.Report_TemplateHasChanged

    ''' <summary>
    ''' Wird beim TemplateSlot definiert da man beim Url nicht verfolgen kann wann ein Bericht Fertig gerendert ist
    ''' </summary>
    Public Event Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Implements iReportTemplate.Report_RenderCompleted


    'Wir laufen Teils noch mit BatchRendern, darum keine Dialoge anzeigen
    Private Sub TemplateSlot_RenderCompleted(sender As Object, e As EventArgs) Handles TemplateSlot.RenderCompleted
        ' The slot's own sender is passed on, not this template.
        RaiseEvent Report_RenderCompleted(sender, e)
    End Sub

    Private Sub TemplateSlot_RenderingError(sender As Object, e As PerpetuumSoft.Reporting.Components.RenderingErrorEventArgs) Handles TemplateSlot.RenderingError
        SyteTra.Logging.TraceError("Fehler beim Rendern von " & TemplateSlot.ReportName & ".", e.Exception)
        ' Marks the error as handled, so it is only written to the trace log here.
        e.Handled = True
    End Sub

#End Region

End Class
