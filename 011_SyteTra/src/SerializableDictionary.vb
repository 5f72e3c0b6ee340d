' Lets a generic dictionary go through XmlSerializer by writing each entry as an item element that
' holds a key element and a value element, each filled by an XmlSerializer for that type. WriteXml
' and ReadXml must agree on this item/key/value layout. ReadXml consumes the enclosing wrapper
' element itself, while WriteXml writes only the children and leaves the wrapper to the serializer
' calling it.
Imports System.Xml.Serialization

<XmlRoot("dictionary")> _
Public Class SerializableDictionary(Of TKey, TValue)
    Inherits Dictionary(Of TKey, TValue)
    Implements IXmlSerializable
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema

        ' No schema is supplied; returning Nothing is the usual value for
        ' IXmlSerializable.GetSchema.
        Return Nothing

    End Function

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml

        Dim keySerializer As New XmlSerializer(GetType(TKey))
        Dim valueSerializer As New XmlSerializer(GetType(TValue))

        ' Must be captured before Read(), because an empty wrapper such as <dictionary/> has no
        ' end tag and Read() moves past it.
        Dim wasEmpty As Boolean = reader.IsEmptyElement

        reader.Read()

        If wasEmpty Then

            Return

        End If

        ' Each pass consumes one complete item element; the loop stops at the wrapper's closing
        ' tag.
        While reader.NodeType <> System.Xml.XmlNodeType.EndElement

            reader.ReadStartElement("item")

            reader.ReadStartElement("key")

            Dim key As TKey = DirectCast(keySerializer.Deserialize(reader), TKey)

            reader.ReadEndElement()

            reader.ReadStartElement("value")

            Dim value As TValue = DirectCast(valueSerializer.Deserialize(reader), TValue)

            reader.ReadEndElement()

            ' Add throws on a repeated key, so input with duplicate keys fails partway, with
            ' earlier entries already added.
            Me.Add(key, value)

            reader.ReadEndElement()

            ' Skips whitespace between items so the EndElement test sees the next real node.
            reader.MoveToContent()

        End While

        ' Consumes the wrapper's closing tag, leaving the reader after the dictionary.
        reader.ReadEndElement()

    End Sub

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml

        Dim keySerializer As New XmlSerializer(GetType(TKey))

        Dim valueSerializer As New XmlSerializer(GetType(TValue))



        ' Entries are written in the dictionary's enumeration order.
        For Each key As TKey In Me.Keys

            writer.WriteStartElement("item")


            writer.WriteStartElement("key")

            keySerializer.Serialize(writer, key)

            writer.WriteEndElement()



            writer.WriteStartElement("value")


            Dim value As TValue = Me(key)

            valueSerializer.Serialize(writer, value)

            writer.WriteEndElement()

            writer.WriteEndElement()

        Next

    End Sub
End Class
