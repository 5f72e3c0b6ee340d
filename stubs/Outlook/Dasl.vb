' Part of the Outlook stand-in: evaluates the DASL filters of Items.Restrict and Table.Restrict,
' "@SQL=" followed by conditions "property" LIKE 'value' joined with AND and OR (AND binds
' first). LIKE takes % and _ as wildcards and compares without regard to case.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook
    Friend Module Dasl
        Private Const Tag As String = "http://schemas.microsoft.com/mapi/proptag/"

        ''' <summary>
        ''' Any property name not in this table gives Nothing, so a condition on it never matches,
        ''' while Outlook evaluates any property it can name.
        ''' </summary>
        Private ReadOnly Fields As New Dictionary(Of String, Func(Of ContactItem, String))(StringComparer.OrdinalIgnoreCase) From {
            {"urn:schemas:httpmail:subject", Function(c) c.Subject},
            {Tag & "0x3A06001E", Function(c) c.FirstName},
            {Tag & "0x3A08001E", Function(c) c.BusinessTelephoneNumber},
            {Tag & "0x3A11001E", Function(c) c.LastName},
            {Tag & "0x3A16001E", Function(c) c.CompanyName},
            {Tag & "0x3A27001E", Function(c) c.BusinessAddressCity},
            {Tag & "0x3A29001E", Function(c) c.BusinessAddressStreet},
            {Tag & "0x3A2A001E", Function(c) c.BusinessAddressPostalCode}}

        ''' <summary>
        ''' Only "property" LIKE 'value' is parsed; operators Outlook's DASL also accepts, such as
        ''' =, ci_startswith, NOT or parentheses, end in an ArgumentException here.
        ''' </summary>
        Private ReadOnly Condition As New Regex("\G\s*""(?<p>[^""]+)""\s+like\s+'(?<v>(?:[^']|'')*)'\s*(?<join>AND|OR|$)", RegexOptions.IgnoreCase)

        Public Function GetValue(contact As ContactItem, name As String) As Object
            Dim field As Func(Of ContactItem, String) = Nothing
            Return If(Fields.TryGetValue(name, field), field(contact), Nothing)
        End Function

        Public Function Matches(contact As ContactItem, filter As String) As Boolean
            If Not filter.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Cannot parse condition. Error at """ & filter & """.")
            Dim text = filter.Substring(5).Trim()
            Dim anyGroup = False, group = True, pos = 0
            Do
                Dim m = Condition.Match(text, pos)
                If Not m.Success OrElse m.Length = 0 Then Throw New ArgumentException("Cannot parse condition. Error at """ & text.Substring(pos) & """.")
                group = group AndAlso Test(CStr(GetValue(contact, m.Groups("p").Value)), m.Groups("v").Value.Replace("''", "'"))
                pos = m.Index + m.Length
                If m.Groups("join").Value.ToUpper() <> "AND" Then
                    anyGroup = anyGroup OrElse group
                    group = True
                End If
            Loop Until pos >= text.Length
            Return anyGroup
        End Function

        Private Function Test(value As String, pattern As String) As Boolean
            If value Is Nothing Then Return False
            Dim rx = "^" & Regex.Escape(pattern).Replace("%", ".*").Replace("_", ".") & "$"
            Return Regex.IsMatch(value, rx, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function
    End Module
End Namespace
