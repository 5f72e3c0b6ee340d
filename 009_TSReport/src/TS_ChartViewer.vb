' A user control that wraps the PerpetuumSoft ChartViewer1 together with its designer source
' ChartDataSource1. Setting DataSource empties the viewer's source list, puts ChartDataSource1
' back with the new data, reloads, and shows the designer. Any sources added through
' DataSources_Add must therefore be added after that. ChartStream holds the chart template text
' and falls back to the embedded DefaultChart.cmk resource when empty. GetPropertyControl supplies
' an editing control for the host.
Imports PerpetuumSoft.Charts.Windows.Forms
Imports System.ComponentModel

Public Class TS_ChartViewer
    Implements SyteTra.ICtrl_PropertyControl
    Implements INotifyPropertyChanged


    Public Sub New()
        InitializeComponent()
    End Sub

#Region "DataModel"

#Region "DataSource"

    Public Property DataSource() As Object
        Get
            Return ChartDataSource1.DataSource
        End Get
        Set(ByVal Value As Object)
            ' The designer source ChartDataSource1 takes the new data, so the getter and DataMember
            ' work on the source the chart shows.
            Dim MyDataSource As ChartDataSource = ChartDataSource1
            MyDataSource.DataSource = Value
            ' The name is the object's ToString result, so a Nothing value throws here before the
            ' viewer is changed.
            MyDataSource.DataSourceName = Value.ToString
            ' Removes every source, including those added by DataSources_Add, so only
            ' ChartDataSource1 remains.
            ChartViewer1.DataSources.Clear()
            ChartViewer1.DataSources.Add(MyDataSource)
            ChartViewer1.Reload()
            ' Assigning DataSource always switches the designer on.
            ChartViewer1.ShowDesigner = True
        End Set
    End Property

    Public Sub DataSources_Clear()
        ChartViewer1.DataSources.Clear()
    End Sub

    Public Sub DataSources_Add(ByVal DataSource As Object, ByVal DataSourceName As String)
        ' A new, separate source is created on each call. Two calls with the same name add two
        ' entries.
        Dim MyDataSource As New ChartDataSource()
        MyDataSource.DataSource = DataSource
        MyDataSource.DataSourceName = DataSourceName
        ChartViewer1.DataSources.Add(MyDataSource)
    End Sub

#End Region

#Region "DataMember"

    Public Property DataMember() As String
        Get
            Return (ChartDataSource1.DataMember)
        End Get
        Set(ByVal Value As String)
            ' Affects only ChartDataSource1, the source DataSource sets, not sources added through
            ' DataSources_Add.
            ChartDataSource1.DataMember = Value
        End Set
    End Property

#End Region

#Region "ChartStream"

    Public Property ChartStream() As String
        Get
            If ChartViewer1.ChartStream = "" Then
                ' Reading also writes: an empty template is replaced by the embedded default
                ' before it is returned.
                ChartViewer1.ChartStream = New IO.StreamReader(My.Resources.ResourceManager.GetStream("DefaultChart.cmk")).ReadToEnd()
            End If
            Return ChartViewer1.ChartStream
        End Get
        Set(ByVal Value As String)
            ' Assigning an empty string restores the embedded default template instead of clearing
            ' the chart.
            If Value = "" Then
                ChartViewer1.ChartStream = New IO.StreamReader(My.Resources.ResourceManager.GetStream("DefaultChart.cmk")).ReadToEnd()
            Else
                ChartViewer1.ChartStream = Value
            End If
        End Set
    End Property

#End Region

#Region "ShowDialog"

    Public Property ShowDesigner() As Boolean
        Get
            Return (ChartViewer1.ShowDesigner)
        End Get
        Set(ByVal Value As Boolean)
            ChartViewer1.ShowDesigner = Value
        End Set
    End Property

#End Region

#Region "Functions"

    Public Sub Reload()
        ChartViewer1.Reload()
    End Sub

    Public Sub RunDesigner()
        ChartViewer1.RunDesigner()
    End Sub

#End Region

#End Region


    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged


    Public Function GetPropertyControl() As System.Windows.Forms.Control Implements SyteTra.ICtrl_PropertyControl.GetPropertyControl
        ' Each call returns a new editor bound to this viewer.
        Return New TS_ChartViewer_PropertyControl(Me)
    End Function


End Class
