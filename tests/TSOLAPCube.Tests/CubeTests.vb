Imports TS_OLAPCube
Imports PerpetuumSoft.Olap.Windows.Forms

''' <summary>
''' Builds TS_OLAPCubeControl instances directly, without a form, and inspects the DataCubeGrid
''' inside them.
''' </summary>
Public Class CubeTests

    Private Shared Function Calls() As DataTable
        ' Five rows whose per-agent totals are 7, 6 and 2, for a grand total of 15; one agent
        ' appears twice on the same day, so those two rows must be summed.
        Dim t As New DataTable("Calls")
        t.Columns.Add("Agent", GetType(String))
        t.Columns.Add("Day", GetType(String))
        t.Columns.Add("Calls", GetType(Integer))
        t.Rows.Add("Alice", "Mo", 3)
        t.Rows.Add("Alice", "Di", 4)
        t.Rows.Add("Bob", "Mo", 5)
        t.Rows.Add("Bob", "Mo", 1)
        t.Rows.Add("Carl", "Di", 2)
        Return t
    End Function

    ''' <summary>A caller's layout: agents as rows, days as columns, calls summed.</summary>
    Private Shared Function Layout(Optional xml As String = "<DataCube><Field Area=""Y"" Expression=""Agent"" /><Field Area=""X"" Expression=""Day"" /><Field Area=""Fact"" Expression=""Calls"" /></DataCube>") As TS_OLAPCubeLayout
        ' The name "Agents" matches the key under which every test adds the layout to CubeLayouts.
        Return New TS_OLAPCubeLayout With {.Name = "Agents", .Layout = xml}
    End Function

    Private Shared Function Grid(ctl As TS_OLAPCubeControl) As DataCubeGrid
        ' Single throws unless exactly one grid is inside the control, so a change in the
        ' control's layout fails the tests here.
        Return ctl.Controls.OfType(Of DataCubeGrid)().Single()
    End Function

    Private Shared Sub ClickToolbar(ctl As TS_OLAPCubeControl, name As String)
        ' Toolbar items are looked up by their Name, not by their text.
        ctl.Controls.OfType(Of ToolStrip)().Single().Items(name).PerformClick()
    End Sub

    <Fact>
    Public Sub Cube_over_a_DataTable_is_pivoted_by_the_layouts_row_and_column_fields()
        Dim ctl As New TS_OLAPCubeControl
        ctl.CubeLayouts.Add("Agents", Layout())
        ctl.CreateControl(Calls())

        Dim r = Grid(ctl).Result
        Assert.Equal({"Alice", "Bob", "Carl"}, r.Rows.Select(Function(k) k(0).ToString()).ToArray())
        ' Columns come out sorted, so "Di" is first even though "Mo" comes first in the data.
        Assert.Equal({"Di", "Mo"}, r.Columns.Select(Function(k) k(0).ToString()).ToArray())
        Assert.Equal(6.0, r.GetValue(1, 1))       ' Bob, Mo: 5 + 1
        Assert.Equal(0.0, r.GetValue(2, 1))       ' Carl, Mo
        ' Index (-1, -1) is the grand total: 3 + 4 + 5 + 1 + 2 = 15.
        Assert.Equal(15.0, r.GetValue(-1, -1))
    End Sub

    <Fact>
    Public Sub Filters_of_a_layout_narrow_the_cube_and_are_saved_with_their_SQL_expression()
        Dim lay = Layout()
        ' Excluded values are stored as a serialized Hashtable that maps each value to itself.
        Dim excluded As New Hashtable From {{"Bob", "Bob"}}
        lay.OlapFilters.Add(New TS_OlapCubeFilter With {.FieldExpression = "Agent", .FieldType = enTS_OlapCubeFieldType.YDimension,
                            .FilterType = enTS_OlapCubeFilterType.ByValue, .ExcludedValues = SyteTra.bin_Serializer.SerializeHashTableToString(excluded)})
        lay.OlapFilters.Add(New TS_OlapCubeFilter With {.FieldExpression = "Calls", .FieldType = enTS_OlapCubeFieldType.Fact,
                            .FilterType = enTS_OlapCubeFilterType.ByCondition, .Expression = "Calls > 2"})
        Dim ctl As New TS_OLAPCubeControl
        ctl.CubeLayouts.Add("Agents", lay)
        ctl.CreateControl(Calls(), True)

        Dim r = Grid(ctl).Result
        Assert.Equal({"Alice"}, r.Rows.Select(Function(k) k(0).ToString()).ToArray())
        ' The value filter drops one agent and "Calls > 2" drops the agent whose only row holds 2,
        ' which leaves 3 + 4 = 7.
        Assert.Equal(7.0, r.GetValue(-1, -1))

        ' Save captures the grid's filters again (value filter with its included values, condition filter)
        ClickToolbar(ctl, "btnSave")
        Dim saved = ctl.CubeLayouts("Agents").OlapFilters
        Assert.Equal(2, saved.Count)
        ' Auto gives the excluded form, NOT IN, with a trailing space.
        Assert.Equal("Agent NOT IN ('Bob') ", saved(0).GetSQLFilterExpression(enTS_FilterByValType.Auto))
        ' The included list holds the two remaining agent values in either order; the one hidden
        ' only by the condition filter is still listed.
        Assert.Matches("^Agent IN \('(Alice|Carl)','(Alice|Carl)'\) $", saved(0).GetSQLFilterExpression(enTS_FilterByValType.Included))
        Assert.Equal(enTS_OlapCubeFilterType.ByCondition, saved(1).FilterType)
        Assert.Equal("Calls > 2", saved(1).GetSQLFilterExpression())

        ' Clearing the filters after the save shows the unfiltered totals again
        ClickToolbar(ctl, "btn_ClearFilters")
        ' With both filters cleared, the total goes back to 15.
        Assert.Equal(15.0, Grid(ctl).Result.GetValue(-1, -1))
    End Sub

    ''' <summary>
    ''' The class is public so the cube can read its properties when given a list of objects instead
    ''' of a DataTable.
    ''' </summary>
    Public Class CallRow
        Public Property Agent As String
        Public Property Calls As Integer
    End Class

    <Fact>
    Public Sub Saved_value_filter_keeps_the_values_of_rows_after_a_row_without_a_value()
        ' The second row has no agent value.
        Dim rows As New List(Of CallRow) From {New CallRow With {.Agent = "Alice", .Calls = 3}, New CallRow With {.Agent = Nothing, .Calls = 1},
                                               New CallRow With {.Agent = "Bob", .Calls = 5}, New CallRow With {.Agent = "Carl", .Calls = 2}}
        Dim lay = Layout("<DataCube><Field Area=""Y"" Expression=""Agent"" /><Field Area=""Fact"" Expression=""Calls"" /></DataCube>")
        lay.OlapFilters.Add(New TS_OlapCubeFilter With {.FieldExpression = "Agent", .FieldType = enTS_OlapCubeFieldType.YDimension, .FilterType = enTS_OlapCubeFilterType.ByValue,
                            .ExcludedValues = SyteTra.bin_Serializer.SerializeHashTableToString(New Hashtable From {{"Bob", "Bob"}})})
        Dim ctl As New TS_OLAPCubeControl
        ctl.CubeLayouts.Add("Agents", lay)
        ctl.CreateControl(rows, True)

        ClickToolbar(ctl, "btnSave")
        ' The row without a value does not cut off the values after it: both remaining named
        ' agents are still listed.
        Assert.Matches("^Agent IN \('(Alice|Carl)','(Alice|Carl)'\) $", ctl.CubeLayouts("Agents").OlapFilters(0).GetSQLFilterExpression(enTS_FilterByValType.Included))
    End Sub

    <Fact>
    Public Sub Value_filter_with_an_empty_value_list_gives_a_valid_SQL_expression()
        Dim none = SyteTra.bin_Serializer.SerializeHashTableToString(New Hashtable)
        ' Both value lists are empty serialized Hashtables.
        Dim f As New TS_OlapCubeFilter With {.FieldExpression = "Agent", .FilterType = enTS_OlapCubeFilterType.ByValue, .ExcludedValues = none, .IncludedValues = none}
        Assert.Equal("1=1 ", f.GetSQLFilterExpression())                                ' nothing excluded: every row
        Assert.Equal("1=0 ", f.GetSQLFilterExpression(enTS_FilterByValType.Included))    ' nothing included: no row
    End Sub

    <Fact>
    Public Sub Layout_changed_in_the_grid_is_saved_and_loads_in_another_cube()
        Dim ctl As New TS_OLAPCubeControl
        ctl.CubeLayouts.Add("Agents", Layout("<DataCube><Field Area=""Y"" Expression=""Agent"" /><Field Area=""Fact"" Expression=""Calls"" /></DataCube>"))
        ctl.CreateControl(Calls(), True)
        ' With no X field, the result has a single column.
        Assert.Single(Grid(ctl).Result.Columns)

        ' the user puts Day on the columns and saves
        Dim cube = Grid(ctl).Source
        Dim day = cube.InactiveFields.First(Function(f) f.Expression = "Day")
        cube.InactiveFields.Remove(day)
        ' Moving Day from the inactive fields to the X dimensions does what dragging it onto the
        ' columns in the grid would.
        cube.XDimensions.Add(day)
        ' Saving writes the changed layout back into the "Agents" entry of CubeLayouts.
        ClickToolbar(ctl, "btnSave")

        Dim other As New TS_OLAPCubeControl
        other.CubeLayouts.Add("Agents", ctl.CubeLayouts("Agents"))
        other.CreateControl(Calls())
        Dim r = Grid(other).Result
        Assert.Equal({"Di", "Mo"}, r.Columns.Select(Function(k) k(0).ToString()).ToArray())
        ' Row 0 and column 0 are the first sorted keys, the first agent and "Di", whose single row
        ' holds 4.
        Assert.Equal(4.0, r.GetValue(0, 0))       ' Alice, Di
    End Sub
End Class
