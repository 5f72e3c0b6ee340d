''' <summary>
''' A dialog that lets the user bind one property of a given control to one column of a
''' BindingSource. Setting CollecionOfItems fills both trees with a placeholder node plus one node
''' per table, tagged with its BindingSource and holding child nodes tagged with DataColumns.
''' Setting Control trims the property list to names the control really has and preselects any
''' column already bound. The shared ShowDialog sets the collection before the control, because the
''' preselection searches tree nodes that exist only after the trees are filled. On OK it replaces
''' all of the control's bindings with a single binding built from the chosen column node.
''' </summary>
Public Class Form_DataBinding
    Public Property CollecionOfItems As Collection
        Get
            Return _CollecionOfItems
        End Get
        Set(ByVal value As Collection)
            _CollecionOfItems = value

            ' Both trees are rebuilt from the same collection, but only BS_TreeView supplies the
            ' binding when OK is pressed.
            RefreshBindgSourceTree(Me.BS_TreeView)
            RefreshBindgSourceTree(Me.DS_TreeView)
        End Set
    End Property
    Public Property Control As Control
        Get
            Return _Control
        End Get
        Set(ByVal value As Control)
            _Control = value


            Try

                Dim i As Integer
                ' The loop runs backwards so that RemoveAt(i) never shifts an item that has not
                ' been checked yet; with three items, removing index 2 leaves indexes 0 and 1 in
                ' place.
                For i = Me.BS_ComboBox.Items.Count - 1 To 0 Step -1
                    Try
                        Dim Info As System.Reflection.PropertyInfo

                        ' GetProperty looks the name up on the control's runtime type; a result of
                        ' Nothing means no such public property, so the name is dropped from the
                        ' list.
                        Info = _Control.GetType.GetProperty(Me.BS_ComboBox.Items(i))
                        If Info Is Nothing Then
                            Me.BS_ComboBox.Items.RemoveAt(i)
                        End If
                    Catch ex As Exception
                        Logging.TraceError(ex)
                    End Try
                Next
                ' Defaults to the first remaining property name, which an existing binding found
                ' below may replace.
                Me.BS_ComboBox.SelectedIndex = 0

                If _Control.GetType.GetProperty("DataSource") Is Nothing Then
                    Me.DS_TreeView.Visible = False
                Else
                    Me.DS_TreeView.Visible = True
                End If

                ' Each existing binding is matched by reference against the BindingSource tags of
                ' the table nodes; inside the matching table, the first column whose name equals
                ' the bound field is selected together with the bound property name.
                For Each Item As Binding In _Control.DataBindings
                    For Each Item2 As TreeNode In Me.BS_TreeView.Nodes
                        If Item2.Tag Is Item.DataSource Then
                            Item2.Expand()

                            For Each Item3 As TreeNode In Item2.Nodes
                                If Item3.Tag.ColumnName = Item.BindingMemberInfo.BindingField Then
                                    Me.BS_TreeView.SelectedNode = Item3
                                    Me.BS_ComboBox.SelectedItem = Item.PropertyName
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    Next

                Next
            Catch ex As Exception
                Logging.TraceError(ex)
            End Try
        End Set
    End Property
    Dim _CollecionOfItems As Collection
    Dim _Control As Control
    ' The node picked last, kept because Mono's TreeView falls back to its earlier selection when
    ' the dialog closes.
    Dim PickedNode As TreeNode

    Public Overloads Shared Function ShowDialog(ByVal Owner As Object, ByVal Control As Control, ByVal CollecionOfItems As Collection) As System.Windows.Forms.DialogResult

        Dim BS_Frm As New Form_DataBinding
        BS_Frm.CollecionOfItems = CollecionOfItems
        BS_Frm.Control = Control

        Dim Result As System.Windows.Forms.DialogResult = BS_Frm.ShowDialog(Owner)
        ' On anything but OK the control keeps its existing bindings unchanged.
        If Result <> Windows.Forms.DialogResult.OK Then
            BS_Frm.Dispose()
            Return Result

        End If

        ' Every binding is removed first, so pressing OK with the placeholder or a table node
        ' selected leaves the control with no bindings at all.
        BS_Frm.Control.DataBindings.Clear()

        Try
            ' The remembered node takes priority, and the tree's own selection is used only when
            ' no node was picked.
            Dim SelectedNode As TreeNode = If(BS_Frm.PickedNode, BS_Frm.BS_TreeView.SelectedNode)
            ' Only column nodes carry a DataColumn tag, and their parent table node carries the
            ' BindingSource.
            If TypeOf (SelectedNode.Tag) Is DataColumn Then
                Dim c As DataColumn = SelectedNode.Tag
                Dim bs As BindingSource = SelectedNode.Parent.Tag
                ' The combo text names the control property; for example, "Text" bound to column
                ' "Name" of bs.
                BS_Frm.Control.DataBindings.Add(BS_Frm.BS_ComboBox.Text, bs, c.ColumnName)
            End If

        Catch ex As Exception
            Logging.TraceError(ex)

        End Try


        BS_Frm.Dispose()
        Return Result
    End Function

    Private Sub RefreshBindgSourceTree(ByVal Tree As TreeView)
        ' The first node has no tag, so choosing it adds no binding.
        Tree.Nodes.Clear()
        Tree.Nodes.Add("Keine Zuweisung")
        If _CollecionOfItems Is Nothing Then
            Logging.TraceWarning("Keine Datenobjekte Vorhanden!")
            Return
        End If
        For Each Item As Object In _CollecionOfItems
            If TypeOf (Item) Is BindingSource Then
                Dim BS_Source As BindingSource = Item
                If Not BS_Source.DataSource Is Nothing Then
                    Dim DT As DataTable = Nothing
                    If TypeOf (BS_Source.DataSource) Is DataSet Then
                        Dim DS As DataSet = BS_Source.DataSource
                        ' For a DataSet the DataMember names the table; an empty DataMember takes
                        ' the first table.
                        If BS_Source.DataMember <> "" Then
                            DT = DS.Tables(BS_Source.DataMember)
                        Else
                            DT = DS.Tables(0)
                        End If
                    ElseIf TypeOf (BS_Source.DataSource) Is DataTable Then
                        Dim Source As Object = BS_Source.DataSource
                        If TypeOf (BS_Source.DataSource) Is DataTable Then
                            DT = BS_Source.DataSource
                        End If

                        If BS_Source.DataSource.GetType().BaseType().Equals(GetType(Type)) Then
                            Dim Memo As Object = Source.Memo1
                        End If


                    Else
                        Logging.TraceWarning("Unbekantes Object :" & Item.ToString)
                    End If

                    ' A source that yields no table gets no node in the tree.
                    If Not DT Is Nothing Then
                        Dim n As New TreeNode(DT.TableName)
                        For Each c As DataColumn In DT.Columns
                            Dim N2 As New TreeNode(c.ColumnName)
                            N2.Tag = c
                            n.Nodes.Add(N2)
                        Next
                        n.Tag = BS_Source
                        Tree.Nodes.Add(n)
                    End If

                End If
            End If
        Next
    End Sub

    Private Sub BS_TreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles BS_TreeView.AfterSelect
        PickedNode = e.Node
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BS_ComboBox.SelectedIndexChanged

    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult here is what lets the shared ShowDialog recognise OK and apply the
        ' binding.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
