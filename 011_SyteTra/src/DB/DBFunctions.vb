' Extends ADO.NET tables and rows, and gathers helpers that move values between DataRows and other
' objects. DBDataTable makes every row a DBDataRow and maintains that row's Valid flag.
' SetAllUnValid clears the flag before a refill, and OnRowChanged sets it again on each row the
' refill overwrites. DBRowHandler wraps one DataRow and its parent DBTableHandler, converts values
' through its default property, and passes Delete and Update to the parent. DBFunctions holds
' shared converters: Get_SetRowValue shapes a value for a column's type, both SetRowValue
' overloads store that result, and the ReadRowValue overloads copy a column into a variable or
' property, supplying type defaults for DBNull.
Imports System.Reflection
Imports SyteTra.Log

Namespace DB
Public Class DBDataTable
    Inherits DataTable

    Public Filling As Boolean
    ''' <summary>
    ''' DataTable calls this whenever it creates a row, so every row of this table is a DBDataRow and
    ''' carries a Valid flag.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return New DBDataRow(builder)
    End Function

    ''' <summary>
    ''' Only ChangeCurrentAndOriginal marks a row valid again. DataTable raises this action when a
    ''' load or fill replaces both the current and original values of an existing row, so rows the
    ''' refill did not touch keep the False set by SetAllUnValid.
    ''' </summary>
    Protected Overrides Sub OnRowChanged(ByVal e As System.Data.DataRowChangeEventArgs)
        If e.Action = DataRowAction.ChangeCurrentAndOriginal Then
            If TypeOf (e.Row) Is DBDataRow Then
                CType(e.Row, DBDataRow).Valid = True
            End If
        End If
        ' The base call raises the RowChanged event; without it, subscribers of this table would
        ' never be notified.
        MyBase.OnRowChanged(e)
    End Sub
    Protected Overrides Sub OnColumnChanging(ByVal e As DataColumnChangeEventArgs)
        MyBase.OnColumnChanging(e)
    End Sub

    ''' <summary>
    ''' Call this before a refill. Afterwards Valid stays False only on rows the refill did not
    ''' overwrite. Rows that are not DBDataRow are skipped.
    ''' </summary>
    Public Sub SetAllUnValid()
        For Each r As DataRow In Rows
            If TypeOf (r) Is DBDataRow Then
                CType(r, DBDataRow).Valid = False
            End If
        Next
    End Sub
End Class


Public Class DBDataRow
    Inherits DataRow
    ''' <summary>
    ''' Starts True, so rows created by Add or by a fill count as valid until SetAllUnValid clears
    ''' them; only overwritten existing rows need OnRowChanged to set it back.
    ''' </summary>
    Public Valid As Boolean = True
    Public Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
    End Sub

End Class

''' <summary>
''' Wraps one DataRow together with the DBTableHandler that owns it. Callers read and write fields
''' by name through the default property, as in handler("Name"), and hand deletes and saves to
''' Parent. Dispose only drops the references held here.
''' </summary>
Public Class DBRowHandler
    Implements IDisposable

    Public Row_Key As String
    Public Parent As DBTableHandler
    Public Row As DataRow
    Public Valid As Short
    Public Image As Drawing.Image

    Private disposedValue As Boolean = False        ' To detect redundant calls


    ''' <summary>
    ''' Reading never throws. A missing row, a DBNull value or any exception yields an empty string,
    ''' and an unknown column yields a fixed German "not available" text, so a non-empty result does
    ''' not prove that the column exists.
    ''' </summary>
    Default Public Property Col(ByVal Key As String) As Object
        Get


            If Not Row Is Nothing Then
                Try
                    If Row.Table.Columns.Contains(Key) Then
                        Dim Val = Row(Key)
                        If IsDBNull(Val) Then
                            Return ""
                        Else
                            Return Row(Key)
                        End If
                    Else
                        Return "Nicht verfügbar!"

                    End If
                Catch ex As Exception
                    ' Parent may be unset for a row used on its own, so the table name then comes
                    ' from the row's own table.
                    If Me.Parent IsNot Nothing Then
                        Logging.TraceError("Fehler in ROW " & Key & " Tabelle " & Parent.TableName & " ", ex)
                    Else
                        Logging.TraceError("Fehler in ROW " & Key & " Tabelle " & Row.Table.TableName & " ", ex)
                    End If

                End Try
            End If
            Return ""
        End Get
        Set(value As Object)

            ' Writes are skipped without any message when Row is Nothing or the column is unknown;
            ' only exceptions are logged.
            If Not Row Is Nothing Then
                Try
                    If Row.Table.Columns.Contains(Key) Then
                        Dim dbCol = Row.Table.Columns(Key)
                        Dim Datatype = dbCol.DataType.Name
                        ' The column's .NET type name selects the conversion; unlisted types such
                        ' as Boolean or Decimal take the value unchanged.
                        Select Case Datatype
                            Case "Int16", "Int32", "Double", "Single"
                                If Not value Is Nothing AndAlso value.GetType.Equals(GetType(String)) Then
                                    ' Empty text cannot become a number. A primary-key column
                                    ' receives 0 because key columns may not hold null, and any
                                    ' other numeric column receives DBNull.
                                    If value = "" Then
                                        Dim IsPrimaryKey As Boolean = False
                                        For Each col As DataColumn In Row.Table.PrimaryKey
                                            If col Is dbCol Then
                                                Row(Key) = 0
                                                IsPrimaryKey = True
                                                Exit For
                                            End If

                                        Next
                                        If Not IsPrimaryKey Then
                                            Row.Item(Key) = DBNull.Value
                                        End If
                                    Else
                                        ' Val reads only the leading number, so "12abc" stores 12,
                                        ' "abc" stores 0 and "3,5" stores 3, because the comma
                                        ' ends the number.
                                        Row(Key) = Val(value)
                                    End If
                                Else
                                    Row(Key) = value
                                End If
                            Case "String"
                                Dim m As Integer = Row.Table.Columns(Key).MaxLength
                                If Not value Is Nothing Then
                                    ' MaxLength is -1 when the column has no limit, so truncation
                                    ' applies only to positive lengths. With MaxLength 5, "Hallo
                                    ' Welt" is logged and stored as "Hallo".
                                    If m > 0 Then
                                        If value.ToString.Length > m Then
                                            Logging.TraceWarning("In der Tabelle <" & Row.Table.TableName & "> wird er Wert <" & value & "> des Feldes [" & Key & "] auf die definierten " & m & " stellen gekürzt.", Nothing, TraceMessage.DisplayTypes.Log_Only)
                                            Row(Key) = Left(value, m)
                                        Else
                                            Row(Key) = value

                                        End If
                                    Else
                                        Row(Key) = value
                                    End If
                                Else
                                    Row.Item(Key) = DBNull.Value
                                End If
                            Case "DateTime"
                                If value Is Nothing Then
                                    Row.Item(Key) = DBNull.Value
                                Else
                                    ' Text that does not parse as a date becomes DBNull instead of
                                    ' raising an error; a valid value is handed over in its text
                                    ' form for the DateTime column to convert.
                                    If IsDate(value) Then
                                        Row(Key) = value.ToString
                                    Else
                                        Row.Item(Key) = DBNull.Value
                                    End If
                                End If
                            Case Else
                                Row(Key) = value
                        End Select

                    End If
                Catch ex As Exception
                    Logging.TraceError("Fehler beim setzen des Feldes " & Key & " auf " & value & " ", ex)
                End Try


            End If
        End Set
    End Property

    ''' <summary>
    ''' A row in the Detached state was never added to a table, so there is nothing for Parent to
    ''' delete.
    ''' </summary>
    Public Sub Delete()

        If Not Row Is Nothing Then
            If Row.RowState <> DataRowState.Detached Then
                Parent.Delete(Row)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Attached rows go to Parent.Update as a DataRow, while a detached row passes the whole
    ''' handler to Parent.Adding. Errors from either call are logged and not rethrown, so the caller
    ''' receives no failure signal.
    ''' </summary>
    Public Overridable Sub Update()
        If Not Row Is Nothing Then
            Try
                If Row.RowState <> DataRowState.Detached Then
                    Parent.Update(Row)
                Else
                    Parent.Adding(Me)
                End If
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try

        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' After the first call the references stay cleared and later calls do nothing; with
        ' disposing False the fields are left as they are.
        If Not Me.disposedValue Then
            If disposing Then
                Row = Nothing
                Parent = Nothing
                Image = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Stateless shared helpers that convert values between rows, objects and SQL identifier text.
''' </summary>
Public Class DBFunctions

    ''' <summary>
    ''' Returns the value a column of this type should hold without writing it, so both SetRowValue
    ''' overloads share one set of rules. Nothing comes back only for a missing column, which is
    ''' warned here, or for a Nothing value in a column whose type is not listed.
    ''' </summary>
    Public Shared Function Get_SetRowValue(ByVal Table As DataTable, ByVal Key As String, ByVal Value As Object) As Object
        If Table.Columns.Contains(Key) Then
            Dim Datatype = Table.Columns(Key).DataType.Name
            Select Case Datatype
                Case "Int16", "Int32", "Double", "Single"
                    If Value Is Nothing Then
                        Return DBNull.Value
                    Else
                        ' Unlike the DBRowHandler setter, empty text becomes DBNull even for
                        ' primary-key columns, and non-text values also pass through Val, so a
                        ' boxed 7 becomes the Double 7.
                        If Value.GetType.Equals(GetType(String)) Then
                            If Value = "" Then
                                Return DBNull.Value
                            Else
                                Return Val(Value)

                            End If
                        Else
                            Return Val(Value)
                        End If
                    End If
                Case "String"
                    If Value Is Nothing Then
                        ' A String column receives an empty string, not DBNull, when no value is
                        ' given.
                        Return ""
                    Else
                        Dim m As Integer = Table.Columns(Key).MaxLength
                        If m > 0 Then
                            If Value.ToString.Length > m Then
                                Logging.TraceWarning("In der Tabelle <" & Table.TableName & "> wird er Wert <" & Value & "> des Feldes [" & Key & "] auf die definierten " & m & " stellen gekürzt.", Nothing, TraceMessage.DisplayTypes.Log_Only)
                                Return Left(Value, m)
                            Else
                                Return Value
                            End If
                        Else
                            Return Value
                        End If
                    End If
                Case "DateTime"
                    If Value Is Nothing Then
                        Return DBNull.Value
                    Else
                        If IsDate(Value) Then
                            ' The literal is midnight of the default date, which is the value of
                            ' an unset Date. A Date variable that was never assigned therefore
                            ' stores DBNull rather than that date.
                            If Value = #12:00:00 AM# Then
                                Return DBNull.Value
                            Else
                                Return Value
                            End If
                        Else
                            Return DBNull.Value
                        End If
                    End If

                Case Else
                    Return Value
            End Select
        Else
            Logging.TraceWarning("ERROR Setting Field: " & Key & " = " & Value & " " & "Column does not exists")
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Writes the value prepared by Get_SetRowValue and trims text; every failure is logged and
    ''' never rethrown.
    ''' </summary>
    Public Shared Sub SetRowValue(ByVal Row As DataRow, ByVal Key As String, ByVal Value As Object)
        Try
            If Not Row Is Nothing Then
                Value = Get_SetRowValue(Row.Table, Key, Value)
                If Not Value Is Nothing Then
                    If Value Is DBNull.Value Then
                        Row(Key) = Value
                    Else
                        If Value.ToString = "" Then
                            ' Type names are lowercased before matching, so a Double column turns
                            ' empty text into DBNull, while other matched-empty columns receive
                            ' the trimmed empty text.
                            Select Case Row.Table.Columns(Key).DataType.Name.ToLower
                                Case "double", "integer"

                                    Row(Key) = DBNull.Value

                                Case Else
                                    Row(Key) = Trim(Value)
                            End Select

                        Else
                            ' Trim converts the value into trimmed text before storing, so " abc "
                            ' stores "abc" and a number is stored through its text form.
                            Row(Key) = Trim(Value)

                        End If

                    End If

                Else
                    ' A Nothing result for an existing column means an unset value in a column
                    ' type that Get_SetRowValue passes through; the missing-column case was
                    ' already warned there.
                    If Row.Table.Columns.Contains(Key) Then
                        Logging.TraceError("Fehler beim setzen des Feldes " & Key & " auf " & Value & vbCrLf & " Feld nicht vorhanden!", Nothing)
                    End If

                End If
            Else
                Logging.WriteLine("Fehler beim setzen des Feldes " & Key & " auf " & Value & " Zeile nicht vorhanden")
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one public instance property of SourceObject, found by name regardless of case, into
    ''' the column, using the same conversion rules as the other overload.
    ''' </summary>
    Public Shared Sub SetRowValue(ByVal Row As DataRow, ByVal ColumnName As String, ByRef SourceObject As Object, ByVal PropertyName As String)
        Try
            If Not SourceObject Is Nothing AndAlso Not Row Is Nothing AndAlso Row.Table.Columns.Contains(ColumnName) Then
                Dim Prop As PropertyInfo = SourceObject.GetType.GetProperty(PropertyName, BindingFlags.IgnoreCase Or
                                                                                            BindingFlags.Instance Or
                                                                                            BindingFlags.Public)
                If Prop IsNot Nothing Then

                    Dim Value = Get_SetRowValue(Row.Table, ColumnName, Prop.GetValue(SourceObject, Nothing))
                    If Not Value Is Nothing Then
                        If Value Is DBNull.Value Then
                            Row(ColumnName) = Value
                        Else
                            If Value.ToString = "" Then
                                Select Case Row.Table.Columns(ColumnName).DataType.Name.ToLower
                                    Case "double", "integer"

                                        Row(ColumnName) = DBNull.Value

                                    Case Else
                                        Row(ColumnName) = Trim(Value)
                                End Select

                            Else
                                ' Double and DateTime values are stored exactly as Get_SetRowValue
                                ' returned them, without passing through text; all other types are
                                ' trimmed into text.
                                Select Case Row.Table.Columns(ColumnName).DataType.Name.ToLower
                                    Case "double", "integer"

                                        Row(ColumnName) = Value
                                    Case "datetime"
                                        Row(ColumnName) = Value
                                    Case Else
                                        Row(ColumnName) = Trim(Value)
                                End Select


                            End If

                        End If

                    Else

                        If Row.Table.Columns.Contains(ColumnName) Then
                            Logging.TraceError("Cannot Set Column " & ColumnName & " to Value: " & Value, Nothing)
                        End If

                    End If
                Else
                    Logging.TraceWarning("Cannot Set Column " & ColumnName & ". Property " & PropertyName & " does not exists")
                End If
            Else
                Logging.TraceWarning("Cannot Set Column " & ColumnName & ". Column does not exists")
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The current runtime type of ObjectToSet decides the conversion, so it must already hold a
    ''' value of the target type; Nothing or an unlisted type receives the raw column value. Returns
    ''' True once a value or default is set, and False for a missing row or column. After a logged
    ''' exception it also returns False, the Boolean default.
    ''' </summary>
    Public Shared Function ReadRowValue(ByVal Row As DataRow, ByVal ColumnName As String, ByRef ObjectToSet As Object) As Boolean
        Try
            If Not Row Is Nothing AndAlso Row.Table.Columns.Contains(ColumnName) Then
                Dim Value As Object = Row(ColumnName)

                If Not Value Is DBNull.Value Then
                    Try
                        If TypeOf (ObjectToSet) Is Boolean Then
                            ' Boolean matching is loose: any non-zero number is True, as is text
                            ' starting with Y, J or TRUE in any case. So "ja" and "Yes" give True,
                            ' while "0" or "nein" give False.
                            If Val(Value) <> 0 Then
                                ObjectToSet = True
                            Else
                                If Value.ToString.ToUpper.StartsWith("Y") Then
                                    ObjectToSet = True
                                Else
                                    If Value.ToString.ToUpper.StartsWith("J") Then
                                        ObjectToSet = True
                                    Else

                                        If Value.ToString.ToUpper.StartsWith("TRUE") Then
                                            ObjectToSet = True
                                        Else
                                            ObjectToSet = False
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ObjectToSet = Value
                        End If
                        Return True
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                Else
                    Try
                        ' DBNull resets a DateTime to Date.MinValue, a String to empty text, an
                        ' Integer to 0 and a Boolean to False. Other types keep their value, yet
                        ' True is still returned.
                        If TypeOf (ObjectToSet) Is DateTime Then
                            ObjectToSet = Date.MinValue
                        Else

                            If TypeOf (ObjectToSet) Is String Then
                                ObjectToSet = ""
                            Else
                                If TypeOf (ObjectToSet) Is Integer Then
                                    ObjectToSet = 0
                                Else
                                    If TypeOf (ObjectToSet) Is Boolean Then
                                        ObjectToSet = False
                                    End If
                                End If
                            End If

                        End If
                        Return True
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try

                End If
            Else
                Logging.TraceWarning("Cannot Read ColumnName: " & ColumnName & " Column does not exists")
                Return False
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as the other overload, but the destination property's declared type
    ''' decides the conversion, so a property that currently holds Nothing is still converted. A
    ''' missing property is only warned about, and the method returns False.
    ''' </summary>
    Public Shared Function ReadRowValue(ByVal Row As DataRow, ByVal ColumnName As String, ByRef DestinationObject As Object, ByVal PropertyName As String) As Boolean
        Try
            If Not DestinationObject Is Nothing AndAlso Not Row Is Nothing AndAlso Row.Table.Columns.Contains(ColumnName) Then
                Dim Prop As PropertyInfo = DestinationObject.GetType.GetProperty(PropertyName, BindingFlags.IgnoreCase Or
                                                                                             BindingFlags.Instance Or
                                                                                             BindingFlags.Public)
                If Prop IsNot Nothing Then
                    Dim Value As Object = Row(ColumnName)
                    If Not Value Is DBNull.Value Then
                        Try
                            If Prop.PropertyType.Equals(GetType(Boolean)) Then
                                If Val(Value) <> 0 Then
                                    Prop.SetValue(DestinationObject, True, Nothing)
                                Else
                                    If Value.ToString.ToUpper.StartsWith("Y") Then
                                        Prop.SetValue(DestinationObject, True, Nothing)
                                    Else

                                        If Value.ToString.ToUpper.StartsWith("J") Then
                                            Prop.SetValue(DestinationObject, True, Nothing)
                                        Else
                                            If Value.ToString.ToUpper.StartsWith("TRUE") Then
                                                Prop.SetValue(DestinationObject, True, Nothing)
                                            Else
                                                Prop.SetValue(DestinationObject, False, Nothing)
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                ' String properties receive the value's text, so a numeric column
                                ' can fill a String property. Other types take the raw value, and
                                ' SetValue fails with a logged error if it does not fit.
                                If Prop.PropertyType.Equals(GetType(String)) Then
                                    Prop.SetValue(DestinationObject, Value.ToString, Nothing)
                                Else
                                    Prop.SetValue(DestinationObject, Value, Nothing)

                                End If
                            End If
                            Return True
                        Catch ex As Exception
                            Logging.TraceError(ex)
                        End Try
                    Else
                        Try
                            ' The DBNull defaults mirror the other overload; properties of other
                            ' types, such as Double, are left unchanged.
                            If Prop.PropertyType.Equals(GetType(DateTime)) Then

                                Prop.SetValue(DestinationObject, Date.MinValue, Nothing)
                            Else
                                If Prop.PropertyType.Equals(GetType(String)) Then
                                    Prop.SetValue(DestinationObject, "", Nothing)
                                Else
                                    If Prop.PropertyType.Equals(GetType(Integer)) Then
                                        Prop.SetValue(DestinationObject, 0, Nothing)
                                    Else

                                        If Prop.PropertyType.Equals(GetType(Boolean)) Then
                                            Prop.SetValue(DestinationObject, False, Nothing)
                                        End If
                                    End If
                                End If
                            End If
                            Return True
                        Catch ex As Exception
                            Logging.TraceError(ex)
                        End Try
                    End If

                Else
                    Logging.TraceWarning("Cannot Read ColumnName: " & ColumnName & " - Property  " & PropertyName & " not exists")

                End If

            Else
                Logging.TraceWarning("Cannot Read ColumnName: " & ColumnName & "Column does not exists")
                Return False
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Collects warnings instead of rejecting the identifier: each failed check appends one line,
    ''' and an empty result means none of the three checks matched. The identifier itself is not
    ''' changed.
    ''' </summary>
    Public Shared Function CheckValidSQLIdentifier(ByVal SQLIdentifier As String, Optional ByVal MaxLength As Integer = 116) As String
        CheckValidSQLIdentifier = ""
        If SQLIdentifier.Contains(" ") Then
            CheckValidSQLIdentifier &= "Identifier contains Spaces - This may result in unexpected behaviour!" & vbCrLf
        End If
        If SQLIdentifier.Length > MaxLength Then
            CheckValidSQLIdentifier &= "Identifier has " & SQLIdentifier.Length & " characters. EldeTia recommends max. " & MaxLength.ToString & " characters for SQL Identifiers!" & vbCrLf
        End If
        If SQLIdentifier.StartsWith("@") Or SQLIdentifier.StartsWith("#") Then
            CheckValidSQLIdentifier &= "Identifier may not start with " & SQLIdentifier.Substring(0, 1) & "!" & vbCrLf
        End If

    End Function
    ''' <summary>
    ''' Replaces Invalid Characters in SQL Identifiers
    ''' </summary>
    ''' <param name="Identifier">Identifier to Check</param>
    ''' <returns>Identifier without invalid characters</returns>
    Public Shared Function ReplaceInvalidCharacters(ByVal Identifier As String)
        'www.microsoft.com/en-us/library/aa187466%28SQL.80%29.aspx
        If Identifier Is Nothing Then Return ""
        ' Text opening with a bracket or parenthesis is returned untouched, so none of the
        ' replacements below apply to it.
        If Identifier.StartsWith("[") Or Identifier.StartsWith("(") Then 'Check if already Bracketed
            Return Identifier
        End If

        'Replace Spaces with Underscore
        Identifier = Identifier.Replace(" ", "_")
        Identifier = Identifier.Replace(" ", "-")

        'Replace German Umlaute
        Identifier = Identifier.Replace("ä", "ae")
        ' Umlauts and ß become ASCII letter pairs before filtering, so "Größe" becomes "Groesse".
        Identifier = Identifier.Replace("ö", "oe")
        Identifier = Identifier.Replace("ü", "ue")
        Identifier = Identifier.Replace("Ä", "AE")
        Identifier = Identifier.Replace("Ö", "OE")
        Identifier = Identifier.Replace("Ü", "UE")
        Identifier = Identifier.Replace("ß", "ss")

        'Keep Only Letters, Numbers and Underscore Characters
        Dim s As String = ""
        ' Every character that is not a letter, digit or underscore is dropped, so "Kunden Nr."
        ' becomes "Kunden_Nr". Non-ASCII letters such as é pass the check and are kept.
        For i As Integer = 0 To Identifier.Length - 1
            If Char.IsLetterOrDigit(Identifier, i) Or Identifier(i) = "_" Then
                s &= Identifier(i)
            End If

        Next
        Return s


    End Function
End Class
End Namespace
