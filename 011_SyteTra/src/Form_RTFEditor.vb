''' <summary>
''' A form exposing its text manager's RichTextBox as rtf, attaching a FormSettingSaver keyed
''' "RTF_Editor" on load.
''' </summary>
Public Class Form_RTFEditor
  Public ReadOnly Property rtf As RichTextBox
    Get
      Return TS_RTF_Textmanager1.RTF_Box
    End Get
  End Property


  Private Sub Form_RTFEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim StoreFormSetting = New FormSettingSaver(Me, "RTF_Editor")

  End Sub
End Class
