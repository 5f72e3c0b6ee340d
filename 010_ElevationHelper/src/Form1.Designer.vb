<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Formdesigneren expliciet dispose() overschrijven om de componentlijst op te schonen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Vereist door de formuliersontwerper
    Private components As System.ComponentModel.IContainer

    'Opmerking: de volgende procedure is vereist door de formuliersontwerper
    'Kan worden gewijzigd met behulp van de formuliersontwerper.
    'Gebruik de code-editor niet om deze te wijzigen.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Form1"
    End Sub

End Class
