Imports SyteTra.ABC_Support

''' <summary>
''' Lets a borderless-style form be resized by dragging within 5 px of its edges and corners, and
''' moved by dragging MoveControl. Both operations share loc as the drag anchor in client
''' coordinates.
''' </summary>
Public Class FormMover
  Implements IDisposable

  ''' <summary>
  ''' Both are assigned in the constructor and set to Nothing in Dispose, which FormClosed triggers.
  ''' </summary>
  Private WithEvents m_Form As Form
  Private WithEvents MoveControl As Control
  ''' <summary>
  ''' Resize codes: 1 left, 2 right, 3 top, 4 bottom, 5 bottom-right, 6 bottom-left, 7 top-left, 0
  ''' none.
  ''' </summary>
  Private SizeNb As Integer
  Private SizePos As Size
  Private LocPos As Point
  Private isSizing, isMoving As Boolean
  Private loc As New Point


  Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles m_Form.FormClosed
    Dispose()
  End Sub

  Private Sub m_Form_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_Form.MouseLeave
    m_Form.Cursor = Cursors.Default
  End Sub

#Region "Form Moving"


  Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Form.MouseMove
    ' With no button pressed, the pointer is only hit-tested to pick the cursor and SizeNb.
    ' Corners are checked before edges.
    If e.Button = MouseButtons.None Then

      If e.X > (m_Form.Width - 5) And e.Y > (m_Form.Height - 5) Then
        m_Form.Cursor = Cursors.SizeNWSE
        SizeNb = 5
      ElseIf e.X < 5 And e.Y > (m_Form.Height - 5) Then
        m_Form.Cursor = Cursors.SizeNESW
        SizeNb = 6
      ElseIf e.X < 5 And e.Y < 5 Then
        m_Form.Cursor = Cursors.SizeNWSE
        SizeNb = 7
      ElseIf e.X < 5 Then
        m_Form.Cursor = Cursors.SizeWE
        SizeNb = 1
      ElseIf e.X > (m_Form.Width - 5) Then
        m_Form.Cursor = Cursors.SizeWE
        SizeNb = 2
      ElseIf e.Y < 5 Then
        m_Form.Cursor = Cursors.SizeNS
        SizeNb = 3
      ElseIf e.Y > (m_Form.Height - 5) Then
        m_Form.Cursor = Cursors.SizeNS
        SizeNb = 4
      Else
        m_Form.Cursor = Cursors.Default
        SizeNb = 0
      End If
      isSizing = False

    ElseIf e.Button = MouseButtons.Left Then

      ' The first left-button move over an edge only records the anchor. Later moves resize the
      ' form.
      If Not isSizing And SizeNb > 0 Then
        loc.X = e.X
        loc.Y = e.Y
        isSizing = True
      Else
        m_Form.SuspendLayout()
        Select Case SizeNb
          Case 1
            ' The anchor is not updated here because the left edge moves along with the mouse, so
            ' e.X stays relative to the old anchor.
            m_Form.Left = m_Form.Left + (e.X - loc.X)
            m_Form.Width = m_Form.Width - (e.X - loc.X)
          Case 2
            m_Form.Width = m_Form.Width + (e.X - loc.X)
            ' The right edge does not move the form, so the anchor must follow the mouse. For
            ' example, with the anchor at 300 and the mouse at 310, the width grows by 10 and the
            ' anchor becomes 310.
            loc.X = e.X
            loc.Y = e.Y
          Case 3
            m_Form.Top = m_Form.Top + (e.Y - loc.Y)
            m_Form.Height = m_Form.Height - (e.Y - loc.Y)
          Case 4
            m_Form.Height = m_Form.Height + (e.Y - loc.Y)
            loc.X = e.X
            loc.Y = e.Y
          Case 5
            m_Form.Height = m_Form.Height + (e.Y - loc.Y)
            m_Form.Width = m_Form.Width + (e.X - loc.X)
            loc.X = e.X
            loc.Y = e.Y
          Case 6
            m_Form.Height = m_Form.Height + (e.Y - loc.Y)
            m_Form.Left = m_Form.Left + (e.X - loc.X)
            m_Form.Width = m_Form.Width - (e.X - loc.X)
            ' Only Y is re-anchored, because the left edge moves with the mouse while the bottom
            ' edge does not.
            loc.Y = e.Y
          Case 7
            m_Form.Left = m_Form.Left + (e.X - loc.X)
            m_Form.Width = m_Form.Width - (e.X - loc.X)
            m_Form.Top = m_Form.Top + (e.Y - loc.Y)
            m_Form.Height = m_Form.Height - (e.Y - loc.Y)
        End Select

      End If

    End If
    m_Form.ResumeLayout()
  End Sub

#End Region


#Region "Form Moving"

  Private Sub MoveControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveControl.MouseMove


    If e.Button = MouseButtons.Left Then

      ' The first drag move records the anchor. After that the form is shifted by the delta, which
      ' stays valid because the control moves with the form.
      If Not isMoving Then
        isMoving = True
        loc.X = e.X
        loc.Y = e.Y
      Else
        m_Form.Cursor = Cursors.NoMove2D
        m_Form.Top = m_Form.Top + (e.Y - loc.Y)
        m_Form.Left = m_Form.Left + (e.X - loc.X)
      End If
    Else
      ' Any move without the left button ends the drag.
      isMoving = False
      m_Form.Cursor = Cursors.Default
    End If
  End Sub

#End Region

  Public Sub New(ByVal Form As Form, ByVal MoveControl As Control)
    m_Form = Form
    Me.MoveControl = MoveControl
  End Sub


#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If

      ' Assigning Nothing to a WithEvents field detaches its handlers.
      m_Form = Nothing
      MoveControl = Nothing
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
