Namespace Print
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SelectPrinterDialog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	#Region "Windows Form Designer generated code"

	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.ListBoxPrinter = New System.Windows.Forms.ListBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.ButtonCancel = New System.Windows.Forms.Button()
		Me.ButtonOk = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		' 
		' ListBoxPrinter
		' 
		Me.ListBoxPrinter.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
		Me.ListBoxPrinter.FormattingEnabled = True
		Me.ListBoxPrinter.Location = New System.Drawing.Point(12, 25)
		Me.ListBoxPrinter.Name = "ListBoxPrinter"
		Me.ListBoxPrinter.Size = New System.Drawing.Size(268, 199)
		Me.ListBoxPrinter.TabIndex = 0
		' 
		' Label1
		' 
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(12, 9)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(109, 13)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Bitte Drucker wählen:"
		' 
		' ButtonCancel
		' 
		Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.ButtonCancel.Location = New System.Drawing.Point(143, 233)
		Me.ButtonCancel.Name = "ButtonCancel"
		Me.ButtonCancel.Size = New System.Drawing.Size(71, 21)
		Me.ButtonCancel.TabIndex = 2
		Me.ButtonCancel.Text = "Abbrechen"
		Me.ButtonCancel.UseVisualStyleBackColor = True
		' 
		' ButtonOk
		' 
		Me.ButtonOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.ButtonOk.Location = New System.Drawing.Point(220, 233)
		Me.ButtonOk.Name = "ButtonOk"
		Me.ButtonOk.Size = New System.Drawing.Size(60, 21)
		Me.ButtonOk.TabIndex = 3
		Me.ButtonOk.Text = "Ok"
		Me.ButtonOk.UseVisualStyleBackColor = True
		' 
		' SelectPrinterDialog
		' 
		Me.AcceptButton = Me.ButtonOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.ButtonCancel
		Me.ClientSize = New System.Drawing.Size(292, 266)
		Me.Controls.Add(Me.ButtonOk)
		Me.Controls.Add(Me.ButtonCancel)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ListBoxPrinter)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
		Me.Name = "SelectPrinterDialog"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Verfügbare Drucker"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	#End Region

	Friend WithEvents ListBoxPrinter As System.Windows.Forms.ListBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents ButtonCancel As System.Windows.Forms.Button
	Friend WithEvents ButtonOk As System.Windows.Forms.Button
End Class
End Namespace
