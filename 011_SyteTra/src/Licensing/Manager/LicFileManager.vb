Imports System
Imports System.IO

Namespace Licensing.Manager
Public Class LicFileManager
    ''' <summary>
    ''' The method returns Nothing when the file is missing or any step throws, and the exception is
    ''' logged; on success the result also becomes the instance that the indexer searches.
    ''' </summary>
    Public Function ReadLicFile(ByVal FileName As String) As LicFileInfo

        Try
            If IO.File.Exists(FileName) Then
                Dim LicString As String = My.Computer.FileSystem.ReadAllText(FileName, New System.Text.UTF8Encoding)
                ' The file text is decrypted before it is deserialized as XML.
                Dim str As String = Security.Cryptography.Decrypt(LicString, Nothing)
                Dim obj As LicFileInfo

                ' ************ Load from XML-File ***************
                obj = CType(xml_Serializer.Deserializer(str, GetType(LicFileInfo), True), LicFileInfo)
                _LicFileInfo = obj
                ' Clearing the cached default forces it to be rebuilt from the new file's
                ' AllowNewFeatures.
                _DefaultLicElement = Nothing
                Return obj
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return Nothing
    End Function

    Private _LicFileInfo As LicFileInfo

    ''' <summary>
    ''' The info is serialized to XML, encrypted with a crypto built from Key for both arguments,
    ''' and written as UTF-8, overwriting the file; it returns False on any exception and leaves the
    ''' loaded info unchanged.
    ''' </summary>
    Public Function WriteLicFile(ByVal LicFileInfo As LicFileInfo, ByVal FileName As String, ByVal Key As String) As Boolean
        Try
            Dim str As String = xml_Serializer.Serializer(LicFileInfo, True, "")

            Dim LicString As String = Security.Cryptography.Encrypt(str, Security.Cryptography.GetCrypto(Key, Key))

            My.Computer.FileSystem.WriteAllText(FileName, LicString, False, New System.Text.UTF8Encoding)


            Return True
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        Return False
    End Function

    Private _DefaultLicElement As LicFileElement
    ''' <summary>
    ''' The fallback is created once per load, so all unknown keys share one instance until the next
    ''' successful ReadLicFile.
    ''' </summary>
    Private ReadOnly Property DefaultLicElement() As LicFileElement
        Get
            If _DefaultLicElement Is Nothing Then
                _DefaultLicElement = New LicFileElement
                If _LicFileInfo IsNot Nothing AndAlso _LicFileInfo.AllowNewFeatures Then
                    _DefaultLicElement.Amount = 1
                    _DefaultLicElement.ActiveMode = LicFileElement.ActiveModes.Activated
                Else
                    _DefaultLicElement.Amount = 0
                    _DefaultLicElement.ActiveMode = LicFileElement.ActiveModes.Disabled
                End If
            End If
            Return _DefaultLicElement
        End Get
    End Property
    Default Public ReadOnly Property LicElement(ByVal Key As String) As LicFileElement
        Get
            If _LicFileInfo IsNot Nothing Then
                For Each Item As LicFileElement In _LicFileInfo.ListOfLicFileElements
                    ' The comparison ignores case through ToUpper, so "abc" matches "ABC", and
                    ' with duplicate keys the first match in the flattened list wins.
                    If Item.DB_Key.ToUpper = Key.ToUpper Then
                        Return Item
                    End If
                Next
            Else
                ' This warning is logged on every lookup until a file has been read.
                Logging.TraceWarning("Lizenzdatei nicht vorhanden")
            End If
            Return DefaultLicElement
        End Get
    End Property

End Class
End Namespace
