' Holds what a tree node is bound to: a list, a Type or an I_TreeNodeBindable object, plus the
' text and image of an add entry, and optionally a click handler with a related object. Callers
' pick one constructor per use. ClassType later works out the element type from whatever
' ObjectList holds. ClickedNode is only stored here for whoever sets it.
Namespace Tree
    Public Class NodeBindable_ObjectList

        ' Constructor siehe unten
        Private _ObjectList As Object
        Private _Add_Text As String
        Private _Add_Image As Image
        Private _AllowAdd As Boolean
        Private _Handler As System.EventHandler
        Private _RelatedObject As Object
        Public Sub New(ByVal ObjectList As Object)
            _ObjectList = ObjectList
            _AllowAdd = False
        End Sub

        ''' <summary>
        ''' The property name is kept in the add-text field, and this form, like the first one,
        ''' leaves AllowAdd False.
        ''' </summary>
        Public Sub New(ByVal NodeBindalbeObject As I_TreeNodeBindable, ByVal PropertyName As String)
            _ObjectList = NodeBindalbeObject
            _Add_Text = PropertyName
            _AllowAdd = False
        End Sub

        ''' <summary>
        ''' Only this constructor turns AllowAdd on. The two handler constructors leave ObjectList
        ''' Nothing and AllowAdd at its default False.
        ''' </summary>
        Public Sub New(ByVal ObjectList As Object, ByVal Add_Text As String, ByVal Add_Image As Image)
            _ObjectList = ObjectList
            _Add_Text = Add_Text
            _Add_Image = Add_Image
            _AllowAdd = True
        End Sub

        Public Sub New(ByVal Add_Text As String, ByVal Add_Image As Image,
       ByVal Handler As System.EventHandler)
            _Handler = Handler
            _Add_Text = Add_Text
            _Add_Image = Add_Image
        End Sub

        Public Sub New(ByVal Add_Text As String, ByVal Add_Image As Image,
ByVal Handler As System.EventHandler, ByVal RelatedObject As Object)
            _Handler = Handler
            _Add_Text = Add_Text
            _Add_Image = Add_Image
            _RelatedObject = RelatedObject
        End Sub

        Public ReadOnly Property ObjectList As Object
            Get
                Return _ObjectList
            End Get
        End Property

        Public ReadOnly Property RelatedObject As Object
            Get
                Return _RelatedObject
            End Get
        End Property

        Public Property ClickedNode As TS_TreeNode

        Property Add_Image As Image
            Set(value As Image)
                _Add_Image = value
            End Set
            Get
                Return _Add_Image
            End Get
        End Property

        Property Add_Text As String
            Set(value As String)
                _Add_Text = value
            End Set
            Get
                Return _Add_Text
            End Get
        End Property


        Property AllowAdd As Boolean
            Set(value As Boolean)
                _AllowAdd = value
            End Set
            Get
                Return _AllowAdd
            End Get
        End Property


        Property Handler As System.EventHandler
            Set(value As System.EventHandler)
                _Handler = value
            End Set
            Get
                Return _Handler
            End Get
        End Property

        ''' <summary>
        ''' Resolves the element type in three steps. A bindable object yields its own runtime type
        ''' and a Type is returned as is. Any other generic object yields its first type argument,
        ''' so List(Of Customer) gives Customer and Dictionary(Of String, Integer) gives String. A
        ''' non-generic list gives Nothing. ObjectList must not be Nothing here, since the last
        ''' branch calls GetType on it.
        ''' </summary>
        Public ReadOnly Property ClassType As Type

            Get
                If TypeOf _ObjectList Is I_TreeNodeBindable Then
                    Return _ObjectList.GetType
                ElseIf TypeOf _ObjectList Is Type Then
                    Return _ObjectList
                Else
                    If _ObjectList.GetType.IsGenericType Then
                        Return _ObjectList.GetType.GetGenericArguments(0)
                    Else
                        Return Nothing
                    End If
                End If
            End Get
        End Property


    End Class
End Namespace
