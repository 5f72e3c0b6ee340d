Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization.Formatters

Public Class bin_Serializer

    ''' <summary>
    ''' Deserialisieren einer Hashtable
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns>Hashtable</returns>
    ''' <remarks> EldeTia-Assembly:  7.00.51 </remarks>
    Public Shared Function DeserializeHashTableFromString(ByVal Source As String) As Hashtable
        Dim bin() As Byte = System.Convert.FromBase64String(Source)
        Using ser As New MemoryStream(bin)
            Dim bf As New BinaryFormatter()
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
            formatter.Serialize(ms, hshTbl)
            strConvertedHashTable = System.Convert.ToBase64String(ms.ToArray)
        End Using
        Return strConvertedHashTable
    End Function

End Class
