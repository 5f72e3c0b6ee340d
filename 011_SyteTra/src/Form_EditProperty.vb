' Dialog that shows the property editor of one tree item on its first tab and can put focus on a
' named control inside that editor. ShowDialog sets the tab caption and assigns TreeItem, whose
' setter builds and docks the editor. It then searches the tab's controls with GetControlList
' before showing the form. The wizard and the OK/Cancel buttons are set up only once the form is
' shown.
Imports SyteTra.Tree

Public Class Form_EditProperty
    Inherits TS_Dialog_Form


    Public Overrides Function WIZ_GetNextPage(ByRef Actual_Page As System.Windows.Forms.TabPage, ByRef Next_Page As System.Windows.Forms.TabPage, ByRef CanGoBack As Boolean) As System.Windows.Forms.TabPage
        Return MyBase.WIZ_GetNextPage(Actual_Page, Next_Page, CanGoBack)
    End Function

    Private Sub Form_SearchForTreeObject_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Wiz_Control = TS_TabControl1
        WIZ_Start()
        ButtonsVisible = ButtonStyles.OKCancel
    End Sub

    Private _TreeItem As I_TreeNodeBindable
    Public Property TreeItem() As I_TreeNodeBindable
        Get
            Return _TreeItem
        End Get
        Set(ByVal value As I_TreeNodeBindable)
            _TreeItem = value
            ' The item supplies its own editor control, so each item type decides what gets
            ' edited. The assigned item must not be Nothing.
            Dim contr As Property_Control = _TreeItem.CreatePropertyControl
            contr.SelectetObject = _TreeItem
            contr.Dock = DockStyle.Fill
            Me.TabPage1.Controls.Add(contr)
            Caption_ImageBox.Image = _TreeItem.Image1
            Caption_ImageBox.Visible = True
        End Set
    End Property

    Public Overloads Function ShowDialog(ByVal Titel As String, ByVal TreeItem As I_TreeNodeBindable, ByVal SelectedControlName As String) As DialogResult
        TabPage1.Text = Titel

        ' This assignment must come before the search, because the editor's controls are only in
        ' TabPage1 once the setter has run.
        Me.TreeItem = TreeItem
        For Each Item In GetControlList(TabPage1, True)
            ' The match is case-insensitive and compares the control's Name, not the list key.
            ' SelectedControlName must not be Nothing. If nothing matches, no control is selected.
            If Item.Value.Name.ToLower = SelectedControlName.ToLower Then
                Item.Value.Select()
                Exit For
            End If
        Next
        Return MyBase.ShowDialog
    End Function

    ''' <summary>
    ''' Depth-first walk in which each named control is added before its children, with a key like
    ''' "Name1  (System.Windows.Forms.TextBox)". An unnamed control is skipped together with
    ''' everything below it. The children of a UserControl are visited only when IncludeUserControl
    ''' is True. The ByRef list carries the results through the recursion.
    ''' </summary>
    Public Function GetControlList(ByVal ParentControl As Control, ByVal IncludeUserControl As Boolean, Optional ByRef List As List(Of KeyValuePair(Of String, Control)) = Nothing) As List(Of KeyValuePair(Of String, Control))
        If List Is Nothing Then
            List = New List(Of KeyValuePair(Of String, Control))
        End If
        If ParentControl Is Nothing Then Return List
        For Each Cntr As Control In ParentControl.Controls
            If Not Cntr.Name Is Nothing AndAlso Not Cntr.Name = "" Then

                List.Add(New KeyValuePair(Of String, Control)(Cntr.Name & "  (" & Cntr.GetType.ToString & ")", Cntr))
                If (IncludeUserControl) Or (Not TypeOf (Cntr) Is UserControl) Then
                    If Cntr.HasChildren Then
                        If Not Cntr.Name = "" Then
                            GetControlList(Cntr, IncludeUserControl, List)
                        End If
                    End If
                End If
            End If
        Next
        Return List
    End Function
End Class
