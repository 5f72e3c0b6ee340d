''' <summary>
''' A check box that maps its checked state to configurable strings (TrueValue, FalseValue and an
''' optional TrueValue2) through a string Value property, and that can be made read-only. When Value
''' is data-bound, a click writes the matching string straight into the current item of the
''' binding's BindingSource, and reading Value takes it from there, so the record drives the
''' reported value. When unbound, Value mirrors CheckState.
''' </summary>
<ComponentModel.DefaultBindingProperty("Value")> _
Public Class TS_CheckBox
    Inherits CheckBox

    Public Sub New()
    End Sub
    Private _ReadOnly As Boolean = False
    Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            _ReadOnly = value
        End Set
    End Property
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' ReadOnly skips the base OnClick entirely, so the state does not toggle and no Click
        ' event is raised.
        If [ReadOnly] = False Then
            MyBase.OnClick(e)
            Try
                If Me.DataBindings.Count > 0 Then
                    Dim NewValue As String
                    ' This runs after MyBase.OnClick, so CheckState is already the toggled state.
                    If CheckState = System.Windows.Forms.CheckState.Checked Then NewValue = TrueValue Else NewValue = FalseValue
                    For Each dbnd As Binding In Me.DataBindings
                        If dbnd.PropertyName = "Value" Then
                            ' The binding's data source is taken to be a BindingSource. Any other
                            ' type throws here, and the Catch logs it.
                            Dim bs As BindingSource = dbnd.DataSource
                            Dim cvalue As Object = bs.Current
                            If TypeOf cvalue Is DataRowView Then
                                ' A DataRowView is written through its underlying row column. Any
                                ' other item gets the named property set by late binding.
                                cvalue.row(dbnd.BindingMemberInfo.BindingField) = NewValue
                            Else
                                CallByName(cvalue, dbnd.BindingMemberInfo.BindingField, vbSet, NewValue)
                            End If
                        End If
                    Next
                Else
                    If CheckState = System.Windows.Forms.CheckState.Checked Then
                        ' When unbound, assigning Value sets CheckState again from the chosen
                        ' string.
                        Value = TrueValue
                    Else
                        Value = FalseValue
                    End If
                End If
            Catch ex As Exception
                TraceError(ex)
            End Try
        End If
    End Sub

    Public Shadows Property Value() As String
        Get
            Try
                If Me.DataBindings.Count > 0 Then
                    Dim bctx As Object = Me.BindingContext(0)

                    For Each dbnd As Binding In Me.DataBindings
                        If dbnd.PropertyName = "Value" Then
                            Dim bs As BindingSource = dbnd.DataSource
                            Dim cvalue As Object = bs.Current
                            Dim bvalue As Object
                            If TypeOf cvalue Is DataRowView Then
                                bvalue = cvalue.Row(dbnd.BindingMemberInfo.BindingField)
                            Else
                                bvalue = CallByName(cvalue, dbnd.BindingMemberInfo.BindingField, vbGet)
                            End If
                            ' DBNull in the record reads as FalseValue. Any exception also yields
                            ' FalseValue.
                            If IsDBNull(bvalue) Then Return FalseValue
                            Return bvalue
                        End If
                    Next
                Else
                    If CheckState = System.Windows.Forms.CheckState.Checked Then
                        Return TrueValue
                    End If
                    Return FalseValue
                End If

            Catch ex As Exception
                Return FalseValue
            End Try
            Return FalseValue
        End Get
        Set(ByVal value As String)
            Try
                ' A Nothing value leaves the check state unchanged.
                If IsNothing(value) = False Then
                    ' The comparison ignores case. The literal TRUE counts as checked unless
                    ' FalseValue is itself TRUE. With the defaults 1 and 0, "1" or "true" checks
                    ' the box and anything else unchecks it.
                    If value.ToUpper = _TrueValue.ToUpper Or (value.ToUpper = "TRUE" And value.ToUpper <> _FalseValue.ToUpper) Then
                        CheckState = System.Windows.Forms.CheckState.Checked
                    ElseIf _TrueValue2 <> "" AndAlso value.ToUpper = _TrueValue2.ToUpper Then
                        CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Private _TrueValue As String = "1"
    Public Property TrueValue() As String
        Get
            Return _TrueValue
        End Get
        Set(ByVal value As String)
            _TrueValue = value
        End Set
    End Property
    Private _FalseValue As String = "0"
    Public Property FalseValue() As String
        Get
            Return _FalseValue
        End Get
        Set(ByVal value As String)
            _FalseValue = value
        End Set
    End Property
    Private _TrueValue2 As String = ""
    <ComponentModel.DefaultValue("")> _
    Public Property TrueValue2() As String
        Get
            Return _TrueValue2
        End Get
        Set(ByVal value As String)
            _TrueValue2 = value
        End Set
    End Property
End Class
