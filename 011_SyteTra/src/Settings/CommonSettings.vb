Namespace Settings

''' <summary>
''' Settings shared by the products of the maker: the activation values (customer ID, licence
''' key, licence file) that LicenseManager reads and saves. Stored as XML in the user's
''' application data folder.
''' </summary>
Public Class CommonSettings

    Public CID As String = ""
    Public LIC As String = ""
    Public LC As String = ""

    Private Shared _Settings As CommonSettings

    Public Shared ReadOnly Property FileName As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EldeTia\CommonSettings.xml"
        End Get
    End Property

    ''' <summary>
    ''' Loads the settings the first time they are read.
    ''' </summary>
    Public Shared ReadOnly Property Settings As CommonSettings
        Get
            If _Settings Is Nothing Then Load()
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Reads the file again; a missing or unreadable file gives empty settings.
    ''' </summary>
    Public Shared Sub Load()
        Dim S As CommonSettings = Nothing
        Try
            If IO.File.Exists(FileName) Then S = DirectCast(xml_Serializer.Deserializer(GetType(CommonSettings), FileName, True, ""), CommonSettings)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
        If S Is Nothing Then S = New CommonSettings
        _Settings = S
    End Sub

    Public Shared Sub Save()
        If _Settings Is Nothing Then Exit Sub
        Try
            Dim FileInfo As New IO.FileInfo(FileName)
            If Not FileInfo.Directory.Exists Then FileInfo.Directory.Create()
            xml_Serializer.Serializer(_Settings, FileName, True, "", Nothing)
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

End Class

End Namespace
