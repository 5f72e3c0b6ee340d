''' <summary>
''' Pairs an arbitrary data object with a name. Both properties store and return values unchanged.
''' The parameterless constructor leaves the name empty and the object Nothing; the two-argument
''' constructor takes the name first, then the object.
''' </summary>
Public Class cReportDataObject
    Private _DataObjectName As String = ""
    Private _DataObject As Object

#Region "Properties"

    Public Property DataObjectName() As String
        Get
            Return _DataObjectName
        End Get
        Set(ByVal value As String)
            _DataObjectName = value
        End Set
    End Property

    Public Property DataObject() As Object
        Get
            Return _DataObject
        End Get
        Set(ByVal value As Object)
            _DataObject = value
        End Set
    End Property

#End Region

#Region "Contructor"

    Public Sub New(ByVal DataObjectName As String, ByVal DataObject As Object)
        Me.DataObject = DataObject
        Me.DataObjectName = DataObjectName
    End Sub

    Public Sub New()
        DataObjectName = ""
        DataObject = Nothing
    End Sub

#End Region


End Class
