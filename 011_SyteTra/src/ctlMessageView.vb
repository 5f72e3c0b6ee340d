''' <summary>
''' A detail view and tree node for log trace messages. c_MessageNode wraps one TraceMessage as a
''' tree node: the message level picks its icon, and its text is the time with milliseconds plus the
''' start of the node text. When the node is activated it passes itself to a ctlMessageView, which
''' fills a header label and a text box. The text box shows the date, title, message text, any
''' exception details, and the gap to the previous sibling's message. The view is created on first
''' use unless one is passed in, so several nodes can share one view.
''' </summary>
Public Class ctlMessageView
    Private _Node As c_MessageNode

    Public Property Node() As c_MessageNode
        Get
            Return _Node
        End Get
        Set(ByVal value As c_MessageNode)
            _Node = value

            ' Any exception leaves the text box as it was, since it is assigned only at the end.
            Try
                Dim s2 As String = ""
                With value.Message
                    ' Milliseconds are appended padded to three digits, so 5 ms shows as ".005".
                    Me.Label1.Text = .CreateDate & "." & .CreateDate.Millisecond.ToString("000") & " " & .Titel
                    Me.Label1.Image = Node.Image
                    s2 &= .CreateDate.ToString & "." & .CreateDate.Millisecond.ToString("000") & " " & ControlChars.CrLf & .Titel & ControlChars.CrLf & ControlChars.CrLf
                    s2 &= .MessageText & ControlChars.CrLf & ControlChars.CrLf

                    If .Exception IsNot Nothing Then
                        s2 &= "Fehlerprotokoll:" & ControlChars.CrLf & ControlChars.CrLf
                        s2 &= .Exception.Message & ControlChars.CrLf & ControlChars.CrLf
                        s2 &= .Exception.ToString & ControlChars.CrLf & ControlChars.CrLf
                    End If
                    ' The gap is shown only when the previous sibling carries a c_MessageNode. A
                    ' message at .250 s after one at .100 s gives 150 ms.
                    Dim tn As TreeNode = Node.TreeNode.PrevNode
                    If tn IsNot Nothing Then
                        If TypeOf tn.Tag Is c_MessageNode Then
                            Dim x As c_MessageNode = CType(tn.Tag, c_MessageNode)
                            s2 &= "Zeitraum zur vorherigen Meldung: " & (.CreateDate - x.Message.CreateDate).TotalMilliseconds & " ms" & ControlChars.CrLf & ControlChars.CrLf
                        End If


                    End If
                End With

                Me.TextBox1.Text = s2

            Catch ex As Exception

            End Try


        End Set
    End Property

    Public Sub Leave()

    End Sub
End Class


Public Class c_MessageNode
    Inherits Tree.TS_Node

    ''' <summary>
    ''' Creates a view on first access when none was given to the constructor.
    ''' </summary>
    Public Property Ctl() As ctlMessageView
        Get
            If _Ctl Is Nothing Then
                _Ctl = New ctlMessageView
            End If
            Return _Ctl
        End Get
        Set(ByVal value As ctlMessageView)
            _Ctl = value
        End Set
    End Property
    Private _Ctl As ctlMessageView

    Public Message As SyteTra.Log.TraceMessage
    Public Overrides Sub SubNodes(ByVal NodeList As System.Collections.Generic.List(Of SyteTra.Tree.TS_Node))
        NodeList = New System.Collections.Generic.List(Of SyteTra.Tree.TS_Node)
        MyBase.SubNodes(NodeList)

    End Sub

    ''' <summary>
    ''' Shows this node's message in the view.
    ''' </summary>
    Public Overrides Sub Activate(ByVal Control As Object)
        Ctl.Node = Me
    End Sub

    Public Overrides Sub SubNodesExists(ByVal SubNodes As Boolean)
        SubNodes = False
    End Sub

    Public Overrides Function ControlName() As String
        Return "Trace_Information"
    End Function

    Public Overrides Function CreateControl() As Object
        Return Ctl
    End Function


    Public Overrides Function GetContextMenuStrip() As System.Windows.Forms.ContextMenuStrip
        Return Nothing
    End Function

    Public Overrides Function GetListView() As System.Windows.Forms.ListView
        Return Nothing

    End Function

    Public Overrides Function SetDBObject(ByVal DBObject As Object) As Object
        Return Nothing  'Dieser Knoten hat kein DB Object
    End Function
    Public Sub New(ByVal Ctl As ctlMessageView, ByVal Message As SyteTra.Log.TraceMessage)
        ' A Nothing message returns at once and leaves every field unset.
        If Message Is Nothing Then Exit Sub
        Me.Message = Message
        Me.Ctl = Ctl
        With Message
            Me.Key = .CreateDate
            Select Case .Level
                Case TraceLevel.Error
                    Me.Image = My.Resources.Error_Image

                Case TraceLevel.Warning
                    Me.Image = My.Resources.Warning

                Case TraceLevel.Info
                    Me.Image = My.Resources.Information

                Case Else
                    Me.Image = My.Resources.Log
            End Select

            ' Long time string in the current culture, three-digit milliseconds, then at most 200
            ' characters of NodeText; Left returns shorter strings whole.
            Me.Text = .CreateDate.ToLongTimeString & "." & .CreateDate.Millisecond.ToString("000") & " " & Left(.NodeText, 200)

        End With
    End Sub

    Public Overrides Function NodeLeave() As String
        Return Nothing
    End Function

    Public Overrides Sub BeforeDraw()
    End Sub

End Class
