' Provides F1 help for Windows Forms. Each Helper hooks one form's key, close and dispose events
' and keeps that form in a shared list. On F1 it turns the focused control and its parent chain
' into a dotted key. In EditMode it opens an editor for that key; otherwise it asks the shared
' Mapping for a topic and falls back to the default help file. HelpFile_Name must be set before
' the first F1.
Namespace TS_Help
Public Class Helper
    Private WithEvents Form As Form
    Private Shared Formlist As Generic.List(Of Form) = New Generic.List(Of Form)
    Private Shared m_HelpFile_Name As String

    Public Shared Property HelpFile_Name() As String
        Get
            Return m_HelpFile_Name
        End Get
        Set(ByVal value As String)
            m_HelpFile_Name = value
            ' All three names come from one base: "Manual" gives "Manual.chm", "Manual.xlm" and
            ' "Manual.hhc".
            DefaultHelpFile = value + ".chm"
            DefaultHelpMapping = value + ".xlm"
            DefaultHelpTOC = value + ".hhc"
            ' This must follow the DefaultHelpMapping assignment, because the Mapping constructor
            ' copies that value as its file name. The new Mapping stays empty until its first
            ' lookup loads it.
            Mapping = New Mapping
        End Set
    End Property

    Public Sub New(ByVal Form As Form)
        On Error Resume Next
        ' KeyPreview makes the form receive KeyDown before the focused control, so F1 is seen
        ' wherever focus is. On Error Resume Next lets the later steps run even if one fails.
        Form.KeyPreview = True

        Formlist.Add(Form)

        AddHandler Form.KeyDown, AddressOf Form_KeyDown
        AddHandler Form.Disposed, AddressOf Form_Disposed
        AddHandler Form.FormClosed, AddressOf Form_FormClosed
    End Sub

    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Form.Disposed

        Try
            Formlist.Remove(sender)
            If Not Me.Form Is Nothing Then
                RemoveHandler Me.Form.KeyDown, AddressOf Form_KeyDown
                RemoveHandler Me.Form.Disposed, AddressOf Form_Disposed
                RemoveHandler Me.Form.FormClosed, AddressOf Form_FormClosed
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Form.FormClosed

        On Error Resume Next
        If Formlist.Contains(sender) Then
            Formlist.Remove(sender)
            If Not Me.Form Is Nothing Then
                RemoveHandler Me.Form.KeyDown, AddressOf Form_KeyDown
                RemoveHandler Me.Form.Disposed, AddressOf Form_Disposed
            End If
        End If
    End Sub

    Public Shared DefaultHelpTOC As String = ""
    Public Shared DefaultHelpMapping As String = ""
    Public Shared DefaultHelpFile As String = ""
    Public Shared Mapping As Mapping

    Public Shared EditHelp As Boolean = False
    Public Shared EditMode As Boolean = False

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Form.KeyDown
        Try
            If e.KeyCode = Keys.F1 Then
                Dim key As String = ""
                If Not sender Is Nothing AndAlso sender.ActiveControl IsNot Nothing Then
                    Dim ActiveCtrl As Control = sender.ActiveControl
                    ' The loop descends through nested containers by late-bound access to
                    ' ActiveControl. A control type without that member throws, which ends the
                    ' descent at that control.
                    While Not ActiveCtrl Is Nothing AndAlso ActiveCtrl.HasChildren
                        Dim tmp As Object = ActiveCtrl
                        Logging.WriteLine(tmp.GetType.ToString)
                        Try
                            ActiveCtrl = tmp.ActiveControl
                        Catch ex As Exception
                            Exit While
                        End Try

                    End While
                    If TypeOf ActiveCtrl Is TreeView Then
                        Dim tv As TreeView = ActiveCtrl
                        If tv.SelectedNode IsNot Nothing AndAlso tv.SelectedNode.Tag IsNot Nothing Then key = tv.SelectedNode.Tag.ToString
                    End If

                    If TypeOf ActiveCtrl Is DataGridView Then
                        Dim dgv As DataGridView = ActiveCtrl
                        ' For a grid, the number of selected rows, as text, becomes the innermost
                        ' key part.
                        key = dgv.SelectedRows.Count
                    End If

                    ' The key is built outward. A TreeView "tvNav" in panel "pnlLeft" on form
                    ' "MainForm", with node Tag "Orders", gives "tvNav.Orders", then
                    ' "pnlLeft.tvNav.Orders", then "MainForm.pnlLeft.tvNav.Orders". An unnamed
                    ' control adds its type name instead.
                    While Not ActiveCtrl Is Nothing
                        If key <> "" Then key = "." & key
                        If ActiveCtrl.Name <> "" Then
                            key = ActiveCtrl.Name & key
                        Else
                            key = ActiveCtrl.GetType.Name & key
                        End If
                        ActiveCtrl = ActiveCtrl.Parent
                    End While
                End If
                If EditMode Then
                    Dim frm As New Form_EditHelpMapping(key)
                    frm.Show()
                Else
                    Dim MapItem As MapItem
                    ' The lookup falls back to shorter key prefixes, so a mapping for a container
                    ' also covers its children. If HelpFile_Name was never set, Mapping is Nothing
                    ' and the exception is logged below.
                    MapItem = Mapping.FindMapItemById(key)
                    If MapItem IsNot Nothing Then MapItem.ShowHelp() : Exit Sub

                    Dim Helpfileinfo As New IO.FileInfo(DefaultHelpFile)
                    If Helpfileinfo.Exists Then
                        Help.ShowHelp(Nothing, Helpfileinfo.FullName)
                    Else
                        Logging.TraceWarning("Helpfile nicht gefunden: " & Helpfileinfo.FullName)
                    End If
                End If

            End If
        Catch ex As Exception
            Logging.TraceError(ex)
        End Try

    End Sub
End Class
End Namespace
