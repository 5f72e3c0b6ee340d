''' <summary>
''' A user control for choosing a date through named presets or a fixed date. InitSelector runs on
''' Load, fills Types with ten DateSelector presets whose arguments depend on TheDateIs, and binds a
''' copy of that list to Type_ComboBox. Choosing a preset shows its sub-value list if it has one,
''' enables the date picker only for direct dates, and copies the preset's date into the picker. The
''' SelectingType flag keeps the other handlers from writing back during that update. Value returns
''' the selected preset or selects the one matching a given preset's Type and Difference.
''' </summary>
Public Class TS_DateSelector

#Region "Variablen"
    Public Types As New List(Of DateSelector)
#End Region

#Region "Funktions"
    Public Sub InitSelector()
        Types.Clear()
        ' Both branches build the same ten presets. Only the last argument of the week entries (1
        ' or 7) and the month entries (1 or 2) differs, and the time picker starts at midnight or
        ' at 23:59:59.
        If (_DateIs = DateIsType.StartDate) Then

            Types.Add(New DateSelector("Fix", Today))
            Types.Add(New DateSelector("Heute", 0, False))
            Types.Add(New DateSelector("Gestern", 1, False))
            Types.Add(New DateSelector("Vorgestern", 2, False))

            Types.Add(New DateSelector(DateSelector.Types.Week, "Diese Woche", 0, False, 1))
            Types.Add(New DateSelector(DateSelector.Types.Week, "Letzte Woche", 1, False, 1))
            Types.Add(New DateSelector(DateSelector.Types.Week, "Vorletzte Woche", 2, False, 1))

            Types.Add(New DateSelector(DateSelector.Types.Month, "Dieses Monat", 0, False, 1))
            Types.Add(New DateSelector(DateSelector.Types.Month, "Letztes Monat", 1, False, 1))
            Types.Add(New DateSelector(DateSelector.Types.Month, "Vorletztes Monat", 2, False, 1))

            ' The date text and time suffix are parsed back using the current culture's date
            ' format.
            Me.Time_DateTimePicker.Value = CDate(CStr(DateAndTime.Today) & " 00:00:00")
        Else
            Types.Add(New DateSelector("Fix", Today))
            Types.Add(New DateSelector("Heute", 0, False))
            Types.Add(New DateSelector("Gestern", 1, False))
            Types.Add(New DateSelector("Vorgestern", 2, False))

            Types.Add(New DateSelector(DateSelector.Types.Week, "Diese Woche", 0, False, 7))
            Types.Add(New DateSelector(DateSelector.Types.Week, "Letzte Woche", 1, False, 7))
            Types.Add(New DateSelector(DateSelector.Types.Week, "Vorletzte Woche", 2, False, 7))

            Types.Add(New DateSelector(DateSelector.Types.Month, "Dieses Monat", 0, False, 2))
            Types.Add(New DateSelector(DateSelector.Types.Month, "Letztes Monat", 1, False, 2))
            Types.Add(New DateSelector(DateSelector.Types.Month, "Vorletztes Monat", 2, False, 2))


            Me.Time_DateTimePicker.Value = CDate(CStr(DateAndTime.Today) & " 23:59:59")
        End If
        ' The new list holds the same DateSelector objects as Types, so an item found in Types can
        ' be assigned to SelectedItem directly.
        Me.Type_ComboBox.DataSource = New List(Of DateSelector)(Types)
        Me.Type_ComboBox.DisplayMember = "Name"
        Me.Type_ComboBox.ValueMember = "Value"

    End Sub


#End Region

#Region "Windows"
    Private Sub TS_DateSelector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitSelector()
    End Sub
    Public Enum DateIsType
        StartDate
        EndDate
    End Enum
    Private _DateIs As DateIsType = DateIsType.StartDate

    Private _TimeSelectionVisible As Boolean

    Private SelectingType As Boolean
    Private Sub Type_ComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Type_ComboBox.SelectedValueChanged
        ' While this is set, the change events raised by the programmatic updates below are
        ' ignored by the sub-value and date picker handlers.
        SelectingType = True
        Dim A As DateSelector = CType(Type_ComboBox.SelectedItem, DateSelector)
        If (Not (A.SubTypes Is Nothing)) Then
            Me.SubValue_ComboBox.Visible = True
            Me.SubValue_ComboBox.ValueMember = "Key"
            Me.SubValue_ComboBox.DisplayMember = "Value"
            Me.SubValue_ComboBox.DataSource = A.SubTypes
            ' Restores the sub-value stored on the preset, so switching back to it shows the
            ' earlier choice.
            Me.SubValue_ComboBox.SelectedValue = A.SelectedSubValue
        Else
            Me.SubValue_ComboBox.DataSource = Nothing
            Me.SubValue_ComboBox.Visible = False

        End If

        If (A.DirectDate) Then
            Me.Date_DateTimePicker.Enabled = True
        Else
            Me.Date_DateTimePicker.Enabled = False
        End If

        Me.Date_DateTimePicker.Value = A.Value
        SelectingType = False
    End Sub
    Private Sub SubValue_ComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubValue_ComboBox.SelectedValueChanged
        If (SelectingType) Then

        Else
            Dim A As DateSelector = CType(Type_ComboBox.SelectedItem, DateSelector)
            If (Not (A.SubTypes Is Nothing)) Then
                ' The chosen key is stored on the preset before its Value is read, so the picker
                ' shows the date for that sub-value.
                A.SelectedSubValue = CStr(SubValue_ComboBox.SelectedValue)
            End If
            Me.Date_DateTimePicker.Value = A.Value
        End If
    End Sub

    Public Property Value() As DateSelector
        Get
            Return Me.Type_ComboBox.SelectedItem

        End Get
        Set(ByVal value As DateSelector)
            ' Selects the first preset whose Type and Difference both match, then applies the
            ' given sub-value. With no match the selection is left unchanged, and value must not
            ' be Nothing.
            For Each B As DateSelector In Types
                Console.WriteLine(B.GetType().ToString())
                If (B.Type = value.Type) Then
                    If (B.Difference = value.Difference) Then
                        Me.Type_ComboBox.SelectedItem = B
                        Me.SubValue_ComboBox.SelectedValue = value.SelectedSubValue
                        Exit For
                    End If
                End If
            Next
        End Set


    End Property

    Private Sub Date_DateTimePicker_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Date_DateTimePicker.DropDown


    End Sub

    Private Sub Date_DateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Date_DateTimePicker.ValueChanged
        If (SelectingType) Then

        Else
            ' Only a visible picker writes the user's date back into the selected preset.
            If (Me.Date_DateTimePicker.Visible) Then
                Dim A As DateSelector = CType(Type_ComboBox.SelectedItem, DateSelector)
                A.Value = Me.Date_DateTimePicker.Value
            End If
        End If
    End Sub

    Public Property TheDateIs As DateIsType
        Get
            Return _DateIs
        End Get
        Set(ByVal value As DateIsType)
            ' Takes effect only at the next InitSelector, which runs on Load.
            _DateIs = value
        End Set
    End Property

    Public Property TimeSelectionVisible As Boolean
        Get
            Return _TimeSelectionVisible
        End Get
        Set(ByVal value As Boolean)
            _TimeSelectionVisible = value

            Me.Time_DateTimePicker.Visible = value

        End Set
    End Property

#End Region


End Class
