' Stores one OLAP field filter as plain strings so it can live in a tree-bound object, and later
' turns it into a SQL WHERE fragment. The constructor reads the concrete type of Field.Filter to
' choose FilterType, keeping either serialized value hashtables or a condition expression.
' GetSQLFilterExpression deserializes both value sets and builds an IN or NOT IN list, and
' CloseValueList finishes that list. The tree overrides make each filter a leaf with no image.
Imports PerpetuumSoft.Olap

Imports SyteTra.bin_Serializer

Public Enum enTS_FilterByValType
    Excluded
    Included
    Auto
End Enum
Public Enum enTS_OlapCubeFilterType
    ByCondition
    ByValue
End Enum
Public Class TS_OlapCubeFilter
    Inherits SyteTra.Tree.BindObjectToTreeNode
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Excluded values come from the field's FilterByValue, but included values come only from the
    ''' caller's hashtable. If Field.Filter is neither filter type, FilterType keeps its default
    ''' ByCondition and Expression stays "", so GetSQLFilterExpression then returns "".
    ''' </summary>
    Friend Sub New(ByVal Title As String, ByVal Field As Field, ByVal fieldTypeValue As enTS_OlapCubeFieldType, Optional ByVal IncludedValues As Hashtable = Nothing)
        name = Title
        FieldType = fieldTypeValue
        FieldExpression = Field.Expression

        If TypeOf (Field.Filter) Is FilterByValue Then
            FilterType = enTS_OlapCubeFilterType.ByValue
            ExcludedValues = SerializeHashTableToString(CType(Field.Filter, FilterByValue).ExcludedValues)
            Me.IncludedValues = SerializeHashTableToString(IncludedValues)
        ElseIf TypeOf (Field.Filter) Is FilterByCondition Then
            FilterType = enTS_OlapCubeFilterType.ByCondition
            Expression = CType(Field.Filter, FilterByCondition).Expression
        End If
    End Sub
    Public Property FieldExpression As String = ""
    Public Property FieldType As enTS_OlapCubeFieldType
    Public Property FilterType As enTS_OlapCubeFilterType
    Public Property ExcludedValues As String = ""
    Public Property IncludedValues As String = ""
    Public Property Expression As String = ""

    ''' <summary>
    ''' Auto uses whichever list is shorter, and a tie uses IN. For example, 10 included and 2
    ''' excluded keys give "Field NOT IN ('a','b') ". Each key has its single quotes doubled, and
    ''' values appear in hashtable enumeration order.
    ''' </summary>
    Public Function GetSQLFilterExpression(Optional ByVal GetFilterByValType As enTS_FilterByValType = enTS_FilterByValType.Excluded) As String
        Dim SQLFilter As String = ""
        If FilterType = enTS_OlapCubeFilterType.ByValue Then
            Dim IncludedHash As Hashtable = DeserializeHashTableFromString(Me.IncludedValues)
            Dim ExcludedHash As Hashtable = DeserializeHashTableFromString(Me.ExcludedValues)
            Select Case GetFilterByValType
                Case enTS_FilterByValType.Auto
                    If IncludedHash.Count > ExcludedHash.Count Then
                        SQLFilter = FieldExpression & " NOT IN ("
                        For Each ht In ExcludedHash
                            SQLFilter = SQLFilter & "'" & Replace(ht.key.ToString(), "'", "''") & "',"
                        Next
                        ' An empty exclusion list excludes nothing, so "1=1 " matches every row.
                        SQLFilter = CloseValueList(SQLFilter, "1=1 ")
                    Else
                        SQLFilter = FieldExpression + " IN ("
                        For Each ht In IncludedHash
                            SQLFilter = SQLFilter & "'" & Replace(ht.key.ToString(), "'", "''") + "',"
                        Next
                        ' An empty inclusion list selects nothing, so "1=0 " matches no row.
                        SQLFilter = CloseValueList(SQLFilter, "1=0 ")
                    End If
                Case enTS_FilterByValType.Included
                    SQLFilter = FieldExpression + " IN ("
                    For Each ht In IncludedHash
                        SQLFilter = SQLFilter + "'" + Replace(ht.key.ToString(), "'", "''") + "',"
                    Next
                    SQLFilter = CloseValueList(SQLFilter, "1=0 ")
                Case Else
                    SQLFilter = FieldExpression + " NOT IN ("
                    For Each ht In ExcludedHash
                        SQLFilter = SQLFilter + "'" + Replace(ht.key.ToString(), "'", "''") + "',"
                    Next
                    SQLFilter = CloseValueList(SQLFilter, "1=1 ")
            End Select
        End If
        ' A condition filter returns the stored expression exactly as it is, without escaping.
        If FilterType = enTS_OlapCubeFilterType.ByCondition Then
            SQLFilter = Expression
        End If

        Return SQLFilter
    End Function
    ''' <summary>
    ''' Closes a value list that ends with a comma; a list with no values gives EmptyListFilter.
    ''' </summary>
    Private Shared Function CloseValueList(ByVal SQLFilter As String, ByVal EmptyListFilter As String) As String
        ' A list with at least one value ends with a comma. "F IN ('a'," becomes "F IN ('a') ",
        ' while "F IN (" has no values and returns EmptyListFilter.
        If Not SQLFilter.EndsWith(",") Then Return EmptyListFilter
        Return Left(SQLFilter, SQLFilter.Length - 1) + ") "
    End Function
    Public Overrides Function GetSubNodeClasses() As List(Of SyteTra.Tree.NodeBindable_ObjectList)
        Return Nothing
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
