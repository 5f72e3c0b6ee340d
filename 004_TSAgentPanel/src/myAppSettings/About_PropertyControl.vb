#If DEBUG Then
#Else
''' <exclude />
#End If
Imports System.IO
Imports System.Reflection
Imports System.IO.Path
Imports System.Security
Imports SyteTra
Imports SyteTra.Tree
Imports System.ComponentModel

Namespace myAppSettings
Public Class About_PropertyControl


    Public Sub New()
        MyBase.New
        InitializeComponent
        Me.ComboBoxLogLevel.ValueMember = "key"
        Me.ComboBoxLogLevel.DisplayMember = "value"
        Me.ComboBoxLogLevel.DataSource = LogLevels
        ' The handler is attached only after DataSource is set, because binding the list selects
        ' its first entry and would otherwise overwrite and save the stored log level.
        AddHandler ComboBoxLogLevel.SelectedValueChanged, AddressOf ComboBoxLogLevel_SelectedValueChanged
        ButtonLogFolder.Image = My.Resources.Resources.Tree_Customer_Folder
    End Sub


    Public Overrides Property SelectetObject As Tree.I_TreeNodeBindable
        Get
            Return MyBase.SelectetObject
        End Get
        Set(value As Tree.I_TreeNodeBindable)
            MyBase.SelectetObject = value
        End Set
    End Property

    Private Sub About_PropertyControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Die Version des Ladens wird so abgerufen, dass die Informationen über die Instanz der Klasse "My.Application" von MyApplicationDeclaration bereitgestellt wird.
        '  Me.Text das Fensters wird aktuallisiert.
        Dim _Title As String
        ' An empty title falls back to the assembly name without extension.
        If My.Application.Info.Title <> "" Then
            _Title = My.Application.Info.Title
        Else
            ' If its not avaiable the file name without the extension will be used instead.
            _Title = IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("Info {0}", _Title)

        '  Labels werden aus der Assembly nach den Assembly info parameter aktualisiert.
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = String.Format("Version {0}", Names.TS_VersionText)
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName

        Me.ListView1.Items.Clear()
        For Each _Assembly As Reflection.Assembly In My.Application.Info.LoadedAssemblies
            ' Image index 0 is the table icon. Index 1 below is the product icon.
            Me.ListView1.Items.Add(_Assembly.FullName, 0)
        Next

        Me.ListView2.Items.Clear()
        Me.ListView2.Items.Add("TS-AgentPanel", 1)

        ' This raises SelectedValueChanged. The handler sees an unchanged level and does nothing.
        Me.ComboBoxLogLevel.SelectedValue = Logging.LogLevel

        Me.LinkLabelLogFile.Text = Logging.LogWriter.FullName

    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Form_TraceViewer.Show(My.Application.Info.ProductName)
    End Sub

    ''' <summary>
    ''' A new list is built on every call, ordered from most to least detailed. Key holds the
    ''' TraceLevel that becomes SelectedValue. Value holds the displayed text.
    ''' </summary>
    Friend Shared ReadOnly Property LogLevels As List(Of KeyValuePair(Of TraceLevel, String))
        Get
            Dim _List As New List(Of KeyValuePair(Of TraceLevel, String))
            _List.Add(New KeyValuePair(Of TraceLevel, String)(TraceLevel.Verbose, TraceLevel.Verbose.ToString & " (alles)"))
            _List.Add(New KeyValuePair(Of TraceLevel, String)(TraceLevel.Info, TraceLevel.Info.ToString & " (Fehler, Warnungen und Informationen)"))
            _List.Add(New KeyValuePair(Of TraceLevel, String)(TraceLevel.Warning, TraceLevel.Warning.ToString & " (Fehler und Warnungen)"))
            _List.Add(New KeyValuePair(Of TraceLevel, String)(TraceLevel.Error, TraceLevel.Error.ToString & " (nur Fehler)"))
            _List.Add(New KeyValuePair(Of TraceLevel, String)(TraceLevel.Off, TraceLevel.Off.ToString & " (aus)"))
            Return _List
        End Get
    End Property

    Private Sub ComboBoxLogLevel_SelectedValueChanged(sender As Object, e As EventArgs)
        ' SelectedValue is Nothing while no entry is selected. The equality test skips the save
        ' when Load sets the current level, so the settings file is written only on a real change.
        If Me.ComboBoxLogLevel.SelectedValue IsNot Nothing AndAlso SyteTra.Logging.LogLevel <> Me.ComboBoxLogLevel.SelectedValue Then
            ' set the new loglevel
            Logging.LogLevel = CType(Me.ComboBoxLogLevel.SelectedValue, TraceLevel)
            ' save the new loglevel
            My.Settings.LogLevel = Logging.LogLevel
            My.Settings.Save()
        End If
    End Sub


    Private Sub LinkLabelLogFile_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelLogFile.LinkClicked
        ' Opens the file with its associated application. It is skipped when the log file does not
        ' exist yet.
        If Not String.IsNullOrEmpty(Logging.LogWriter.FullName) AndAlso IO.File.Exists(Logging.LogWriter.FullName) Then
            OpenWithShell(Logging.LogWriter.FullName)
        End If
    End Sub

    Private Sub ButtonLogFolder_Click(sender As Object, e As EventArgs) Handles ButtonLogFolder.Click
        If Not String.IsNullOrEmpty(Logging.LogWriter.FolderPath) AndAlso IO.Directory.Exists(Logging.LogWriter.FolderPath) Then
            OpenWithShell(Logging.LogWriter.FolderPath)
        End If
    End Sub

    ''' <summary>
    ''' Opens a file or folder with the desktop's opener. Mono's shell start (Process.Start on a
    ''' document) looks up xdg-open but never runs it, and throws the error of starting the document
    ''' itself: off Windows xdg-open is started directly, on the path as the file system spells it.
    ''' </summary>
    Private Shared Sub OpenWithShell(ByVal FileOrFolder As String)
        Try
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                Process.Start(FileOrFolder)
            Else
                Process.Start("xdg-open", """" & IO.Path.GetFullPath(FileOrFolder) & """")
            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try
    End Sub

End Class
End Namespace
