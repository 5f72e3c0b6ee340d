<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_EditProperty
    Inherits SyteTra.TS_Dialog_Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TS_TabControl1 = New SyteTra.TS_TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        CType(Me.Caption_ImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TS_TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TS_TabControl1
        '
        Me.TS_TabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.TS_TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TS_TabControl1.Controls.Add(Me.TabPage1)
        Me.TS_TabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TS_TabControl1.Location = New System.Drawing.Point(1, 44)
        Me.TS_TabControl1.Name = "TS_TabControl1"
        Me.TS_TabControl1.SelectedIndex = 0
        Me.TS_TabControl1.Size = New System.Drawing.Size(495, 230)
        Me.TS_TabControl1.TabIndex = 4
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(487, 204)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Form_EditProperty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 318)
        Me.Controls.Add(Me.TS_TabControl1)
        Me.Name = "Form_EditProperty"
        Me.Text = "Bearbeiten"
        Me.Wiz_Control = Me.TS_TabControl1
        Me.Controls.SetChildIndex(Me.TS_TabControl1, 0)
        CType(Me.Caption_ImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TS_TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TS_TabControl1 As SyteTra.TS_TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
End Class
