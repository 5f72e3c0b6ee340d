Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' The caller's part of the Excel report: the form table group that the program hands to
''' Report_Excel.CreateReport. It holds the records of a table in a BindingSource and replaces
''' each [Field] in a text with the value of the current record.
''' </summary>
Public Class FormTableGroup
    Public ReadOnly Property TabGroubHandler As New TabGroupHandler

    Public Function ReplaceFieldsInText(text As String, mode As String) As String
        Dim row = CType(TabGroubHandler.Source.Binding_Source.Current, DataRowView)
        Return Regex.Replace(text, "\[([^\]]+)\]", Function(m) If(row.Row.Table.Columns.Contains(m.Groups(1).Value), CStr(row(m.Groups(1).Value)), m.Value))
    End Function
End Class

Public Class TabGroupHandler
    Public ReadOnly Property Source As New TabSource

    Public Function Tab_Source(name As String) As TabSource
        Return Source
    End Function

    ''' <summary>The program refreshes the controls bound to the table here; the test binds none.</summary>
    Public Sub CurrentChanged()
    End Sub
End Class

Public Class TabSource
    Public ReadOnly Property Binding_Source As New BindingSource
End Class
