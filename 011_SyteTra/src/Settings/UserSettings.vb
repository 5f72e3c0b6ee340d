' Holds the application's settings as one shared instance that is created on first use. Reading
' the Settings property calls Load, which tries three XML file locations in turn. If none of them
' gives a result, Load starts from a fresh instance. It then stamps LastStart with the process
' start time and clears Modified. Save writes the shared instance back to the per-user
' application-data path and clears Modified again.
Imports SyteTra.Tree

Namespace Settings

Public Class UserSettings
    Inherits BindObjectToTreeNode
    Implements IDisposable
    ''' <summary>
    ''' Set by the LastStart setter and cleared by Load and by a successful Save, so it signals
    ''' changes that have not been saved yet.
    ''' </summary>
    Public Modified As Boolean = False

    Private _LastStart As Date = Date.MinValue
    Public Property LastStart As Date
        Get
            Return _LastStart
        End Get
        Set(value As Date)
            _LastStart = value
            ' Any assignment marks the settings as changed, even when the new value equals the old
            ' one.
            Modified = True
        End Set
    End Property

    ''' <summary>
    ''' The returned list is empty, so this tree node offers no child node classes.
    ''' </summary>
    Public Overrides Function GetSubNodeClasses() As System.Collections.Generic.List(Of Tree.NodeBindable_ObjectList)
        Dim retlist As New List(Of Tree.NodeBindable_ObjectList)

        Return retlist
    End Function

    Public Overrides ReadOnly Property Image1 As Image
        Get
            Return My.Resources.icon_16x16_vorwaerts
        End Get
    End Property
    ''' <summary>
    ''' Evaluated once, when the class is first used, so every Load stamps the same moment rather
    ''' than the time of that call.
    ''' </summary>
    Private Shared _StartTime As Date = Now

    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Sub New()
        Name = "AppSettings"
    End Sub

    ''' <summary>
    ''' Stays Nothing until the first Load; the Settings getter relies on this to decide whether to
    ''' load.
    ''' </summary>
    Shared _Settings As UserSettings

    Public Shared ReadOnly Property Settings As UserSettings
        Get
            If _Settings Is Nothing Then
                Load()
            End If
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Locations are tried in order: application-data folder, then the program folder with the
    ''' product name, then ApplicationSettings.xml in the program folder. The first file that loads
    ''' wins.
    ''' </summary>
    Public Shared Sub Load()
        Dim S As UserSettings = Nothing

        Dim LastLoadException As String = ""

        If S Is Nothing Then S = Load(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EldeTia\" & My.Application.Info.ProductName & "\" & My.Application.Info.ProductName & ".Config.xml")

        If S Is Nothing Then S = Load(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & ".Config.xml")
        If S Is Nothing Then S = Load(My.Application.Info.DirectoryPath & "\ApplicationSettings.xml")

        If S Is Nothing Then
            S = New UserSettings()
        End If

        ' The LastStart setter raises Modified, so the next line resets it; the start-time stamp
        ' alone does not count as an unsaved change.
        S.LastStart = _StartTime
        S.Modified = False

        _Settings = S
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty name, a missing file, or any logged exception, which makes the
    ''' caller move on to the next location.
    ''' </summary>
    Private Shared Function Load(FileName As String) As UserSettings

        Try

            If Not String.IsNullOrEmpty(FileName) AndAlso IO.File.Exists(FileName) Then

                Dim Loaded As UserSettings = DirectCast(xml_Serializer.Deserializer(GetType(UserSettings), FileName, True, ""), UserSettings)

                Return Loaded
            End If

        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Always writes to the application-data path, whichever file Load actually read. It does
    ''' nothing if Load never ran. On a logged exception, Modified stays True.
    ''' </summary>
    Public Shared Sub Save()
        If _Settings Is Nothing Then Exit Sub
        Dim FileName As String
        Dim FileInfo As IO.FileInfo

        Try

            FileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\EldeTia\" & My.Application.Info.ProductName & "\" & My.Application.Info.ProductName & ".Config.xml"


            FileInfo = New IO.FileInfo(FileName)
            ' Writing a file into a folder that does not exist fails, so the folder is created
            ' first.
            If Not FileInfo.Directory.Exists Then
                FileInfo.Directory.Create()
            End If

            xml_Serializer.Serializer(_Settings, FileName, True, "", Nothing)
            _Settings.Modified = False
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try


    End Sub

End Class

End Namespace
