Imports SyteTra
Public Class frmNewCubeLayout


    ''' <summary>
    ''' EventHandler resolves to the nested delegate below, so handlers receive a TS_OLAPCubeLayout
    ''' rather than sender and EventArgs.
    ''' </summary>
    Public Event NewCubeAdded As EventHandler

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The designer gives this button DialogResult OK, which modal callers read.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'und das Fenster schließen
        Me.Close()

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.HScroll = True
    End Sub

    Public Delegate Sub EventHandler(ByVal Cube As TS_OLAPCubeLayout)
End Class
