Partial Class TS_DateTimePicker

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'TS_DateTimePicker
        '
        Me.ResumeLayout(False)

    End Sub

End Class
