''' <summary>
''' Was cFileReportTemplate und cInlineReportTemplate teilen: ein Report-Slot der Art TSlot mit
''' Name, Fehlermodus und Ereignissen. Die Ableitungen geben an, woher der Slot sein Template nimmt.
''' </summary>
Public MustInherit Class cSlotReportTemplate(Of TSlot As {PerpetuumSoft.Reporting.Components.ReportSlot, New})
    Implements iReportTemplate

    ''' <summary>
    ''' Created through the New constraint on TSlot before any constructor body runs. WithEvents
    ''' binds the RenderCompleted and RenderingError handlers below to whatever instance this field
    ''' holds, so assigning another slot moves the handlers to it.
    ''' </summary>
    Friend WithEvents TemplateSlot As New TSlot

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Only the name and the error mode go to the slot here; each derived constructor sets the
    ''' template source after this returns.
    ''' </summary>
    Protected Sub New(ByVal ReportName As String, ByVal ExcMode As iReportTemplate.enExMode)
        TemplateSlot.ReportName = ReportName
        TemplateSlot.ExceptionMode = ExcMode
    End Sub

#Region "Funktionen"

    Public MustOverride Function TemplateExists() As Boolean Implements iReportTemplate.TemplateExists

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

#End Region

#Region "Events"

    Public Event Report_TemplateHasChanged(ByVal value As String, ByVal Old_Value As String) Implements iReportTemplate.Report_TemplateHasChanged

    Public Event Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Implements iReportTemplate.Report_RenderCompleted

    ''' <summary>
    ''' Raises Report_TemplateHasChanged before the slot's template changes from Old_Value to value.
    ''' </summary>
    Protected Sub OnTemplateChanging(ByVal value As String, ByVal Old_Value As String)
        ' Nothing is raised when the value is unchanged. Callers raise this before storing the new
        ' value, so handlers still read the old template through the property.
        If Old_Value <> value Then
            RaiseEvent Report_TemplateHasChanged(value, Old_Value)
        End If
    End Sub

    Private Sub TemplateSlot_RenderCompleted(sender As Object, e As EventArgs) Handles TemplateSlot.RenderCompleted
        ' Listeners receive the slot's own sender, not this object.
        RaiseEvent Report_RenderCompleted(sender, e)
    End Sub

    Private Sub TemplateSlot_RenderingError(sender As Object, e As PerpetuumSoft.Reporting.Components.RenderingErrorEventArgs) Handles TemplateSlot.RenderingError
        ' Rendering errors are only logged with the report name; nothing is rethrown from here.
        SyteTra.Logging.TraceError("Fehler beim Rendern von " & TemplateSlot.ReportName & ".", e.Exception)
    End Sub

#End Region

End Class
