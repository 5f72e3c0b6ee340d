#Region " Imports "

Imports SyteTra.iTSDataSource


Imports PerpetuumSoft.Reporting.Rendering
Imports TS_Report.TS_Tools_Report

''' <summary>
''' Interface
''' </summary>
''' <remarks></remarks>
Public Interface iReportTemplate

    ''' <summary>
    ''' Chooses whether an error fails, only warns or is ignored.
    ''' </summary>
    Property ExMode() As enExMode
    Property ReportName() As String

    ''' <summary>
    ''' Wird aufgerufen, wenn Rendern des Reports beendet ist.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Event Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Wird aufgerufen, wennb die Item verändert wurde.
    ''' </summary>
    ''' <param name="NewValue"></param>
    ''' <param name="OldValue"></param>
    ''' <remarks></remarks>
    Event Report_TemplateHasChanged(ByVal NewValue As String, ByVal OldValue As String)

    ''' <summary>
    ''' Reports whether this template's template exists.
    ''' </summary>
    Function TemplateExists() As Boolean

    ''' <summary>
    ''' Fail is 0, so an enExMode field or variable that is never assigned defaults to Fail.
    ''' </summary>
    Enum enExMode As Integer
        Fail = 0
        Warning = 1
        Ignore = 2
    End Enum

End Interface

#End Region
