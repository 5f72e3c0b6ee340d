Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization.Formatters

''' <summary>
''' Converts a Hashtable to Base64 text of BinaryFormatter output and back. The reading side is
''' limited by HashtableBinder, so a table holding values of any other type, such as a List, can be
''' written but not read back.
''' </summary>
Public Class bin_Serializer

    ''' <summary>
    ''' Deserialisieren einer Hashtable
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns>Hashtable</returns>
    ''' <remarks> EldeTia-Assembly:  7.00.51 </remarks>
    Public Shared Function DeserializeHashTableFromString(ByVal Source As String) As Hashtable
        ' Text that is not valid Base64 throws here, before any deserialization starts.
        Dim bin() As Byte = System.Convert.FromBase64String(Source)
        Using ser As New MemoryStream(bin)
            Dim bf As New BinaryFormatter()
            ' The binder is consulted for every type named in the stream, so a stream naming a
            ' type outside its list fails.
            bf.Binder = New HashtableBinder()
            ' The root object is assigned to a Hashtable, so a stream whose root is another
            ' allowed type, such as a String, fails at this conversion.
            Dim Params As Hashtable = bf.Deserialize(ser)
            Return Params
        End Using
    End Function

    ''' <summary>
    ''' Serialisieren einer Hashtable
    ''' </summary>
    ''' <param name="hshTbl"></param>
    ''' <returns></returns>
    ''' <remarks> EldeTia-Assembly:  7.00.51 </remarks>
    Public Shared Function SerializeHashTableToString(ByVal hshTbl As Hashtable) As String
        Dim strConvertedHashTable As String = ""
        Using ms As New MemoryStream()
            ms.Position = 0
            Dim formatter As New BinaryFormatter()
            ' The whole table graph is written; none of the binder's type limits are applied at
            ' this stage.
            formatter.Serialize(ms, hshTbl)
            strConvertedHashTable = System.Convert.ToBase64String(ms.ToArray)
        End Using
        Return strConvertedHashTable
    End Function

    ''' <summary>
    ''' Lässt beim Deserialisieren nur Hashtable und einfache Werttypen zu
    ''' </summary>
    Private NotInheritable Class HashtableBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' A type name that cannot be resolved yields Nothing here and ends in the exception
            ' below.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If t IsNot Nothing Then
                Dim e As Type = t
                ' Array types are unwrapped to their innermost element type, so Object() or
                ' Hashtable() arrays pass exactly when their element type passes.
                While e.IsArray
                    e = e.GetElementType()
                End While
                ' DBNull is written as a System.UnitySerializationHolder.
                If e Is GetType(Hashtable) OrElse e.IsPrimitive OrElse e Is GetType(String) OrElse e Is GetType(Decimal) _
                    OrElse e Is GetType(DateTime) OrElse e Is GetType(DateTimeOffset) OrElse e Is GetType(TimeSpan) OrElse e Is GetType(Guid) _
                    OrElse e Is GetType(DBNull) OrElse e.FullName = "System.UnitySerializationHolder" OrElse e Is GetType(Object) Then
                    Return t
                End If
            End If
            ' Any type not on the list aborts the whole deserialization, with the offending type
            ' name in the message.
            Throw New System.Runtime.Serialization.SerializationException("Typ nicht zulässig: " & typeName)
        End Function
    End Class

End Class
