' Part of the Outlook stand-in: the window of an explorer. It shows the visible command bars as
' tool strips (redrawn when their controls change) and the contacts of the explorer's folder;
' clicking a button runs it, selecting contacts sets the explorer's selection.
Imports System.Windows.Forms
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook
    Friend Class ExplorerWindow
        Inherits Form
        Private ReadOnly explorer As Explorer
        Private ReadOnly bars As New Panel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly list As New ListBox With {.Dock = DockStyle.Fill, .SelectionMode = SelectionMode.MultiExtended, .DisplayMember = "FullName"}
        Private WithEvents timer As New Timer With {.Interval = 300}
        Private drawn As String

        Public Sub New(explorer As Explorer)
            Me.explorer = explorer
            Text = explorer.CurrentFolder.FolderPath & " - Outlook"
            Size = New Drawing.Size(900, 400)
            Controls.Add(list)
            Controls.Add(bars)
            ' The list is filled once when the window opens, so contacts saved afterwards do not
            ' show, whereas Outlook's view updates.
            list.Items.AddRange(explorer.CurrentFolder.Contents.ToArray())
            AddHandler list.SelectedIndexChanged, Sub()
                                                      explorer.ClearSelection()
                                                      For Each item In list.SelectedItems
                                                          explorer.AddToSelection(item)
                                                      Next
                                                  End Sub
            AddHandler Activated, Sub() explorer.OnActivate()
            AddHandler FormClosed, Sub() explorer.OnClose()
            timer.Start()
            timer_Tick(Nothing, Nothing)
        End Sub

        ''' <summary>Redraws the bars when a control was added, hidden or renamed.</summary>
        Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
            Dim visibleBars = explorer.CommandBars.Where(Function(b) b.Visible).ToList()
            Dim state = String.Join("|", visibleBars.SelectMany(Function(b) b.Controls).Select(Function(c) c.Caption & c.Visible))
            If state = drawn Then Return
            drawn = state
            bars.Controls.Clear()
            For Each bar In visibleBars
                Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .Text = bar.Name}
                For Each ctrl In bar.Controls.Where(Function(c) c.Visible)
                    If ctrl.BeginGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator)
                    ' Every visible control, combo boxes and popups included, becomes a plain
                    ' item; only a CommandBarButton reacts to a click, and a popup's own controls
                    ' are never shown, unlike Office's drop-downs.
                    Dim item = strip.Items.Add(ctrl.Caption)
                    item.ToolTipText = ctrl.TooltipText
                    Dim button = TryCast(ctrl, CommandBarButton)
                    If button IsNot Nothing Then AddHandler item.Click, Sub() button.Execute()
                Next
                bars.Controls.Add(strip)
            Next
        End Sub
    End Class
End Namespace
