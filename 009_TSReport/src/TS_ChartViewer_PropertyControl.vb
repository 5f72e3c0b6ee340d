''' <summary>
''' Editor for a TS_ChartViewer: switches its designer button, sets the data member and runs the
''' chart designer or a reload.
''' </summary>
<System.ComponentModel.ToolboxItem(False)>
Public Class TS_ChartViewer_PropertyControl

    Private _CV As TS_ChartViewer

    Public Sub New(ByVal c As TS_ChartViewer)
        InitializeComponent()
        _CV = c
        chkShowDesigner.Checked = _CV.ShowDesigner
        txtDataMember.Text = _CV.DataMember
    End Sub

    Private Sub chkShowDesigner_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowDesigner.CheckedChanged
        _CV.ShowDesigner = chkShowDesigner.Checked
    End Sub

    Private Sub txtDataMember_Validated(sender As Object, e As EventArgs) Handles txtDataMember.Validated
        _CV.DataMember = txtDataMember.Text
    End Sub

    Private Sub btnDesigner_Click(sender As Object, e As EventArgs) Handles btnDesigner.Click
        _CV.RunDesigner()
    End Sub

    Private Sub btnReload_Click(sender As Object, e As EventArgs) Handles btnReload.Click
        _CV.Reload()
    End Sub
End Class
