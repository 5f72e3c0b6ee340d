' Wraps a PerpetuumSoft report viewer in a user control that exposes toolbar switches, zoom and
' view modes, and print, export, save and design commands as simple members. A report is looked up
' by name in the ReportManager instance, set as the viewer's source and then rendered, and
' failures are logged instead of thrown. Events from the ReportManager are raised again to the
' host, with render completion and marshalled parameter requests passed to the control's thread
' through BeginInvoke. The viewer's refresh action is captured in the constructor so that running
' it also raises Refresh_ButtonClicked.
Imports SyteTra
Imports PerpetuumSoft.Reporting
Imports PerpetuumSoft.Reporting.Components
Imports PerpetuumSoft.Reporting.Windows.Forms
Imports PerpetuumSoft.Reporting.View
Imports PerpetuumSoft.Reporting.Windows.Forms.Design.Wizards
Imports PerpetuumSoft.Reporting.Export.Csv

Public Class TS_ReportViewer
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its GetParameter,
    ''' Report_RenderCompleted and Report_RenderingError events; ViewReport also reads its report
    ''' collection.
    ''' </summary>
    Public WithEvents ReportManager As New TS_ReportManager
    ''' <summary>
    ''' Holds the viewer's "RefreshReport" action so that _ac_Executing runs whenever that action is
    ''' executed.
    ''' </summary>
    Private WithEvents _ac As PerpetuumSoft.Reporting.Windows.Forms.Action

    Public Event Report_RenderCompleted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event GetParameter(ByVal sender As Object, ByVal e As GetReportParameterEventArgs)
    ''' <summary>
    ''' Passes the parent control along so a handler can reach the container hosting this viewer.
    ''' </summary>
    Public Event Refresh_ButtonClicked(ByVal sender As Object, ByVal parentcontrol As System.Windows.Forms.Control)
    Public Event Report_RenderingError(ByVal sender As Object, ByVal e As EventArgs)

#Region "Exposed Properties"
    ''' <summary>
    ''' These cached flags start as True and change only through the setters, so a getter reports
    ''' the last value set here, not the viewer's current state.
    ''' </summary>
    Private _ShowToolbar As Boolean = True
    Private _ShowStatusbar As Boolean = True
    Private _ShowPrinter As Boolean = True
    Private _ShowExport As Boolean = True
    Private _ShowEdit As Boolean = True
    Private _ShowScale As Boolean = True
    Private _ShowNavigator As Boolean = True
    Private _ShowOpenFile As Boolean = True
    Private _ShowSaveFile As Boolean = True

    Public Property ShowToolbar() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowToolBar = value
            _ShowToolbar = value
        End Set
        Get
            Return _ShowToolbar
        End Get
    End Property
    Public Property ShowStatusbar() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowStatusBar = value
            _ShowStatusbar = value
        End Set
        Get
            Return _ShowStatusbar
        End Get
    End Property

    Public Property ShowPrinter() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowPrint = value
            _ShowPrinter = value
        End Set
        Get
            Return _ShowPrinter
        End Get
    End Property

    Public Property ShowExport() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowExport = value
            _ShowExport = value
        End Set
        Get
            Return _ShowExport
        End Get
    End Property
    Public Property ShowEdit() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowDesigner = value
            _ShowEdit = value
        End Set
        Get
            Return _ShowEdit
        End Get
    End Property
    Public Property ShowScale() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowScale = value
            _ShowScale = value
        End Set
        Get
            Return _ShowScale
        End Get
    End Property
    Public Property ShowNavigator() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowNavigator = value
            ' One switch drives both navigator flags of the viewer, so they cannot be set apart
            ' through this control.
            ReportViewer1.ShowPageNavigator = value
            _ShowNavigator = value
        End Set
        Get
            Return _ShowNavigator
        End Get

    End Property

    Public Property ShowOpenFile() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowOpen = value
            _ShowOpenFile = value
        End Set
        Get
            Return _ShowOpenFile
        End Get
    End Property

    Public Property ShowSaveFile() As Boolean
        Set(ByVal value As Boolean)
            ReportViewer1.ShowSave = value
            _ShowSaveFile = value
        End Set
        Get
            Return _ShowSaveFile
        End Get
    End Property

    Public Property ZoomMode() As enZoomMode
        Set(ByVal value As enZoomMode)
            ' If value matches no case below, this default Zoom is what gets assigned.
            Dim newZoom As New Zoom
            Select Case value
                Case enZoomMode.PageWidth
                    newZoom = New Zoom(PerpetuumSoft.Reporting.View.ZoomMode.PageWidth)
                Case enZoomMode.Scale
                    ' Scale mode keeps the viewer's current scale, so switching from PageWidth
                    ' while the scale reads 1.5 gives Scale mode at 1.5.
                    newZoom = New Zoom(PerpetuumSoft.Reporting.View.ZoomMode.Scale, ReportViewer1.Zoom.Scale)
                Case enZoomMode.WholePage
                    newZoom = New Zoom(PerpetuumSoft.Reporting.View.ZoomMode.WholePage)
            End Select
            ReportViewer1.Zoom = newZoom
        End Set
        Get
            ' When the viewer's mode matches no case, the return value stays at the enum default,
            ' which is Scale (0).
            Select Case ReportViewer1.Zoom.Mode
                Case PerpetuumSoft.Reporting.View.ZoomMode.PageWidth
                    ZoomMode = enZoomMode.PageWidth
                Case PerpetuumSoft.Reporting.View.ZoomMode.Scale
                    ZoomMode = enZoomMode.Scale
                Case PerpetuumSoft.Reporting.View.ZoomMode.WholePage
                    ZoomMode = enZoomMode.WholePage
            End Select
        End Get

    End Property
    Public Function CurrentTemplate() As String
        Dim result As String = ""
        If ReportViewer1.Source IsNot Nothing Then
            ' Compares the exact full type name, so a subclass of these slots, or no source at
            ' all, yields an empty string.
            Select Case ReportViewer1.Source.GetType.ToString
                Case "PerpetuumSoft.Reporting.Components.FileReportSlot"
                    result = CType(ReportViewer1.Source, FileReportSlot).ReportName
                Case "PerpetuumSoft.Reporting.Components.InlineReportSlot"
                    result = CType(ReportViewer1.Source, InlineReportSlot).ReportName
                Case "PerpetuumSoft.Reporting.Components.UrlReportSlot"
                    result = CType(ReportViewer1.Source, UrlReportSlot).ReportName
            End Select

        End If
        Return result
    End Function
    Public Property ZoomScale() As Double
        Set(ByVal value As Double)
            ' Replaces the whole Zoom object, so any earlier PageWidth or WholePage mode is
            ' dropped along with it.
            ReportViewer1.Zoom = New Zoom(value)
        End Set
        Get
            ZoomScale = ReportViewer1.Zoom.Scale
        End Get

    End Property

    Public Property ViewMode() As enViewMode
        Set(ByVal value As enViewMode)
            Dim mode As PerpetuumSoft.Reporting.View.ViewMode
            Select Case value
                Case enViewMode.SinglePage
                    mode = PerpetuumSoft.Reporting.View.ViewMode.SinglePage
                Case enViewMode.ContinuedPage
                    mode = PerpetuumSoft.Reporting.View.ViewMode.ContinuousPage
            End Select
            ' An unmatched value leaves mode at its default value, which is then applied to the
            ' viewer.
            ReportViewer1.ViewMode = mode
        End Set
        Get
            Select Case ReportViewer1.ViewMode
                Case PerpetuumSoft.Reporting.View.ViewMode.SinglePage
                    ViewMode = enViewMode.SinglePage
                Case PerpetuumSoft.Reporting.View.ViewMode.ContinuousPage
                    ViewMode = enViewMode.ContinuedPage
            End Select
        End Get

    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' Hosts this control in a new 600 by 800 form docked to fill it, titled with the report name,
    ''' then renders the report.
    ''' </summary>
    Friend Sub ViewForm(ByVal ReportName As String)
        Dim frm As New Form
        Me.Dock = DockStyle.Fill
        frm.Controls.Add(Me)
        frm.Text = "Report " & ReportName
        frm.Size = New Size(600, 800)
        Dim s = New FormSettingSaver(frm, "ReportView")
        frm.Icon = My.Resources.icon_16x16_statistische_auswertung

        ' The form is shown before ViewReport so the report renders into a control that is already
        ' on screen.
        frm.Show()
        ViewReport(ReportName)
    End Sub

    Public Sub ViewReport(ByVal ReportName As String)
        Try


            ' A name the manager does not know makes the method return silently, leaving the
            ' previous source in place.
            If Not ReportManager.CheckReportExists(ReportName) Then Exit Sub

            ' The source is assigned before rendering so the viewer is already bound to the slot
            ' whose document RenderDocument produces.
            Me.ReportViewer1.Source = ReportManager.ReportManager1.Reports(ReportName)

            ReportManager.ReportManager1.Reports(ReportName).RenderDocument()

        Catch ex As Exception
            Logging.TraceError("Fehler beim Anzeigen des Reports " & ReportName & ".", ex)
        End Try
    End Sub


    Public Sub PrintDocument()
        Try
            ' Actions are looked up by name; any exception, whether from the lookup or the action,
            ' is logged and not passed on.
            ReportViewer1.Actions("Print").ExecuteAction()
        Catch ex As Exception
            Logging.TraceError("Fehler beim Drucken des Reports.", ex)
        End Try
    End Sub
    Public Sub ExportDocument()
        Try
            ReportViewer1.Actions("Export").ExecuteAction()
        Catch ex As Exception
            Logging.TraceError("Fehler beim Exportieren des Reports.", ex)
        End Try
    End Sub
    Public Sub SaveDocument()
        Try
            ReportViewer1.Actions("Save").ExecuteAction()
        Catch ex As Exception
            Logging.TraceError("Fehler beim Speichern des Reports.", ex)
        End Try
    End Sub

    Public Sub DesignTemplate()
        Try
            If ReportViewer1.Source IsNot Nothing Then
                ' The cast requires the source to derive from ReportSlot; if it does not, the
                ' exception is logged.
                CType(ReportViewer1.Source, ReportSlot).DesignTemplate()
            End If
        Catch ex As Exception
            Logging.TraceError("Fehler beim Öffnen des Reports im Bearbeitungsmodus.", ex)
        End Try
    End Sub

#End Region

    Public Sub New()

        ' This call is required by the designer.
        If Me.DesignMode Then

            InitializeComponent()

        Else
            InitializeComponent()
        End If


        ' Must follow InitializeComponent, since ReportViewer1 and its Actions exist only once the
        ' designer code has run.
        _ac = ReportViewer1.Actions("RefreshReport")

    End Sub
    ''' <summary>
    ''' Runs on the control's thread when queued by StartGetParameter; WaitForInput is cleared after
    ''' the host's handlers return.
    ''' </summary>
    Public Sub ReportManager_GetParameter_Invoked(ByVal e As GetReportParameterEventArgs)
        RaiseEvent GetParameter(Me, e)
        WaitForInput = False

    End Sub

    ''' <summary>
    ''' Raised synchronously on whatever thread the ReportManager raises its own event.
    ''' </summary>
    Private Sub ReportManager_GetParameter(ByVal sender As Object, ByVal e As GetReportParameterEventArgs) Handles ReportManager.GetParameter

        RaiseEvent GetParameter(Me, e)
    End Sub
    Delegate Sub ReportManager_GetParameter_Delegate(ByVal e As GetReportParameterEventArgs)
    Public Sub StartGetParameter(ByVal sender As Object, ByVal e As GetReportParameterEventArgs)
        ' BeginInvoke returns at once, so changes the host's handlers make to e are not yet there
        ' when this method returns.
        Me.BeginInvoke(New ReportManager_GetParameter_Delegate(AddressOf ReportManager_GetParameter_Invoked), e)

    End Sub


    Delegate Sub ReportSlot_RenderCompleted_Delegate()
    Public Sub ReportSlot_RenderCompleted_Invoked()
        RaiseEvent Report_RenderCompleted(Me, New System.EventArgs)
    End Sub
    Private Sub ReportManager_Report_RenderCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportManager.Report_RenderCompleted
        Try
            ' BeginInvoke needs a window handle; before one exists, the completion notice is not
            ' passed on.
            If Me.IsHandleCreated Then
                Me.BeginInvoke(New ReportSlot_RenderCompleted_Delegate(AddressOf ReportSlot_RenderCompleted_Invoked))

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Dim WaitForInput As Boolean
    ''' <summary>
    ''' Report name that the Load handler passes to ViewReport when it is not empty.
    ''' </summary>
    Friend RN As String = ""
    Private Sub TS_ReportViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If RN <> "" Then
            ViewReport(RN)
        End If
    End Sub

    Private Sub ReportManager_Report_RenderingError(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportManager.Report_RenderingError
        Try
            ' Keeps the original sender, and any exception from the host's handlers is swallowed
            ' here.
            RaiseEvent Report_RenderingError(sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub _ac_Executing(ByVal sender As Object, ByVal e As ExecutingEventArgs) Handles _ac.Executing
        ' The action is the sender, and Parent is Nothing if the control has not been added to a
        ' container.
        RaiseEvent Refresh_ButtonClicked(sender, Me.Parent)
        Me.ReportViewer1.Refresh()
    End Sub

    ''' <summary>
    ''' Values are translated to the library's modes by Select Case in ZoomMode, not by their
    ''' numbers.
    ''' </summary>
    Public Enum enZoomMode
        Scale = 0
        WholePage = 1
        PageWidth = 2
    End Enum
    Public Enum enViewMode
        SinglePage = 0
        ContinuedPage = 1
    End Enum
End Class
