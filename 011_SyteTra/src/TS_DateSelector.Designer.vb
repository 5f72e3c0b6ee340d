<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_DateSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.Type_ComboBox = New System.Windows.Forms.ComboBox
        Me.SubValue_ComboBox = New System.Windows.Forms.ComboBox
        Me.Date_DateTimePicker = New System.Windows.Forms.DateTimePicker
        Me.Time_DateTimePicker = New System.Windows.Forms.DateTimePicker
        Me.SuspendLayout()
        '
        'Type_ComboBox
        '
        Me.Type_ComboBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.Type_ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Type_ComboBox.FormattingEnabled = True
        Me.Type_ComboBox.Location = New System.Drawing.Point(0, 0)
        Me.Type_ComboBox.Name = "Type_ComboBox"
        Me.Type_ComboBox.Size = New System.Drawing.Size(118, 21)
        Me.Type_ComboBox.TabIndex = 0
        '
        'SubValue_ComboBox
        '
        Me.SubValue_ComboBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.SubValue_ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SubValue_ComboBox.FormattingEnabled = True
        Me.SubValue_ComboBox.Location = New System.Drawing.Point(118, 0)
        Me.SubValue_ComboBox.Name = "SubValue_ComboBox"
        Me.SubValue_ComboBox.Size = New System.Drawing.Size(91, 21)
        Me.SubValue_ComboBox.TabIndex = 1
        '
        'Date_DateTimePicker
        '
        Me.Date_DateTimePicker.CustomFormat = "dd.MM.yyyy"
        Me.Date_DateTimePicker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Date_DateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.Date_DateTimePicker.Location = New System.Drawing.Point(209, 0)
        Me.Date_DateTimePicker.Name = "Date_DateTimePicker"
        Me.Date_DateTimePicker.Size = New System.Drawing.Size(97, 20)
        Me.Date_DateTimePicker.TabIndex = 3
        '
        'Time_DateTimePicker
        '
        Me.Time_DateTimePicker.Dock = System.Windows.Forms.DockStyle.Right
        Me.Time_DateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.Time_DateTimePicker.Location = New System.Drawing.Point(306, 0)
        Me.Time_DateTimePicker.Name = "Time_DateTimePicker"
        Me.Time_DateTimePicker.ShowUpDown = True
        Me.Time_DateTimePicker.Size = New System.Drawing.Size(65, 20)
        Me.Time_DateTimePicker.TabIndex = 4
        Me.Time_DateTimePicker.Visible = False
        '
        'TS_DateSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Date_DateTimePicker)
        Me.Controls.Add(Me.Time_DateTimePicker)
        Me.Controls.Add(Me.SubValue_ComboBox)
        Me.Controls.Add(Me.Type_ComboBox)
        Me.Name = "TS_DateSelector"
        Me.Size = New System.Drawing.Size(371, 22)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Type_ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SubValue_ComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Date_DateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents Time_DateTimePicker As System.Windows.Forms.DateTimePicker

End Class
