' Builds SQL condition text from named filter entries kept in a keyed Collection. Add creates or
' overwrites an entry by key and SetActive toggles it. Value joins the filters of the active
' entries with AND. The Item_ helpers read a single entry by key whatever its Active flag.
Namespace Tree
Public Class TS_Filter

    Public FilterList As New Collection

    ''' <summary>
    ''' Joins the given strings with AND, so {"A=1","B=2"} gives "A=1 AND B=2". Nothing gives an
    ''' empty string, and every element must be a String for the array conversion.
    ''' </summary>
    Public Function SQLFilter(Filter As ArrayList) As String
        If Filter Is Nothing Then Return ""
        Dim cFilter() As String = Filter.ToArray(GetType(String))
        Dim mStr As String = Join(cFilter, " AND ")
        Return mStr
    End Function

    Public ReadOnly Property Value As String
        Get
            Dim mStr As String = ""
            For Each mFilter As TS_Filter_Item In FilterList
                If mFilter.Active Then
                    If mStr <> "" Then mStr += " AND "
                    mStr += mFilter.Filter
                End If
            Next
            Return mStr
        End Get
    End Property



    ''' <summary>
    ''' Default property, so Filter("x") returns the entry stored under key x, or Nothing when no
    ''' such key exists.
    ''' </summary>
    Default Public ReadOnly Property Find(Key As String) As TS_Filter_Item
        Get
            If FilterList.Contains(Key) Then
                Return FilterList.Item(Key)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub SetActive(Key As String, Active As Boolean)
        Dim mFilter As TS_Filter_Item = Find(Key)
        If mFilter Is Nothing Then Exit Sub
        mFilter.Active = Active
    End Sub

    Public Function Item_Filter(Key As String) As String
        Dim mFilter As TS_Filter_Item = Find(Key)
        If mFilter Is Nothing Then Return ""
        Return mFilter.Filter
    End Function

    ''' <summary>
    ''' Appends AND_Filter to the entry's condition, or returns AND_Filter alone when the key is
    ''' missing.
    ''' </summary>
    Public Function Item_Filter(Key As String, AND_Filter As String) As String
        Dim mFilter As TS_Filter_Item = Find(Key)
        If mFilter Is Nothing Then Return AND_Filter
        Return mFilter.Filter & " AND " & AND_Filter
    End Function

    Public Function Item_Value(Key As String) As String
        Dim mFilter As TS_Filter_Item = Find(Key)
        If mFilter Is Nothing Then Return ""
        Return mFilter.Value
    End Function

    ''' <summary>
    ''' An existing key keeps its place in the list and only has its fields overwritten.
    ''' </summary>
    Public Sub Add(Key As String, FieldName As String, Value As String, Optional CompareChar As String = "=", Optional Active As Boolean = True, Optional FieldQuots As String = "")
        Dim mFilter As TS_Filter_Item = Find(Key)
        If mFilter Is Nothing Then
            mFilter = New TS_Filter_Item
            FilterList.Add(mFilter, Key)
        End If
        With mFilter
            .ComparChar = CompareChar
            .FieldName = FieldName
            .Value = Value
            .Active = Active
            .Key = Key
            .FieldQuots = FieldQuots
        End With

    End Sub


End Class

Public Class TS_Filter_Item
    Public Key As String
    Public FieldName As String
    Public Value As String
    Public ComparChar As String
    Public Active As Boolean = True
    Public FieldQuots As String = ""

    ''' <summary>
    ''' Doubles the quote character inside the value before wrapping it, so FieldName Name,
    ''' ComparChar =, FieldQuots ' and Value O'Neil give Name='O''Neil'.
    ''' </summary>
    ReadOnly Property Filter As String
        Get
            Return FieldName & ComparChar & FieldQuots & Replace(Value, FieldQuots, FieldQuots & FieldQuots) & FieldQuots
        End Get
    End Property
End Class
End Namespace
