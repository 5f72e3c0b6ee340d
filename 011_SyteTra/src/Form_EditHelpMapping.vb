' Lets the user edit the help mapping, a list of MapItem entries, in a grid bound through a sorted
' view. On load, the mapping is read and an entry for the requested ID is added if absent. The
' help table of contents is then loaded into a hidden WebBrowser. When parsing completes, its
' sitemap entries become the choices of the grid's link column, and the grid is bound and
' positioned on the requested ID. ListChanged events set a dirty flag that the close button checks
' before asking to save.
Imports SyteTra.TS_Help

Public Class Form_EditHelpMapping
    Private WithEvents m_mapping As New Mapping
    Private WithEvents m_browser As New WebBrowser
    Private m_toc As New List(Of KeyValuePair(Of String, String))
    Private m_id_to_add As String = ""
    Private m_mapping_sorted_view As SortedView
    Private m_toc_sorted_view As SortedView
    Private m_data_changed As Boolean = False
    ''' <summary>
    ''' Shared, so a TOC file chosen with the load button stays in effect for later instances of
    ''' this form in the same process.
    ''' </summary>
    Private Shared m_toc_path As String = TS_Help.Helper.DefaultHelpTOC

    Public Sub New()
        InitializeComponent()

    End Sub

    Public Sub New(ByVal id As String)
        InitializeComponent()
        ' The ID whose entry is created if missing and selected once the grid is bound.
        m_id_to_add = id
    End Sub

    Private Sub Form_EditHelpMapping_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_mapping.Load()

        ' With the parameterless constructor the ID is an empty string, so an entry with an empty
        ' ID is looked up and added if absent.
        Dim Mapitem = m_mapping.FindMapItemById(m_id_to_add)

        If Mapitem Is Nothing Then
            Mapitem = m_mapping.AddNew
            Mapitem.ID = m_id_to_add

        End If


        ' The shown code binds the grid only after the TOC document finishes loading, so without a
        ' TOC file the grid is left unbound here.
        If IO.File.Exists(m_toc_path) Then
            LoadToc()
        End If

    End Sub

    Private Sub ToolStripButtonSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButtonSave.Click
        ' Commits a pending cell edit to the mapping before saving.
        DataGridView1.EndEdit()
        Me.Validate()
        m_mapping.Save()
    End Sub

    Private Sub ButtonTestHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonTestHelp.Click
        Dim Item = CType(BindingSource1.Current, MapItem)
        If Item Is Nothing Then
            Return
        End If
        Dim maping_item = m_mapping.FindMapItemById(Item.ID)
        If maping_item Is Nothing Then
            Return
        End If
        maping_item.ShowHelp()


    End Sub

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        DataGridView1.EndEdit()
        Me.Validate()

        ' Once OnListChanged sets the flag, it stays true for the form's lifetime, even after a
        ' save.
        If m_data_changed Then
            Dim request = MessageBox.Show("Änderungen speichern?", "Speichern", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If request = Windows.Forms.DialogResult.Yes Then
                m_mapping.Save()
            End If
        End If

        ' Published whether or not the user saved, so other code sees the in-memory edits.
        Helper.Mapping = m_mapping

        Me.Close()

    End Sub

    Protected Sub LoadToc()
        Dim html As String = ""
        Try
            Using reader As New IO.StreamReader(m_toc_path)
                Dim x As String = reader.ReadLine()
                While x IsNot Nothing
                    html += x
                    x = reader.ReadLine()
                End While

                reader.Close()
            End Using
        Catch ex As Exception
            Logging.TraceError("The file could not be read:", ex)

        End Try
        ' Firefox hack who write <body> to long.. Values "standing outside" will not parsed :-((
        html = html.Replace("OBJECT", "DIV")

        ' The browser parses the HTML asynchronously, and OnDocumentCompleted reads the result.
        m_browser.DocumentText = html

    End Sub


    Private Sub ButtonLoadToc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoadToc.Click
        If IO.File.Exists(m_toc_path) Then
            Dim info As New IO.FileInfo(m_toc_path)
            OpenFileDialog1.InitialDirectory = info.DirectoryName
            OpenFileDialog1.FileName = info.Name

        End If

        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            m_toc_path = OpenFileDialog1.FileName
            LoadToc()
        End If

    End Sub

    Private Sub OnDocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) _
    Handles m_browser.DocumentCompleted

        m_toc.Clear()
        Dim nm, url As String

        Dim elCol = m_browser.Document.GetElementsByTagName("DIV")
        For Each el As HtmlElement In elCol
            ' Only DIVs (the renamed OBJECT tags) typed text/sitemap count. The first PARAM child
            ' gives the name and the next PARAM sibling gives the URL. Entries lacking either are
            ' skipped.
            If Not el.GetAttribute("type").Equals("text/sitemap") Then
                Continue For
            End If
            Dim child_param = el.FirstChild
            If child_param Is Nothing OrElse Not child_param.TagName.Equals("PARAM") Then
                Continue For
            End If
            nm = child_param.GetAttribute("value")

            Dim child_image = child_param.NextSibling
            If child_image Is Nothing OrElse Not child_image.TagName.Equals("PARAM") Then
                Continue For
            End If
            url = child_image.GetAttribute("value")

            m_toc.Add(New KeyValuePair(Of String, String)(url, nm))

        Next

        'DataPropertyName = "Link"
        Dim cel = CType(DataGridView1.Columns.Item(1), DataGridViewComboBoxColumn)
        m_toc_sorted_view = New SortedView(m_toc)
        ' Sorted by name, while the combo column shows and stores the URL key, so each link cell
        ' holds a URL.
        m_toc_sorted_view.ApplySort("value", System.ComponentModel.ListSortDirection.Ascending)

        cel.DataSource = m_toc_sorted_view

        cel.DisplayMember = "key"
        cel.ValueMember = "key"

        ' Daten listen sortieren.
        m_mapping_sorted_view = New SortedView(m_mapping)
        BindingSource1.DataSource = m_mapping_sorted_view

        ' Dynamische ViewID auf Formtextbox binden
        ID_TextBox.DataBindings.Clear()
        ID_TextBox.DataBindings.Add(New Binding("Text", BindingSource1, "Id", True))


        ' Aktuelle ID suchen
        For Each Item As MapItem In BindingSource1
            ' Each non-matching item advances the position by one. If the third item matches, two
            ' MoveNext calls leave Position at 2. With no match, the position ends on the last
            ' item.
            If Item.ID = m_id_to_add Then

                Return
            Else
                BindingSource1.MoveNext()
            End If
        Next


    End Sub

    Private Sub OnListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) _
        Handles m_mapping.ListChanged
        ' Mapping is a list of MapItems
        m_data_changed = True
    End Sub

    Private Sub DataGridView1_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    Private Sub DataGridView1_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Handling the event keeps the grid from showing its default error dialog, for example
        ' when a cell value is not among the combo's URLs.
        e.Cancel = True
    End Sub

End Class
