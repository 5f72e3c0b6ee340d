' Wraps any object for the Windows Forms clipboard as two strings: its full type name and a text
' form made by xml_Serializer. The public constructor fills both strings, and CopieToClipboard
' puts the wrapper on the clipboard under a named format. When the wrapper is deserialized, the
' protected constructor reads back exactly the keys that GetObjectData writes.
Imports System.Runtime.Serialization
Imports System.Security.Permissions
<Serializable()> _
Public Class Clipboard_Object
    Implements ISerializable
    Protected _ClassName As String
    Protected _SerialationText As String

    Public Function CopieToClipboard(ByVal FormatName As String) As Boolean
        Try
            ' GetFormat returns the format already registered under this name, or registers a new
            ' one, so any name gives a usable format.
            Dim myFormat = DataFormats.GetFormat(FormatName)
            Dim myDataObject As New DataObject(myFormat.Name, Me)
            System.Windows.Forms.Clipboard.SetDataObject(myDataObject)
            ' The result is read from the DataObject just built, not from the clipboard. A
            ' clipboard error throws, is logged, and gives False.
            Return myDataObject.GetDataPresent(myFormat.Name)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return False
    End Function

    Public Sub New(ByVal SerializableClass As Object)
        Try
            ' A Nothing argument leaves both strings Nothing. If the serializer throws, the error
            ' is logged, ClassName is already set and SerialationText stays Nothing.
            If Not SerializableClass Is Nothing Then
                ClassName = SerializableClass.GetType.FullName
                SerialationText = xml_Serializer.Serializer(SerializableClass, True, "")
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub
    Public Property ClassName() As String
        Get
            Return _ClassName
        End Get
        Set(ByVal value As String)
            _ClassName = value
        End Set
    End Property

    Public Property SerialationText() As String
        Get
            Return _SerialationText
        End Get
        Set(ByVal value As String)
            _SerialationText = value
        End Set
    End Property

    Protected Sub New( _
       ByVal Info As SerializationInfo, _
       ByVal context As StreamingContext)
        ' These key names must match the ones written in GetObjectData, or deserialization cannot
        ' find the values.
        Me._ClassName = Info.GetValue("ClassName", GetType(System.String))
        Me._SerialationText = Info.GetValue("SerialationText", GetType(System.String))
    End Sub

    <SecurityPermission(SecurityAction.LinkDemand, _
                            Flags:=SecurityPermissionFlag.SerializationFormatter)> _
Public Overridable Sub GetObjectData(ByVal Info As SerializationInfo, ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

        Info.AddValue("ClassName", Me.ClassName)
        Info.AddValue("SerialationText", Me.SerialationText)
    End Sub
End Class
