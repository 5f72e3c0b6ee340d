''' <summary>
''' Window listing the trace messages of Logging: one tree node per message (c_MessageNode), the
''' selected one shown in a ctlMessageView. One window at a time; Logging hands each new message
''' to it while it is open.
''' </summary>
Public Class Form_TraceViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The open viewer, or Nothing.
    ''' </summary>
    Public Shared Form As Form_TraceViewer

    Private WithEvents Tree As New TreeView
    Private View As New ctlMessageView
    Private Split As New SplitContainer

    Public Sub New()
        Me.Size = New Size(1000, 600)
        Tree.Dock = DockStyle.Fill
        Tree.HideSelection = False
        View.Dock = DockStyle.Fill
        Split.Dock = DockStyle.Fill
        Split.Panel1.Controls.Add(Tree)
        Split.Panel2.Controls.Add(View)
        Me.Controls.Add(Split)
        Split.SplitterDistance = 400
    End Sub

    ''' <summary>
    ''' Opens the viewer (or brings the open one to the front) with all messages logged so far.
    ''' </summary>
    Public Overloads Shared Sub Show(ByVal Titel As String)
        If Form Is Nothing OrElse Form.IsDisposed Then
            Dim Viewer As New Form_TraceViewer
            Viewer.Text = Titel & " - Trace"
            Form = Viewer
            For Each Message As Log.TraceMessage In Logging.ListOfMessages.ToArray
                Viewer.AddNode(Message)
            Next
            Viewer.Show()
        Else
            Form.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Adds a message to the open viewer; safe from any thread.
    ''' </summary>
    Public Shared Sub AddMessage(ByVal Message As Log.TraceMessage)
        Dim Viewer As Form_TraceViewer = Form
        If Viewer Is Nothing OrElse Viewer.IsDisposed OrElse Not Viewer.IsHandleCreated Then Exit Sub
        If Viewer.InvokeRequired Then
            Viewer.BeginInvoke(New Action(Of Log.TraceMessage)(AddressOf Viewer.AddNode), Message)
        Else
            Viewer.AddNode(Message)
        End If
    End Sub

    Private Sub AddNode(ByVal Message As Log.TraceMessage)
        If Message Is Nothing Then Exit Sub
        Dim Node As New c_MessageNode(View, Message)
        Node.TreeNode = New TreeNode(Node.Text)
        Node.TreeNode.Tag = Node
        Tree.Nodes.Add(Node.TreeNode)
    End Sub

    Private Sub Tree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles Tree.AfterSelect
        If TypeOf e.Node.Tag Is c_MessageNode Then CType(e.Node.Tag, c_MessageNode).Activate(View)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Form Is Me Then Form = Nothing
        MyBase.OnFormClosed(e)
    End Sub
End Class
