' A lookup control that shows one tree-node object, chosen by a key string, as its text and image
' in a text box and picture box; two tool-strip buttons pass their clicks on as events. Setting
' SelectedValue or ValueMember runs CalcText, which searches List for an item whose ValueMember
' property matches the key and updates the display and _SelectedItem. Setting SelectedItem works
' the other way: it reads the key from the node, assigns SelectedValue, and then raises
' PropertyChanged. Setting List does not refresh the display, so List should be filled before a
' key is assigned.
Imports System.ComponentModel


''' <summary>
''' Makes SelectedValue the property that simple data binding uses by default.
''' </summary>
<DefaultBindingProperty("SelectedValue")> _
Public Class TS_NodeObjectSelectionBox

    Implements INotifyPropertyChanged


    Public Event Goto_Clicked(ByVal Sender As Object, ByVal e As EventArgs)
    Public Event Search_Clicked(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Keeps the control as tall as its text box and the picture box square, whatever size the
    ''' container asks for.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        Me.Height = TextBox1.Height
        PictureBox1.Width = TextBox1.Height

        MyBase.OnSizeChanged(e)
    End Sub


    ''' <summary>
    ''' The event is re-raised with the control as sender, so handlers never see the inner button.
    ''' </summary>
    Private Sub GoTo_ToolStripButton_Click(sender As Object, e As EventArgs) Handles GoTo_ToolStripButton.Click
        RaiseEvent Goto_Clicked(Me, New EventArgs)
    End Sub
    Private Sub Select_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Select_ToolStripButton.Click
        RaiseEvent Search_Clicked(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Any enumerable. CalcText accepts items that implement I_TreeNodeBindable, or generic items
    ''' with a Value property holding one, such as dictionary pairs.
    ''' </summary>
    Private _List As Object

    Public Property List() As Object
        Get
            Return _List
        End Get
        Set(ByVal value As Object)
            _List = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, CalcText puts this text before the node text.
    ''' </summary>
    Private _SuffixText As String = ""
    Public Property SuffixText() As String
        Get
            Return _SuffixText
        End Get
        Set(ByVal value As String)
            _SuffixText = value
        End Set
    End Property
    

    Private _SelectedValue As String
    Public Property SelectedValue() As String
        Get
            Return _SelectedValue
        End Get
        Set(ByVal Value As String)
            _SelectedValue = Value
            CalcText()
        End Set
    End Property

    ''' <summary>
    ''' Name of the node property read by late binding through CallByName to get each node's key.
    ''' </summary>
    Private _ValueMember As String = "Name"
    Public Property ValueMember() As String
        Get
            Return _ValueMember
        End Get
        Set(ByVal Value As String)
            _ValueMember = Value
            CalcText()
        End Set
    End Property

    Private _SelectedItem As Tree.I_TreeNodeBindable
    Public Property SelectedItem() As Tree.I_TreeNodeBindable
        Get
            Return _SelectedItem
        End Get
        Set(ByVal Value As Tree.I_TreeNodeBindable)
            ' Nothing becomes an empty key, so CalcText shows "<keine Zuordnung>". On a match,
            ' CalcText replaces _SelectedItem with the list's own node.
            _SelectedItem = Value
            If _SelectedItem IsNot Nothing Then
                SelectedValue = CallByName(_SelectedItem, ValueMember, CallType.Get)
            Else
                SelectedValue = ""
            End If
            ' The change is announced under the name SelectedValue, after SelectedValue has been updated.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SelectedValue"))
        End Set
    End Property

    ''' <summary>
    ''' Compares keys without regard to case: a key "abc" matches an item whose Name is "ABC". The
    ''' first match wins and ends the method.
    ''' </summary>
    Sub CalcText()
        If _SelectedValue <> "" Then
            If _List IsNot Nothing Then
                Try
                    For Each item In _List
                        ' An item whose key read fails, for example a Nothing value reaching
                        ' ToUpper, is skipped silently.
                        Try
                            Dim tmp_type As Type = item.GetType
                            ' item.Value is late-bound, so it only works when Option Strict is
                            ' off.
                            If item.GetType.IsGenericType Then
                                ' KeyValuePair
                                If item.GetType.GetProperty("Value") IsNot Nothing Then
                                    If TypeOf (item.Value) Is Tree.I_TreeNodeBindable Then
                                        Dim tmp_Node As Tree.I_TreeNodeBindable = item.Value
                                        Dim tmp_PropVal As String = CallByName(tmp_Node, ValueMember, CallType.Get)
                                        If tmp_PropVal.ToUpper = _SelectedValue.ToUpper Then
                                            _SelectedItem = tmp_Node
                                            TextBox1.Text = SuffixText & tmp_Node.NodeText
                                            PictureBox1.Image = tmp_Node.Image1
                                            TextBox1.ForeColor = Color.Black
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            Else
                                If TypeOf (item) Is Tree.I_TreeNodeBindable Then
                                    Dim tmp_Node As Tree.I_TreeNodeBindable = item
                                    Dim tmp_PropVal As String = CallByName(tmp_Node, ValueMember, CallType.Get)
                                    If tmp_PropVal.ToUpper = _SelectedValue.ToUpper Then
                                        _SelectedItem = tmp_Node
                                        TextBox1.Text = SuffixText & tmp_Node.NodeText
                                        PictureBox1.Image = tmp_Node.Image1
                                        TextBox1.ForeColor = Color.Black
                                        Exit Sub
                                    End If
                                End If
                            End If

                        Catch ex As Exception

                        End Try
                    Next
                    ' Reached only when no item matched. _SelectedItem keeps its previous value.
                    PictureBox1.Image = My.Resources.Error_Image
                    TextBox1.Text = "[" & _SelectedValue & "] nicht gefunden!"
                    TextBox1.ForeColor = Color.Gray
                Catch ex As Exception
                    PictureBox1.Image = My.Resources.Error_Image
                    TextBox1.Text = "<Fehler>"
                    TextBox1.ForeColor = Color.Gray
                End Try
            Else
                ' A key is set but no List is assigned.
                PictureBox1.Image = My.Resources.Error_Image
                TextBox1.Text = "<Leer>"
                TextBox1.ForeColor = Color.Gray
            End If
        Else
            ' Nothing compares equal to "" in VB, so a Nothing key lands here too.
            PictureBox1.Image = Nothing
            TextBox1.Text = "<keine Zuordnung>"
            TextBox1.ForeColor = Color.Gray
        End If
    End Sub

#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' Only the SelectedItem setter raises this event, always naming SelectedValue.
    ''' </summary>
    Public Event PropertyChanged(ByVal Sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
#End Region

End Class
