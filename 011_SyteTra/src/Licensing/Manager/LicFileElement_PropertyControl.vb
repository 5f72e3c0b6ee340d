Namespace Licensing.Manager
<System.ComponentModel.ToolboxItem(False)> _
Public Class LicFileElement_PropertyControl
    ''' <summary>
    ''' WithEvents lets the element's ValueChanged event reach the handler below, so the control
    ''' follows the element's later changes as well as the initial assignment.
    ''' </summary>
    Private WithEvents _LicFileElement As LicFileElement
    Public Overrides Property SelectetObject As Tree.I_TreeNodeBindable
        Get
            Return MyBase.SelectetObject
        End Get
        Set(value As Tree.I_TreeNodeBindable)
            ' The value must be a LicFileElement that is not Nothing, because SetView reads its
            ' ActiveMode right after the cast.
            LicFileElementBindingSource.DataSource = value
            _LicFileElement = CType(value, LicFileElement)
            SetView()
            MyBase.SelectetObject = value
        End Set
    End Property
    Public Sub SetView()

        ' Only Runtime mode makes the text box editable, and every other mode disables it.
        If _LicFileElement.ActiveMode <> LicFileElement.ActiveModes.Runtime Then
            RaysTextBox.Enabled = False
        Else
            RaysTextBox.Enabled = True
        End If
    End Sub

    Private Sub _LicFileElement_ValueChanged(ByVal MustPaint As Boolean) Handles _LicFileElement.ValueChanged
        ' MustPaint is ignored, so any value change re-applies the enabled state.
        SetView()
    End Sub

End Class
End Namespace
