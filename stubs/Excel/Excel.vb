' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), called members only. The
' workbooks are .xlsx files read and written with ClosedXML: defined names, ranges in A1 form
' ("A:A", "5:9", "=Sheet!$B$2"), Find in a range, copy and paste of rows through the
' application's own clipboard, copying a sheet into a new workbook, page breaks and SaveAs.
Imports System.Text.RegularExpressions
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlSearchDirection
        xlNext = 1
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public Property DisplayAlerts As Boolean = True
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public Property ActiveSheet As Object
        Friend Clipboard As Range
        Friend Selection As Range

        Public Sub Quit()
            For Each book In Workbooks.ToList()
                book.Close(False)
            Next
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Inherits List(Of Workbook)
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        ''' <summary>
        ''' UpdateLinks and ReadOnly are ignored here, while Excel honours both when it opens the
        ''' workbook.
        ''' </summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            Return New Workbook(app, New XLWorkbook(Filename))
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Friend ReadOnly Book As XLWorkbook

        Friend Sub New(app As Application, book As XLWorkbook)
            Me.App = app
            Me.Book = book
            app.Workbooks.Add(Me)
            app.ActiveSheet = Worksheets(1)
        End Sub

        Default Public ReadOnly Property Worksheets(Index As Object) As Object
            Get
                ' Index goes through CInt, so a sheet name throws here, while Excel's Worksheets
                ' also accepts a sheet name.
                Return New Worksheet(Me, Book.Worksheet(CInt(Index)))
            End Get
        End Property

        Public ReadOnly Property Names As IEnumerable(Of Name)
            Get
                Return Book.DefinedNames.Concat(Book.Worksheets.SelectMany(Function(s) s.DefinedNames)).Select(Function(n) New Name With {.Name = n.Name, .RefersTo = "=" & n.RefersTo}).ToList()
            End Get
        End Property

        ''' <summary>
        ''' SaveChanges is ignored and nothing is saved here, while Excel saves the workbook first
        ''' when SaveChanges is True.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            App.Workbooks.Remove(Me)
            Book.Dispose()
        End Sub
    End Class

    Public Class Name
        Public Property Name As String
        Public Property RefersTo As String
    End Class

    Public Class Worksheet
        Public ReadOnly Property Parent As Workbook
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(parent As Workbook, sheet As IXLWorksheet)
            Me.Parent = parent
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public ReadOnly Property HPageBreaks As New HPageBreaks(Me)

        ''' <summary>A whole column or whole rows reach as far as the sheet is used.</summary>
        Public Function Range(Cell1 As Object) As Range
            Dim ref = CStr(Cell1).TrimStart("="c)
            If ref.Contains("!") Then ref = ref.Substring(ref.LastIndexOf("!") + 1)
            ref = ref.Replace("$", "")
            Dim lastRow = If(Sheet.LastRowUsed()?.RowNumber(), 1)
            Dim lastColumn = If(Sheet.LastColumnUsed()?.ColumnNumber(), 1)
            Dim m = Regex.Match(ref, "^([A-Z]+):([A-Z]+)$", RegexOptions.IgnoreCase)
            If m.Success Then Return New Range(Me, Sheet.Range(m.Groups(1).Value & "1:" & m.Groups(2).Value & lastRow))
            m = Regex.Match(ref, "^(\d+):(\d+)$")
            If m.Success Then Return New Range(Me, Sheet.Range(CInt(m.Groups(1).Value), 1, CInt(m.Groups(2).Value), lastColumn))
            Return New Range(Me, Sheet.Range(ref))
        End Function

        Public Function Rows(Index As Object) As Range
            Return Range(Index)
        End Function

        ''' <summary>Copies the sheet into a new workbook, which becomes the active one.</summary>
        Public Sub Copy()
            Dim book As New XLWorkbook()
            Sheet.CopyTo(book, Sheet.Name)
            Dim copy As New Workbook(Parent.App, book)
        End Sub

        ''' <summary>Pastes the clipboard at Destination, or at the selection without one.</summary>
        Public Sub Paste(Optional Destination As Object = Nothing)
            Dim target = CType(If(Destination, Parent.App.Selection), Range)
            Parent.App.Clipboard.Cells.CopyTo(target.Cells.FirstCell())
        End Sub

        Public Sub SaveAs(Filename As String)
            If Parent.App.DisplayAlerts AndAlso IO.File.Exists(Filename) AndAlso
               Global.System.Windows.Forms.MessageBox.Show("Die Datei '" & Filename & "' ist bereits vorhanden. Möchten Sie sie ersetzen?", "Microsoft Excel", Global.System.Windows.Forms.MessageBoxButtons.YesNo) <> Global.System.Windows.Forms.DialogResult.Yes Then
                Throw New Global.System.Runtime.InteropServices.COMException("Die SaveAs-Methode des Worksheet-Objekts ist fehlgeschlagen.")
            End If
            Parent.Book.SaveAs(Filename)
        End Sub
    End Class

    Public Class HPageBreaks
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ''' <summary>The break goes above the row of Before.</summary>
        Public Sub Add(Before As Object)
            sheet.Sheet.PageSetup.AddHorizontalPageBreak(CType(Before, Range).Row - 1)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly sheet As Worksheet
        Friend ReadOnly Cells As IXLRange

        Friend Sub New(sheet As Worksheet, cells As IXLRange)
            Me.sheet = sheet
            Me.Cells = cells
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return Cells.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public WriteOnly Property Value As Object
            Set(value As Object)
                ' Only the first cell gets the value, and always as text, while Excel fills every
                ' cell of the range and keeps numbers as numbers.
                Cells.FirstCell().Value = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        ''' <summary>The first cell whose text holds What, row by row; Nothing when none does.</summary>
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing, Optional SearchDirection As XlSearchDirection = XlSearchDirection.xlNext, Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing) As Range
            Dim comparison = If(MatchCase IsNot Nothing AndAlso CBool(MatchCase), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim cells = Me.Cells.CellsUsed().ToList()
            ' LookAt and After are ignored here: any cell that contains What matches, and the
            ' search starts at the range's first cell. Excel can require a whole-cell match and,
            ' without After, starts after the upper-left cell.
            Dim found = cells.FirstOrDefault(Function(c) c.Value.ToString().IndexOf(CStr(What), comparison) >= 0)
            Return If(found Is Nothing, Nothing, New Range(sheet, found.AsRange()))
        End Function

        Public Sub Copy()
            sheet.Parent.App.Clipboard = Me
        End Sub

        Public Sub [Select]()
            sheet.Parent.App.Selection = Me
        End Sub
    End Class
End Namespace
