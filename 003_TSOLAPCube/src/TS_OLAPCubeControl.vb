' Wraps an OLAP data cube and its grid in a user control that keeps named layouts in the
' CubeLayouts dictionary, and it can either show itself in its own form or be embedded elsewhere.
' A layout holds two things: the cube's saved state as a UTF-8 string, and a list of
' TS_OlapCubeFilter records built from the filters that are active. Choosing an entry in
' cboLayouts loads that string, reapplies the stored filters and recalculates the grid. Saving
' either overwrites the selected layout or adds a new one through frmNewCubeLayout, which raises
' LayoutAdded. Fill CubeLayouts before calling OpenForm or CreateControl, because both build the
' combo from it.
Imports SyteTra
Imports PerpetuumSoft
Imports PerpetuumSoft.Framework
Imports PerpetuumSoft.Framework.Expressions
Imports PerpetuumSoft.Olap
Imports PerpetuumSoft.Olap.Data
Imports PerpetuumSoft.Olap.Export
Imports PerpetuumSoft.Olap.Windows.Forms


Public Class TS_OLAPCubeControl

    Private _CubeName As String = ""
    Public Event LayoutAdded(ByVal NewLayout As TS_OLAPCubeLayout)
    ''' <summary>
    ''' ButtonClicked and ToolStripItem_Clicked are both raised from the generate drop-down, in that
    ''' order, after DoGenerateContactHandlers and DoGenerateContactHandlersLayout have been set.
    ''' </summary>
    Public Event ButtonClicked(ByVal ItemText As String)
    Public Event ToolStripItem_Clicked(ByVal Item As System.Windows.Forms.ToolStripItem)
    Private WithEvents _frmSaveAs As frmNewCubeLayout
    ''' <summary>
    ''' Host form created by OpenForm. While it is set, OpenForm only shows it again. Its FormClosed
    ''' handler disposes this control and sets the field back to Nothing.
    ''' </summary>
    Private WithEvents _frm As Form


    ''' <summary>
    ''' Any exception from the cube on read returns Nothing. An exception on write leaves the cube
    ''' with no data source instead of a partial one.
    ''' </summary>
    Public Property CubeData As Object
        Get
            Try
                Return DataCube1.DataSource
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(value As Object)
            Try
                DataCube1.DataSource = value
            Catch ex As Exception
                DataCube1.DataSource = Nothing
            End Try
        End Set
    End Property

    Private _CubeLayouts As New Dictionary(Of String, TS_OLAPCubeLayout)
    ''' <summary>
    ''' The setter swaps in a different dictionary, but cboLayouts keeps showing the old keys until
    ''' cboLayouts_LoadLayouts runs again, for example from OpenForm, CreateControl or one of the
    ''' save buttons.
    ''' </summary>
    Public Property CubeLayouts As Dictionary(Of String, TS_OLAPCubeLayout)
        Get
            Return _CubeLayouts
        End Get
        Set(value As Dictionary(Of String, TS_OLAPCubeLayout))
            _CubeLayouts = value
        End Set
    End Property

    Private _Show_CboGenerateContactHandlers As Boolean = False
    ''' <summary>
    ''' _dropDown_ItemClicked takes the text of whichever item is clicked in this drop-down as the
    ''' source model.
    ''' </summary>
    Public WithEvents GenerateContactHandlersdropDown As ToolStripDropDown = New ToolStripDropDown
    Private _DoGenerateContactHandlers As String = ""
    Private _DoGenerateContactHandlersLayout As TS_OLAPCubeLayout

    Public Property Show_cboGenerateContactHandlers As Boolean
        Get
            Return _Show_CboGenerateContactHandlers
        End Get
        Set(value As Boolean)
            ' Showing the button also attaches the shared drop-down and makes it open to the left.
            ' Hiding it first detaches the drop-down, but only when it is this one.
            If value = True Then
                With cboGenerateContactHandler
                    .Visible = value
                    .DropDown = GenerateContactHandlersdropDown
                    .DropDownDirection = ToolStripDropDownDirection.Left
                End With
            Else
                With cboGenerateContactHandler
                    ' Detaches only an attached drop-down (Mono's DropDown setter cannot take Nothing).
                    If .DropDown Is GenerateContactHandlersdropDown Then .DropDown = Nothing
                    .Visible = value
                End With
            End If
            _Show_CboGenerateContactHandlers = value
        End Set
    End Property

    Public Property DoGenerateContactHandlers As String
        Get
            Return _DoGenerateContactHandlers
        End Get
        Set(value As String)
            _DoGenerateContactHandlers = value
        End Set
    End Property

    Public Property DoGenerateContactHandlersLayout As TS_OLAPCubeLayout
        Get
            Return _DoGenerateContactHandlersLayout
        End Get
        Set(value As TS_OLAPCubeLayout)
            _DoGenerateContactHandlersLayout = value
        End Set
    End Property

    ''' <summary>
    ''' Serialises the whole cube state into memory and returns it as a UTF-8 string. LoadCubeLayout
    ''' reverses this, so the text can be kept in TS_OLAPCubeLayout.Layout and restored later.
    ''' </summary>
    Private Function SaveCubeLayout() As String
        Using streamingStream As New System.IO.MemoryStream
            DataCube1.Save(streamingStream, CType(3, PerpetuumSoft.Olap.DataCubeSettings.UpdateMode))
            ' Save leaves the stream positioned at its end, so without this rewind the reader
            ' would return an empty string.
            streamingStream.Position = 0
            Return New System.IO.StreamReader(streamingStream, New System.Text.UTF8Encoding).ReadToEnd
        End Using
    End Function

    Private Sub LoadCubeLayout(CubeLayout As String)
        ' Axes and fields are emptied before Load, so the cube starts from an empty state rather
        ' than from the layout shown before.
        ClearCubeLayout()
        Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CubeLayout)
        Using streamingStream As New System.IO.MemoryStream(byteArray)
            DataCube1.Load(streamingStream)
        End Using
    End Sub

    Private Sub ClearCubeLayout()
        If Not DataCube1 Is Nothing Then
            With DataCube1
                .XDimensions.Clear()
                .YDimensions.Clear()
                .Facts.Clear()
                .InactiveFields.Clear()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Collects every field with an active value or condition filter, across X dimensions, Y
    ''' dimensions, facts and inactive fields in that order. One counter runs across all four loops,
    ''' so names stay unique within a call. For example, two filtered X fields and one filtered fact
    ''' give Filter_1, Filter_2 and Filter_3. Only value filters carry the values from
    ''' GetIncludedValues. Filters of any other type are skipped.
    ''' </summary>
    Private Function GetOlapFilters() As List(Of TS_OlapCubeFilter)
        Dim retVal As New List(Of TS_OlapCubeFilter)
        Dim i As Integer = 0
        For Each f As Field In DataCubeGrid1.Source.XDimensions
            If Not f.Filter Is Nothing Then
                If f.Filter.IsActive Then
                    If TypeOf (f.Filter) Is FilterByValue Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                                         f,
                                                         enTS_OlapCubeFieldType.XDimension,
                                                         GetIncludedValues(f)))
                    End If
                    If TypeOf (f.Filter) Is FilterByCondition Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                         f,
                                         enTS_OlapCubeFieldType.XDimension))
                    End If
                End If
            End If
        Next
        For Each f As Field In DataCubeGrid1.Source.YDimensions
            If Not f.Filter Is Nothing Then
                If f.Filter.IsActive Then
                    If TypeOf (f.Filter) Is FilterByValue Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                                         f,
                                                         enTS_OlapCubeFieldType.YDimension,
                                                         GetIncludedValues(f)))
                    End If
                    If TypeOf (f.Filter) Is FilterByCondition Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                         f,
                                         enTS_OlapCubeFieldType.YDimension))
                    End If
                End If
            End If
        Next
        For Each f As Field In DataCubeGrid1.Source.Facts
            If Not f.Filter Is Nothing Then
                If f.Filter.IsActive Then
                    If TypeOf (f.Filter) Is FilterByValue Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                                         f,
                                                         enTS_OlapCubeFieldType.Fact,
                                                         GetIncludedValues(f)))
                    End If
                    If TypeOf (f.Filter) Is FilterByCondition Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                         f,
                                         enTS_OlapCubeFieldType.Fact))
                    End If
                End If
            End If
        Next
        For Each f As Field In DataCubeGrid1.Source.InactiveFields
            If Not f.Filter Is Nothing Then
                If f.Filter.IsActive Then
                    If TypeOf (f.Filter) Is FilterByValue Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                                         f,
                                                         enTS_OlapCubeFieldType.InActive,
                                                         GetIncludedValues(f)))
                    End If
                    If TypeOf (f.Filter) Is FilterByCondition Then
                        i += 1
                        retVal.Add(New TS_OlapCubeFilter("Filter_" & i.ToString,
                                         f,
                                         enTS_OlapCubeFieldType.InActive))
                    End If
                End If

            End If
        Next
        Return retVal
    End Function

    Private Sub ClearFilters()
        ' An empty combo text means no layout is selected, so every axis is emptied. Otherwise the
        ' saved layout string is reloaded without calling LoadFiltersToCube, so its stored
        ' OlapFilters are not reapplied.
        Select Case cboLayouts.Text
            Case ""
                'reset alle
                ClearCubeLayout()
            Case Else
                LoadCubeLayout(CubeLayouts(cboLayouts.Text).Layout)
        End Select
        DataCubeGrid1.Recalculate()


    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' The control starts with the generate button hidden and its drop-down detached. A host
        ' must set this to True to offer it.
        Show_cboGenerateContactHandlers = False
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Docks the control straight into a new 600 by 800 form. A second call while that form exists
    ''' only brings it back with Show, and ShowSaveButtons and the layout list are left unchanged.
    ''' </summary>
    Public Sub OpenForm(Optional ShowSaveButtons As Boolean = False)
        If Not _frm Is Nothing Then
            _frm.Show()
            Return
        End If
        ShowBtn_Save = ShowSaveButtons
        ShowBtn_SaveAsNew = ShowSaveButtons

        cboLayouts_LoadLayouts()
        _frm = New Form
        _frm.Controls.Add(Me)
        Me.Dock = DockStyle.Fill
        _frm.Text = "OLAP Cube "
        _frm.Size = New System.Drawing.Size(600, 800)
        _frm.AutoScroll = True
        Dim fss = New FormSettingSaver(_frm, "OLAPCUBE")
        _frm.Icon = My.Resources.whatsnext
        _frm.Show()
    End Sub
    ''' <summary>
    ''' Same as the other overload, but it also assigns the data source first and places the control
    ''' inside an auto-scrolling panel.
    ''' </summary>
    Public Sub OpenForm(myCubeData As Object, Optional ShowSaveButtons As Boolean = False)
        If Not _frm Is Nothing Then
            _frm.Show()
            Return
        End If
        Dim PNL As New Panel()
        PNL.AutoScroll = True
        ShowBtn_Save = ShowSaveButtons
        ShowBtn_SaveAsNew = ShowSaveButtons

        CubeData = myCubeData
        cboLayouts_LoadLayouts()
        _frm = New Form
        _frm.Controls.Add(PNL)
        PNL.Controls.Add(Me)
        PNL.Dock = DockStyle.Fill
        Me.Dock = DockStyle.Fill
        ' The title uses the data source's ToString, so this overload expects a non-null source.
        _frm.Text = "OLAP Cube " & CubeData.ToString
        _frm.Size = New System.Drawing.Size(600, 800)
        _frm.AutoScroll = True
        Dim fss = New FormSettingSaver(_frm, "OLAPCUBE")
        _frm.Icon = My.Resources.whatsnext
        _frm.Show()
    End Sub

    ''' <summary>
    ''' Closing the form also triggers _frm_FormClosed, which disposes this control and clears _frm,
    ''' before the explicit Dispose here runs.
    ''' </summary>
    Public Sub CloseForm()
        If Not _frm Is Nothing Then
            _frm.Close()
        End If
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Prepares the control for embedding by a caller, with no form of its own. The caller adds the
    ''' returned control, which is this instance, to its own container.
    ''' </summary>
    Public Function CreateControl(myCubeData As Object,
                                  Optional ShowSaveButtons As Boolean = False) As System.Windows.Forms.Control
        ShowBtn_Save = ShowSaveButtons
        ShowBtn_SaveAsNew = ShowSaveButtons
        CubeData = myCubeData
        cboLayouts_LoadLayouts()
        Return Me
    End Function

    Public Property ShowOLAP_Toolbar As Boolean
        Get
            Return DataCubeGrid1.ShowToolBar
        End Get
        Set(value As Boolean)
            DataCubeGrid1.ShowToolBar = value
        End Set
    End Property

    Public Property ShowBtn_Save As Boolean
        Get
            Return btnSave.Visible
        End Get
        Set(value As Boolean)
            btnSave.Visible = value
        End Set
    End Property
    Public Property ShowBtn_SaveAsNew As Boolean
        Get
            Return btnSaveNew.Visible
        End Get
        Set(value As Boolean)
            btnSaveNew.Visible = value
        End Set
    End Property

    Public Property ShowBtn_Wizard As Boolean
        Get
            Return DataCubeGrid1.ShowWizard
        End Get
        Set(value As Boolean)
            DataCubeGrid1.ShowWizard = value
        End Set
    End Property
    Private _ShowExport As Boolean = True

    ''' <summary>
    ''' One flag drives the Excel, HTML and PDF export buttons together. The getter returns the
    ''' stored flag, not the grid's current settings.
    ''' </summary>
    Public Property ShowExport As Boolean
        Get
            Return _ShowExport
        End Get
        Set(value As Boolean)
            _ShowExport = value
            DataCubeGrid1.ShowExportToExcel = value
            DataCubeGrid1.ShowExportToHtml = value
            DataCubeGrid1.ShowExportToPdf = value
        End Set
    End Property

    Private _ShowPrint As Boolean = True

    ''' <summary>
    ''' One flag drives print, print preview and print settings together, in the same way as
    ''' ShowExport.
    ''' </summary>
    Public Property ShowPrint As Boolean
        Get
            Return _ShowPrint
        End Get
        Set(value As Boolean)
            _ShowPrint = value
            DataCubeGrid1.ShowPrint = value
            DataCubeGrid1.ShowPrintPreview = value
            DataCubeGrid1.ShowPrintSettings = value
        End Set
    End Property


    Public Property ShowDlg_Open As Boolean
        Get
            Return DataCubeGrid1.ShowOpen
        End Get
        Set(value As Boolean)
            DataCubeGrid1.ShowOpen = value
        End Set
    End Property

    Public Property ShowDlg_Save As Boolean
        Get
            Return DataCubeGrid1.ShowSave
        End Get
        Set(value As Boolean)
            DataCubeGrid1.ShowSave = value
        End Set
    End Property

    '-------------------------------CboLayouts

    Private WithEvents _cbo As ComboBox

    ''' <summary>
    ''' Rebuilds the combo from CubeLayouts in dictionary key order. Templates get the red down
    ''' arrow and all other layouts the green up arrow. Hooking _cbo to the inner ComboBox lets
    ''' _cbo_DrawItem paint the rows.
    ''' </summary>
    Private Sub cboLayouts_LoadLayouts()
        With cboLayouts
            _cbo = .ComboBox
            .Items.Clear()
            .ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            .ComboBox.AutoSize = True
            ' Each row is as tall as the 16-pixel arrow icon that _cbo_DrawItem draws at its left
            ' edge.
            .ComboBox.ItemHeight = My.Resources.TS_Pfeil_Up_Green_16.Height
            .ComboBox.DrawMode = DrawMode.OwnerDrawVariable
        End With
        For Each lname As String In CubeLayouts.Keys
            Dim LayoutItem As New ToolStripMenuItem
            With LayoutItem
                .Text = lname
                If CubeLayouts(lname).IsTemplate Then
                    .Image = My.Resources.TS_Pfeil_Down_BrightRed_16
                Else
                    .Image = My.Resources.TS_Pfeil_Up_Green_16
                End If
            End With
            Try
                If Not cboLayouts.Items.Contains(LayoutItem) Then cboLayouts.Items.Add(LayoutItem)
            Catch ex As Exception

            End Try

        Next
        If cboLayouts.Items.Count > 0 Then
            ' Clearing the items reset the selection, so choosing the first entry raises
            ' SelectedIndexChanged and loads that layout into the cube. A rebuild therefore also
            ' replaces what is currently shown.
            cboLayouts.SelectedIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' The order matters: the layout string is loaded first, then the filters are matched by
    ''' expression against the fields it created, and only then is the grid recalculated. Any
    ''' failure, such as a key missing from CubeLayouts, is logged and the grid is left as it is.
    ''' </summary>
    Private Sub cboLayouts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLayouts.SelectedIndexChanged
        Try

            Dim LayoutName As String = cboLayouts.Text
            LoadCubeLayout(CubeLayouts(LayoutName).Layout)
            LoadFiltersToCube(LayoutName)
            DataCubeGrid1.Recalculate()

        Catch ex As Exception
            Logging.TraceError("Fehler bei Comboboxauswahl CubeLayout.", ex)
        End Try
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ' With nothing selected, Save behaves like Save As New.
        If cboLayouts.Text.ToString = "" AndAlso cboLayouts.Text = "" Then
            btnSaveNew_Click(sender, e)
        Else
            ' A layout flagged IsReadyOnly is never overwritten. Otherwise both the layout string
            ' and the filter list are replaced with the current state.
            If Not CubeLayouts(cboLayouts.Text).IsReadyOnly Then
                CubeLayouts(cboLayouts.Text).Layout = SaveCubeLayout()
                CubeLayouts(cboLayouts.Text).OlapFilters = GetOlapFilters()
            Else
                MsgBox("Abbruch: dieses CubeLayout ist schreibgeschützt!", MsgBoxStyle.OkOnly, "Abbruch: Schreibschutz")
            End If

        End If
        ' Runs whether or not anything was saved, so the first layout is selected and loaded again
        ' afterwards.
        cboLayouts_LoadLayouts()
    End Sub
    Private Sub LoadFiltersToCube(Layout As String)
        ' A layout with no stored filters returns at once.
        If Not CubeLayouts(Layout).OlapFilters.Count > 0 Then
            Exit Sub
        Else
            For Each f As TS_OlapCubeFilter In CubeLayouts(Layout).OlapFilters

                Dim NewFilter As IFilter = Nothing
                If f.FilterType = enTS_OlapCubeFilterType.ByCondition Then
                    NewFilter = New FilterByCondition(f.Expression)
                Else
                    If f.FilterType = enTS_OlapCubeFilterType.ByValue Then
                        NewFilter = New FilterByValue
                        ' The excluded values are stored as a serialised string and are rebuilt
                        ' into a Hashtable here, one entry at a time.
                        Dim myHash As Hashtable = bin_Serializer.DeserializeHashTableFromString(f.ExcludedValues)
                        For Each key In myHash.Keys
                            CType(NewFilter, FilterByValue).ExcludedValues.Add(key, myHash(key))
                        Next
                    End If
                End If
                ' The filter is placed on every field in the list named by FieldType whose
                ' expression equals the stored one. If FilterType is neither ByCondition nor
                ' ByValue, NewFilter stays Nothing and those fields lose their filter.
                If f.FieldType = enTS_OlapCubeFieldType.XDimension Then
                    For Each field As Field In DataCube1.XDimensions
                        If field.Expression = f.FieldExpression Then
                            field.Filter = NewFilter
                        End If
                    Next
                End If
                If f.FieldType = enTS_OlapCubeFieldType.YDimension Then
                    For Each field As Field In DataCube1.YDimensions
                        If field.Expression = f.FieldExpression Then
                            field.Filter = NewFilter
                        End If
                    Next
                End If
                If f.FieldType = enTS_OlapCubeFieldType.Fact Then
                    For Each field As Field In DataCube1.Facts
                        If field.Expression = f.FieldExpression Then
                            field.Filter = NewFilter
                        End If
                    Next
                End If
                If f.FieldType = enTS_OlapCubeFieldType.InActive Then
                    For Each field As Field In DataCube1.InactiveFields
                        If field.Expression = f.FieldExpression Then
                            field.Filter = NewFilter
                        End If
                    Next
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' The layout and filters are captured before the dialog opens. The dialog then edits the same
    ''' object through its binding source, for example to set LayoutTitle.
    ''' </summary>
    Private Sub btnSaveNew_Click(sender As Object, e As EventArgs) Handles btnSaveNew.Click
        _frmSaveAs = New frmNewCubeLayout
        Dim newCubeLayout As New TS_OLAPCubeLayout
        newCubeLayout.Layout = SaveCubeLayout()
        newCubeLayout.OlapFilters = GetOlapFilters()
        _frmSaveAs.CubeLayoutBindingSource.DataSource = newCubeLayout
        If _frmSaveAs.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The layout is stored under the title entered in the dialog. Dictionary.Add throws if
            ' that title is already a key. Cancelling the dialog discards the snapshot.
            CubeLayouts.Add(newCubeLayout.LayoutTitle, newCubeLayout)
            RaiseEvent LayoutAdded(newCubeLayout)
        End If


        cboLayouts_LoadLayouts()
    End Sub

    Private Sub btn_ClearFilters_Click(sender As Object, e As EventArgs) Handles btn_ClearFilters.Click
        ClearFilters()
    End Sub

    '#####################################################################
    Private Sub _cbo_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles _cbo.DrawItem
        ' Paints each owner-drawn row with its icon at the left and its text in blue starting 32
        ' pixels in. Index -1 means there is no item to draw, and any drawing exception, such as
        ' an item with no image, leaves the row blank.
        Dim myFont As Drawing.Font = cboLayouts.Font
        If e.Index <> -1 Then
            Dim tsMenuItem As ToolStripMenuItem = Nothing
            Try
                tsMenuItem = cboLayouts.Items(e.Index)
                e.Graphics.DrawImage(tsMenuItem.Image, e.Bounds.Left, e.Bounds.Top)
                e.Graphics.DrawString(tsMenuItem.Text, myFont, Brushes.Blue, New Point(32, e.Bounds.Y))
            Catch ex As Exception

            End Try

        End If
    End Sub


    ''' <summary>
    ''' The clicked item's text is used as the source model. A snapshot of the current layout and
    ''' filters is stored in the public properties before either event is raised, so handlers can
    ''' read them.
    ''' </summary>
    Private Sub _dropDown_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles GenerateContactHandlersdropDown.ItemClicked
        Dim SourceModel As String = e.ClickedItem.Text
        DoGenerateContactHandlers = SourceModel
        Dim newCubeLayout As New TS_OLAPCubeLayout
        With newCubeLayout
            .Name = "AdvConHandlerLayout " & SourceModel
            .Layout = SaveCubeLayout()
            .LayoutDescription = "New CubeLayout from GenerateContactHandlers, Sourcemodel is '" & SourceModel & "'."
            .OlapFilters = GetOlapFilters()
        End With
        DoGenerateContactHandlersLayout = newCubeLayout
        RaiseEvent ButtonClicked(SourceModel)
        RaiseEvent ToolStripItem_Clicked(e.ClickedItem)
    End Sub

    ''' <summary>
    ''' Returns each distinct value of the field across all source rows that its active value filter
    ''' does not exclude, with the value used as both key and item. For example, row values A, B, A,
    ''' C with B excluded give {A: A, C: C}.
    ''' </summary>
    Private Function GetIncludedValues(field As PerpetuumSoft.Olap.Field) As Hashtable
        ' With no data source there are no rows to scan, so Nothing is returned and the filter
        ' record gets no values.
        If DataCube1.DataSource Is Nothing Then Return Nothing
        ' Assigning to DataCube1 also moves its WithEvents handler, DataCube1_DataCubeChanged,
        ' onto the grid's source cube.
        DataCube1 = DataCubeGrid1.Source

        'Method to get included values in a field matrix / A field is included in a filter, if the original expression equals the filterexpression
        ' returns a hashtable populated from list of field values; all validated but excluded values are absent in this hashtable
        'e.g.<input expression::si_grid_id.text> output: hashtable {<value_Id1,value_1>,<...>}; value_id = index or code of a field value like a contact_id;value = posterity of value_id like a contact_name
        Dim expr As New Data.OlapExpressionSite()

        Dim dataSource As Object = DataCube1.DataSource

        ' When joint fields are defined, rows are read through a SourceWrapper over the source, so
        ' expressions can also reach the joined fields.
        If DataCube1.JointFields IsNot Nothing Then
            ' Определяем источник в соотвествии со спецификацией, т.к. IEnumerable - исходный и возвратный тип, то используем
            ' промежуточный подстановочный источник и выполняем цикл трансляции (можно обобщить обход)
            Dim view As Data.SourceWrapper = New Data.SourceWrapper(dataSource, DataCube1.JointFields)

            'Внутренний View мультисвязи для расчетов
            dataSource = view
        End If

        ' Обходим через перечислимый интерфейс
        Dim enumerable As IEnumerable = Data.ClientOlapEngine.GetEnumerable(dataSource)
        ' Once IsFiltered throws, this flag stops the filter test. The row that caused the
        ' exception is still added, and no later row passes the test that follows, so no more
        ' values are added after it.
        Dim skipValueFilter As Boolean = False
        Dim hshInclVal As New Hashtable
        hshInclVal.Clear()
        If Not enumerable Is Nothing Then
            ' An exception for one row, such as a value of Nothing, which a Hashtable cannot take as
            ' a key, skips only that row, and the scan goes on with the next one.
            For Each row As Object In enumerable
                Try

                    'Запись для расчетов
                    expr.Record = row

                    ' Values already added are skipped before the filter is tested, so each value
                    ' is tested once. A value that was excluded is tested again each time it
                    ' reappears.
                    Dim value As Object = Data.ClientOlapEngine.CalculateValue(field.ExpressionObject, expr)
                    '''' für jedes Element
                    If hshInclVal.Contains(value) Then Continue For

                    Dim _do As Boolean = False
                    'Запись значения
                    expr.Value = value

                    If Not field.Filter Is Nothing And skipValueFilter = False And field.Filter.IsActive AndAlso TypeOf field.Filter Is FilterByValue Then
                        '''' diesen Filter implementieren, um Wert zu testen , ob Bedingung IsFiltered(wert,expression)= falls er excludet wird, dann dim _do as boolean=true  
                        Try
                            _do = field.Filter.IsFiltered(value, expr)
                        Catch ex As Exception
                            skipValueFilter = True
                        End Try

                        If _do = False Then
                            ' IsFiltered returning False means the filter keeps the value, so it
                            ' counts as included.
                            hshInclVal.Add(value, value)
                        End If

                    End If

                Catch
                End Try
            Next

        End If
        Return hshInclVal
    End Function

    ''' <summary>
    ''' Closing the host form disposes this control along with it, and clearing _frm keeps OpenForm
    ''' from calling Show on a form that has been closed.
    ''' </summary>
    Private Sub _frm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _frm.FormClosed
        Dispose()
        _frm = Nothing
    End Sub

    ''' <summary>
    ''' The grid's minimum scroll width is the sum of the widths of all Y dimensions and facts, and
    ''' the height stays 0. For example, Y fields of 100 and 80 plus a 120 fact give a minimum width
    ''' of 300.
    ''' </summary>
    Private Sub SetScrollMargins()
        Dim intWidth As Integer = 0, intheight As Integer = 0
        'Set X Margin
        For Each fld As Field In DataCube1.YDimensions
            intWidth += fld.Width
        Next
        For Each fld As Field In DataCube1.Facts
            intWidth += fld.Width
        Next

        DataCubeGrid1.AutoScrollMinSize = New Size(intWidth, intheight)
    End Sub

    ''' <summary>
    ''' The scroll margins are recalculated every time the cube reports a change, so they follow
    ''' added, removed or resized fields.
    ''' </summary>
    Private Sub DataCube1_DataCubeChanged(sender As Object, e As EventArgs) Handles DataCube1.DataCubeChanged
        Call SetScrollMargins()
    End Sub


End Class
