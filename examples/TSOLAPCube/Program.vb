' Example caller of 003_TSOLAPCube: hands the cube a DataTable of calls and one saved layout
' (agents as rows, days as columns, calls summed, agent "Bob" filtered out) and opens it in its
' own window with the save buttons. Right-click the grid to move fields or hide values; "Save"
' stores the layout back into CubeLayouts, and the SQL filter of each saved filter is printed.
Imports TS_OLAPCube

Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Dim calls As New DataTable("Calls")
        calls.Columns.Add("Agent", GetType(String))
        calls.Columns.Add("Day", GetType(String))
        calls.Columns.Add("Calls", GetType(Integer))
        For Each r In {({"Alice", "Mo", 3}), ({"Alice", "Di", 4}), ({"Bob", "Mo", 5}), ({"Carl", "Di", 2}), ({"Carl", "Mi", 6})}
            calls.Rows.Add(r)
        Next

        Dim layout As New TS_OLAPCubeLayout With {.Name = "Anrufe je Agent und Tag",
            .Layout = "<DataCube><Field Area=""Y"" Expression=""Agent"" /><Field Area=""X"" Expression=""Day"" /><Field Area=""Fact"" Expression=""Calls"" /></DataCube>"}
        layout.OlapFilters.Add(New TS_OlapCubeFilter With {.FieldExpression = "Agent", .FieldType = enTS_OlapCubeFieldType.YDimension,
            .FilterType = enTS_OlapCubeFilterType.ByValue, .ExcludedValues = SyteTra.bin_Serializer.SerializeHashTableToString(New Hashtable From {{"Bob", "Bob"}})})

        Dim cube As New TS_OLAPCubeControl
        cube.CubeLayouts.Add(layout.Name, layout)
        AddHandler cube.LayoutAdded, Sub(l) Console.WriteLine("Neues Layout: " & l.LayoutTitle)
        cube.OpenForm(calls, True)
        Dim frm = cube.FindForm()
        AddHandler frm.FormClosing, Sub()
                                        For Each f In layout.OlapFilters
                                            Console.WriteLine("SQL-Filter: " & f.GetSQLFilterExpression())
                                        Next
                                    End Sub
        Application.Run(frm)
    End Sub
End Module
