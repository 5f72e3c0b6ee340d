' Wraps one Outlook Explorer window and builds a toolbar for it through a single EldetiaBar. The
' constructor adds the wrapper to a shared list. Create_Bars then picks the bar: the full toolbar
' when the add-in is active, otherwise a pre-start bar given OutAddIn.StartDelay. When the
' Explorer raises Close, the wrapper disposes itself, which takes it out of the shared list and
' drops its Explorer reference.
Imports SyteTra
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class Outlook_Explorer
    Implements IDisposable
    Private WithEvents _Explorer As Microsoft.Office.Interop.Outlook.Explorer
    ''' <summary>
    ''' Holds every wrapper the constructor has made. An entry leaves only through Dispose while its
    ''' Explorer reference is still set.
    ''' </summary>
    Public Shared ExplorerList As New List(Of Outlook_Explorer)

    Public ReadOnly Property Explorer As Microsoft.Office.Interop.Outlook.Explorer
        Get
            Return Me._Explorer
        End Get
    End Property

    Public Sub New(ByVal Explorer As Microsoft.Office.Interop.Outlook.Explorer)
        MyBase.New()
        Me._Explorer = Explorer
        ' Registration happens during construction, so a wrapper is in the list before any bar is
        ' created for it.
        ExplorerList.Add(Me)
    End Sub

    Private TS_Bar As EldetiaBar

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' disposedValue turns a second call into a no-op, so the wrapper cannot be removed twice.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Removal depends on the Explorer reference still being held, and clearing that
                ' reference just after keeps it from running again.
                If Me._Explorer IsNot Nothing Then
                    ExplorerList.Remove(Me)
                End If
                Me._Explorer = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Sub _Explorer_Activate() Handles _Explorer.Activate

    End Sub

    Public Sub Create_Bars()
        ' The same call covers both start modes, and both branches go through the one shared
        ' TS_Bar.
        If OutAddIn.AddInActive Then
            Me.Create_TSBar()
        Else
            'PreStart Bar
            Me.Create_PreStartBar(OutAddIn.StartDelay)
        End If
    End Sub

    Public Sub Create_PreStartBar(ByVal StartDelay As Integer)
        ' Created once and reused, so the countdown bar and the later toolbar share one
        ' EldetiaBar.
        If Me.TS_Bar Is Nothing Then
            Me.TS_Bar = New EldetiaBar
        End If

        TS_Bar.CreatePreStartBar("", Me._Explorer, StartDelay)
    End Sub

    Public Sub Create_TSBar()
        ' This can reuse an EldetiaBar that was first built for the pre-start bar.
        If Me.TS_Bar Is Nothing Then
            Me.TS_Bar = New EldetiaBar
        End If

        TS_Bar.CreateEldeTiaBar("", Me._Explorer)
    End Sub

    Private Sub _Explorer_BeforeFolderSwitch(ByVal NewFolder As Object, ByRef Cancel As Boolean) Handles _Explorer.BeforeFolderSwitch
    End Sub

    Private Sub _Explorer_BeforeViewSwitch(ByVal NewView As Object, ByRef Cancel As Boolean) Handles _Explorer.BeforeViewSwitch
    End Sub


    ''' <summary>
    ''' Closing the window disposes the wrapper, so the Explorer property returns Nothing
    ''' afterwards.
    ''' </summary>
    Private Sub _Explorer_Close() Handles _Explorer.Close
        Me.Dispose()
    End Sub

    Private Sub _Explorer_Deactivate() Handles _Explorer.Deactivate

    End Sub


    Private Sub _Explorer_FolderSwitch() Handles _Explorer.FolderSwitch
    End Sub

    Private Sub _Explorer_SelectionChange() Handles _Explorer.SelectionChange
    End Sub

    Private Sub _Explorer_ViewSwitch() Handles _Explorer.ViewSwitch
    End Sub

End Class
