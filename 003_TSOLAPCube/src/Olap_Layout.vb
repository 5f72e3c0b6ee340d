' Holds a named OLAP cube layout for the tree: a layout string, a description, a read-only flag,
' its Layout or Template kind, and its own list of TS_OlapCubeFilter. GetSubNodeClasses exposes
' that list, so filters show as child nodes that the user can add. The constructor sets a default
' name and empty texts.
Imports SyteTra.Tree

Public Enum enTS_OlapCubeFieldType
    XDimension
    YDimension
    Fact
    InActive
End Enum
Public Class TS_OLAPCubeLayout
    Inherits SyteTra.Tree.BindObjectToTreeNode
    Public Enum enTS_OlapCubeLayoutType
        Layout
        Template
    End Enum
    Public Sub New()
        name = "Neues OLAPCubeLayout"
        LayoutDescription = ""
        Layout = ""
        IsReadyOnly = False

        LayoutType = enTS_OlapCubeLayoutType.Layout
    End Sub
    ''' <summary>
    ''' Always mirrors Name.
    ''' </summary>
    Public ReadOnly Property LayoutTitle As String
        Get
            LayoutTitle = Name
        End Get
    End Property

    Public Property LayoutDescription As String = ""
    Public Property Layout As String = ""
    Private _IsReadOnly As Boolean
    ''' <summary>
    ''' IsTemplate is an independent flag and is not synchronized with LayoutType.
    ''' </summary>
    Public Property IsTemplate As Boolean
    Public Property IsReadyOnly As Boolean
        Get
            Return _IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            _IsReadOnly = value
        End Set
    End Property

    Dim _LayoutType As enTS_OlapCubeLayoutType
    ''' <summary>
    ''' Exposed as an Integer, where 0 is Layout and 1 is Template. If converting the assigned value
    ''' throws, the setter falls back to Layout and logs the rejected value.
    ''' </summary>
    Public Property LayoutType As Integer
        Get
            Return _LayoutType
        End Get
        Set(ByVal value As Integer)
            Try
                _LayoutType = CType(value, enTS_OlapCubeLayoutType)
            Catch ex As Exception
                _LayoutType = enTS_OlapCubeLayoutType.Layout
                SyteTra.Logging.TraceError("Fehler beim Setzen des LayoutType auf " & value.ToString() & ".", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Each instance starts with its own empty list, so GetSubNodeClasses binds to a live list that
    ''' is not Nothing.
    ''' </summary>
    Public Property OlapFilters As New List(Of TS_OlapCubeFilter)
    Public Overrides Function GetSubNodeClasses() As List(Of SyteTra.Tree.NodeBindable_ObjectList)
        ' Binds one child collection, OlapFilters, under the caption "Filter hinzufügen".
        Return New List(Of NodeBindable_ObjectList) From {New NodeBindable_ObjectList(OlapFilters, "Filter hinzufügen", Nothing)}
    End Function

    Public Overrides ReadOnly Property Image1 As System.Drawing.Image
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function CreatePropertyControl() As System.Windows.Forms.Control
        Return New SyteTra.Tree.Property_Control()
    End Function
End Class
