' Wraps a DateTimePicker so that a bound date field can be empty. The built-in checkbox stands for
' null, and an unchecked picker shows a blank custom format. The Value_String setter loads the
' picker from a value while DoUpdating is raised, so OnValueChanged does not write that load back.
' On user changes, OnValueChanged pushes the value into the current item of the bound
' BindingSource, either a DataRowView cell or an object property. The ReadOnly property overlays a
' docked read-only TextBox, and SetReadonlyText keeps it in step. CustomFormat keeps its own copy
' because the base format is replaced by a blank while unchecked.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection


<DefaultBindingProperty("Value_String")> _
Partial Public Class TS_DateTimePicker
    Inherits DateTimePicker
    Implements INotifyPropertyChanged
    
    ''' <summary>
    ''' Raised only from OnValueChanged, after a write into a bound object that is not a
    ''' DataRowView.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Property DisabledColor As Color = Color.LightGray

    ''' <summary>
    ''' Created the first time ReadOnly is set True and Nothing until then, so every user of it
    ''' checks for Nothing first.
    ''' </summary>
    Friend WithEvents ReadOnly_TextBox As System.Windows.Forms.TextBox
    Private _ForeColor As Color = Color.Black
    ''' <summary>
    ''' Holds either the keyword NOW or TODAY or some date or time text, which DefaultValue
    ''' interprets.
    ''' </summary>
    Private _DefaultValue_String As String = "NOW" ' DEFAULT "NOW"

    ''' <summary>
    ''' Stores the colour in its own field and forwards it to the calendar and the overlay; the
    ''' overlay's background is reset to light gray on every set.
    ''' </summary>
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _ForeColor = value
            Me.CalendarForeColor = value
            If ReadOnly_TextBox IsNot Nothing Then
                ReadOnly_TextBox.ForeColor = value
                ReadOnly_TextBox.BackColor = Color.LightGray
            End If
        End Set
    End Property

    ''' <summary>
    ''' The designer omits the value from serialized code while it equals NOW.
    ''' </summary>
    <System.ComponentModel.DefaultValue("NOW")> Public Property DefaultValue_String() As String
        Get
            Return _DefaultValue_String
        End Get
        Set(ByVal value As String)
            _DefaultValue_String = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a String, so Now and Today are converted implicitly; the keywords are matched
    ''' case-insensitively. Text such as "14:30" parses as year 1, which is below MinDate, so only
    ''' its time is joined to today's date. Any other text, including non-dates, is returned
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property DefaultValue As String
        Get
            If _DefaultValue_String.ToUpper = "NOW" Then
                ' Use Time
                Return Now
            ElseIf _DefaultValue_String.ToUpper = "TODAY" Then
                ' Use 0:00
                Return Today
            Else
                If IsDate(DefaultValue_String) Then
                    If CDate(DefaultValue_String) < Me.MinDate Then
                        Return Today.ToShortDateString & " " & DateAndTime.TimeValue(DefaultValue_String)
                    Else
                        Return DefaultValue_String
                    End If
                Else
                    Return DefaultValue_String
                End If
            End If

        End Get
    End Property

    Private _ReadOnly As Boolean = False
    ''' <summary>
    ''' On True the overlay is built once, docked to fill so it covers the picker, and the control
    ''' leaves the tab order; on False the overlay is only hidden and kept for reuse.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value
            If Value = True Then


                If ReadOnly_TextBox Is Nothing Then
                    ReadOnly_TextBox = New TextBox()
                    ReadOnly_TextBox.Dock = DockStyle.Fill
                    ReadOnly_TextBox.BorderStyle = BorderStyle.FixedSingle
                    ReadOnly_TextBox.TextAlign = HorizontalAlignment.Left
                    ReadOnly_TextBox.Margin = New Padding(0)
                    ReadOnly_TextBox.Multiline = False
                    ReadOnly_TextBox.ReadOnly = True
                    ReadOnly_TextBox.Font = Me.Font
                    Controls.Add(ReadOnly_TextBox)
                End If
                ReadOnly_TextBox.Visible = True
                ReadOnly_TextBox.ReadOnly = True
                ' Refreshes the overlay, since the value may have changed while it was hidden.
                SetReadonlyText()
                Me.TabStop = False
            Else
                ' Normal
                If ReadOnly_TextBox IsNot Nothing Then
                    ReadOnly_TextBox.Visible = False
                End If
                Me.TabStop = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set by the Value_String setter so that programmatic loads are not written back to the data
    ''' source.
    ''' </summary>
    Private DoUpdating As Boolean = False
    Protected Overrides Sub OnValueChanged(ByVal eventargs As System.EventArgs)
        ' Also skips MyBase.OnValueChanged, so ValueChanged handlers do not fire during a
        ' Value_String load.
        If DoUpdating Then Exit Sub
        Try
            If Not _ReadOnly Then
                ' Bindingsource
                If Me.DataBindings.Count > 0 Then
                    For Each b As Binding In Me.DataBindings
                        ' Only the binding on Value_String is handled; its DataSource is cast to
                        ' BindingSource.
                        If b.PropertyName = "Value_String" Then
                            Dim BS As BindingSource = b.DataSource
                            Dim RowView As Object = BS.Current
                            If RowView IsNot Nothing Then
                                If TypeOf RowView Is DataRowView Then
                                    If RowView IsNot Nothing Then
                                        Dim Val As Object = RowView.Row(b.BindingMemberInfo.BindingField)
                                        ' A DBNull cell while the box is checked means the user
                                        ' has just ticked an empty field, so a value has to be
                                        ' supplied.
                                        If IsDBNull(Val) And Checked = True Then
                                            If RowView.Row.HasVersion(DataRowVersion.Original) Then
                                                ' A detached or added row has no Original version, so reading
                                                ' it would throw. That case takes the default in the
                                                ' Else branch instead.
                                                If Not IsDBNull(RowView.Row(b.BindingMemberInfo.BindingField, DataRowVersion.Original)) Then
                                                    RowView.Row(b.BindingMemberInfo.BindingField) = RowView.Row(b.BindingMemberInfo.BindingField, DataRowVersion.Original)  ' Restore it, because Checkbox only disables
                                                Else
                                                    ' The setter loads the default under the guard, then
                                                    ' the resulting Value is stored in the cell.
                                                    Me.Value_String = Me.DefaultValue
                                                    RowView.Row(b.BindingMemberInfo.BindingField) = Value
                                                End If
                                            Else
                                                ' Without an Original version, the picker takes the
                                                ' default date and the cell receives the default
                                                ' text.
                                                Me.Value = CDate(Me.DefaultValue)
                                                RowView.Row(b.BindingMemberInfo.BindingField) = Me.DefaultValue
                                            End If
                                        Else
                                            RowView.Row(b.BindingMemberInfo.BindingField) = Value
                                        End If
                                        ' Runs after the writes above, so an unchecked box always
                                        ' leaves DBNull in the cell.
                                        If Me.Checked = False Then
                                            RowView.Row(b.BindingMemberInfo.BindingField) = DBNull.Value
                                        End If

                                    Else
                                    End If
                                Else
                                    ' Objekt übergeben
                                    If String.IsNullOrEmpty(Value_String) Then
                                        ' Value_String is empty or Nothing while unchecked; a
                                        ' Nullable(Of DateTime) property is cleared to Nothing,
                                        ' while any other type receives the value late-bound
                                        ' through CallByName.
                                        Dim Prop As PropertyInfo = RowView.GetType.GetProperty(b.BindingMemberInfo.BindingField)
                                        If Prop.GetGetMethod.ReturnType.ToString = "System.Nullable`1[System.DateTime]" Then
                                            Prop.SetValue(RowView, Nothing, Nothing)
                                        Else
                                            CallByName(RowView, b.BindingMemberInfo.BindingField.ToString, CallType.Set, Value_String)
                                        End If

                                    Else
                                        CallByName(RowView, b.BindingMemberInfo.BindingField.ToString, CallType.Set, Value_String)
                                    End If
                                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Value_String"))
                                End If
                            Else
                            End If
                        End If
                    Next

                Else
                End If
               

                ' Runs for unbound pickers as well. A single-space custom format makes an
                ' unchecked picker look blank, and checking it restores the stored format.
                If Me.Checked = True Then
                    Me.Format = DateTimePickerFormat.Custom
                    MyBase.CustomFormat = _CustomFormat
                Else
                    Me.Format = DateTimePickerFormat.Custom
                    MyBase.CustomFormat = " "
                End If
            Else
                ' Read Only - Nicht an DB übergeben Value_String

            End If
        Catch ex As Exception
            ' Errors are handed to TraceError and not rethrown, so the base event is still raised
            ' below.
            TraceError(ex)
        End Try

        MyBase.OnValueChanged(eventargs)
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(pevent)
    End Sub
    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        MyBase.OnMouseClick(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
    End Sub
    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' Gets/Sets the Controls Value
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Value_String As Object
        Get


            ' When a Value_String binding exists, the result is read from the bound current item
            ' rather than only from the picker. A DataRowView gives the cell, or "" for DBNull or
            ' an unchecked box. An object gives Value when checked, otherwise Nothing for a
            ' Nullable(Of DateTime) property and "" for other types.
            Try
                If Me.DataBindings.Count > 0 Then
                    For Each bind As Binding In Me.DataBindings
                        If bind.PropertyName = "Value_String" Then
                            Dim BindSource As BindingSource = bind.DataSource
                            Dim Obj As Object = BindSource.Current
                            If Obj IsNot Nothing Then
                                If TypeOf Obj Is DataRowView Then
                                    Dim Val As Object = Obj.Row(bind.BindingMemberInfo.BindingField)
                                    If IsDBNull(Val) Then
                                        Return "" ' Can not Parse Datenull to a Date
                                    Else
                                        If Checked = True Then
                                            Return Val
                                        Else
                                            Return ""
                                        End If
                                    End If
                                Else
                                    If Checked = True Then
                                        Return Value
                                    Else
                                        Dim Prop As PropertyInfo = Obj.GetType.GetProperty(bind.BindingMemberInfo.BindingField)
                                        If Prop.GetGetMethod.ReturnType.ToString = "System.Nullable`1[System.DateTime]" Then
                                            Return Nothing
                                        Else
                                            Return ""
                                        End If
                                    End If

                                End If
                            Else
                            End If
                        End If
                    Next
                    ' Reached when no binding targets Value_String or the current item is Nothing.
                    Return ""
                Else
                    ' When unbound, a checked picker gives the text in the stored format, and an
                    ' unchecked one gives DBNull.
                    If Checked = True Then
                        Return Strings.Format(Value, CustomFormat)
                    Else
                        Return DBNull.Value
                    End If
                End If
            Catch ex As Exception
                ' Any failure while reading the binding falls back to the picker's own Value as
                ' text.
                Return Value.ToString
            End Try
        End Get
        Set(ByVal value As Object)
            DoUpdating = True
            Try
                ' Nothing, DBNull, "" and any other non-date give an unchecked, blank-looking
                ' picker; Value is reset to Now so that ticking the box later shows a usable date.
                If Not IsDate(value) Then
                    Me.Value = Now
                    Me.Format = DateTimePickerFormat.Custom
                    MyBase.CustomFormat = " "
                    Me.Checked = False
                Else
                    Me.Format = DateTimePickerFormat.Custom
                    MyBase.CustomFormat = _CustomFormat
                    Me.Checked = True
                    ' Time-only input such as "14:30" converts to year 1, below MinDate, so it is
                    ' combined with today's date before being assigned.
                    If CDate(value).Year = 1 Then
                        Me.Value = CDate(Today & " " & TimeValue(CStr(value)))
                    Else
                        Me.Value = CDate(value)
                    End If
                End If
                ' Exceptions here are swallowed, and the guard is cleared after the Try so it
                ' cannot stay raised.
                SetReadonlyText()
            Catch ex As Exception

            End Try
            DoUpdating = False
        End Set
    End Property
    ''' <summary>
    ''' An unchecked picker shows empty text. A checked picker shows the stored format with "
    ''' 00:00:00" removed, so a midnight value formatted as dd.MM.yyyy HH:mm:ss shows only its date
    ''' part; a match at position 0 is left in place.
    ''' </summary>
    Private Sub SetReadonlyText()
        If ReadOnly_TextBox IsNot Nothing Then
            If Checked = True Then
                ReadOnly_TextBox.Text = Strings.Format(Value, CustomFormat)
                If ReadOnly_TextBox.Text.IndexOf("00:00:00") > 0 Then
                    ReadOnly_TextBox.Text = ReadOnly_TextBox.Text.Replace(" 00:00:00", "")
                End If
            Else
                ReadOnly_TextBox.Text = ""
            End If
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        ' The checkbox is the control's null toggle, so it is always shown.
        ShowCheckBox = True
        Me.Format = DateTimePickerFormat.Custom
        Me.Value = Now
    End Sub


    ''' <summary>
    ''' Kept apart from the base property because MyBase.CustomFormat holds a single space while
    ''' unchecked. This Overloads property hides the base one, so reading CustomFormat returns this
    ''' stored format and not the blank.
    ''' </summary>
    Private _CustomFormat As String = "dd.MM.yyyy HH:mm:ss"
    Public Overloads Property CustomFormat As String
        Get
            Return _CustomFormat
        End Get
        Set(value As String)
            _CustomFormat = value
            MyBase.CustomFormat = value
        End Set
    End Property

    
End Class
