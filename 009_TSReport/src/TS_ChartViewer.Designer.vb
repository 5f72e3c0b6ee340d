<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TS_ChartViewer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TS_ChartViewer))
        Me.ChartViewer1 = New PerpetuumSoft.Charts.Windows.Forms.ChartViewer()
        Me.ChartDataSource1 = New PerpetuumSoft.Charts.Windows.Forms.ChartDataSource(Me.components)
        Me.SuspendLayout()
        '
        'ChartViewer1
        '
        Me.ChartViewer1.ChartStream = resources.GetString("ChartViewer1.ChartStream")
        Me.ChartViewer1.DataSources.AddRange(New PerpetuumSoft.Charts.Windows.Forms.ChartDataSource() {Me.ChartDataSource1})
        Me.ChartViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartViewer1.Location = New System.Drawing.Point(0, 0)
        Me.ChartViewer1.Name = "ChartViewer1"
        Me.ChartViewer1.Size = New System.Drawing.Size(565, 294)
        Me.ChartViewer1.TabIndex = 11
        '
        'ChartDataSource1
        '
        Me.ChartDataSource1.DataSourceName = "QueueInfos"
        '
        'TS_ChartViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ChartViewer1)
        Me.Name = "TS_ChartViewer"
        Me.Size = New System.Drawing.Size(565, 294)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ChartViewer1 As PerpetuumSoft.Charts.Windows.Forms.ChartViewer
    Friend WithEvents ChartDataSource1 As PerpetuumSoft.Charts.Windows.Forms.ChartDataSource

End Class
