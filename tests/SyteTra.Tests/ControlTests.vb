Imports SyteTra
Imports Bitmap = System.Drawing.Bitmap
Imports Color = System.Drawing.Color
Imports DataTable = System.Data.DataTable
Imports Point = System.Drawing.Point
Imports Rectangle = System.Drawing.Rectangle
Imports Size = System.Drawing.Size

''' <summary>
''' The custom controls, pop-ups and tray notices of the base library, used as a form of a caller
''' uses them.
''' </summary>
Public Class ControlTests

    ''' <summary>Calls the protected On... handler of Target, as the user's input would.</summary>
    Private Shared Sub Raise(Target As Control, Handler As String, e As EventArgs)
        ' GetMethod searches the runtime type and its bases for a non-public instance method of
        ' that name; if there is none, Method is Nothing and Invoke throws.
        Dim Method = Target.GetType().GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Method.Invoke(Target, {e})
    End Sub

    ''' <summary>Hands Target a window message, as the system would.</summary>
    Private Shared Sub Send(Target As Control, Msg As Integer, WParam As IntPtr, LParam As IntPtr)
        ' Reading Handle creates the window if needed; WndProc is called directly, so the message
        ' passes through the control's own handling without the message queue, and changes the
        ' handler makes to the message are not read back.
        Dim Args As Object() = {System.Windows.Forms.Message.Create(Target.Handle, Msg, WParam, LParam)}
        Target.GetType().GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, Args)
    End Sub

    ''' <summary>A shown window at the top left of the screen holding Controls.</summary>
    Private Shared Function NewForm(ParamArray Controls As Control()) As Form
        ' A fixed position at the screen origin and a fixed size keep layout and PointToScreen
        ' results the same between runs; pumping lets the form finish showing before the test
        ' acts.
        Dim F As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .Size = New Size(500, 400)}
        F.Controls.AddRange(Controls)
        F.Show()
        UITests.Pump(50)
        Return F
    End Function

    Private Shared Function Find(Of T As Control)(Parent As Control, Name As String) As T
        ' Searches all descendants; with no match the index throws, and a control of another type
        ' makes the cast throw.
        Return CType(Parent.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>
    ''' A bitmap of one solid colour, so pixels drawn from it can be recognised by that colour.
    ''' </summary>
    Private Shared Function Filled(Width As Integer, Height As Integer, Colour As Color) As Bitmap
        Dim Image As New Bitmap(Width, Height)
        Using G = System.Drawing.Graphics.FromImage(Image)
            G.Clear(Colour)
        End Using
        Return Image
    End Function

    Private Shared Function NewTable(Column As String, ColumnType As Type, ParamArray Values As Object()) As DataTable
        Dim Table As New DataTable
        Table.Columns.Add(Column, ColumnType)
        For Each Value In Values
            Table.Rows.Add(Value)
        Next
        ' AcceptChanges marks the rows unchanged, so their values count as the stored originals
        ' that bound controls compare against.
        Table.AcceptChanges()
        Return Table
    End Function

#Region "Buttons and input fields"
    <Fact>
    Public Sub ClickOnceButtonStaysDisabledUntilItsModeIsReset()
        ' ClickOnce disables the button after its first click, until a reset of the same mode.
        Dim Save As New TS_Button With {.Text = "Speichern", .ClickOnce = TS_Button.enClickOnceMode.ResetOnRecordChanged}
        Dim Panel As New Panel
        ' The button sits inside a panel, so the reset has to reach nested controls.
        Panel.Controls.Add(Save)
        Using F = NewForm(Panel)
            Dim Clicks = 0
            AddHandler Save.Click, Sub() Clicks += 1
            Save.PerformClick()
            ' The second click is swallowed because the button is now disabled.
            Save.PerformClick()
            Assert.Equal(1, Clicks)

            ' A reset for another mode leaves the button disabled.
            TS_Button.ResetTSButtonsClickOnce(F, TS_Button.enClickOnceMode.ResetOnInitScript)
            Assert.False(Save.Enabled)
            TS_Button.ResetTSButtonsClickOnce(F, TS_Button.enClickOnceMode.ResetOnRecordChanged)
            Assert.True(Save.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BoundCheckBoxWritesItsTrueAndFalseValues()
        ' The row starts with FalseValue, so the box starts unchecked.
        Dim Table = NewTable("Aktiv", GetType(String), "N")
        Dim Source As New BindingSource(Table, "")
        Dim Box As New TS_CheckBox With {.TrueValue = "J", .FalseValue = "N"}
        Box.DataBindings.Add("Value", Source, "Aktiv")
        Using F = NewForm(Box)
            Assert.False(Box.Checked)
            ' A click toggles the box and writes TrueValue through the binding straight into the
            ' row.
            Raise(Box, "OnClick", EventArgs.Empty)
            Assert.Equal("J", Table.Rows(0)("Aktiv"))
            Assert.Equal("J", Box.Value)

            ' While read-only, a click changes neither the box nor the row.
            Box.ReadOnly = True
            Raise(Box, "OnClick", EventArgs.Empty)
            Assert.True(Box.Checked)
            Assert.Equal("J", Table.Rows(0)("Aktiv"))
        End Using
    End Sub

    <Fact>
    Public Sub ComboBoxLetsADropDownOpeningHandlerCancelTheList()
        Dim Combo As New TS_ComboBox
        Combo.Items.AddRange({"Eins", "Zwei"})
        Using F = NewForm(Combo)
            Dim Opening = 0
            AddHandler Combo.DropDownOpening, Sub(s, e)
                                                  Opening += 1
                                                  e.Cancel = True
                                              End Sub
            ' The notification Windows reflects to the combo box when its list opens (Mono's
            ' combo box sends none).
            Send(Combo, TS_ComboBox.WM_REFLECT + TS_ComboBox.WM_COMMAND, New IntPtr(TS_ComboBox.CBN_DROPDOWN << 16), IntPtr.Zero)
            ' With the notification cancelled, opening the list does not stick: after pumping it
            ' is closed again, and the handler ran once.
            Combo.DroppedDown = True
            UITests.Pump(200)
            Assert.Equal(1, Opening)
            Assert.False(Combo.DroppedDown)
        End Using
    End Sub

    ''' <summary>
    ''' Item type for the combo box; DisplayMember and ImageMember name its two properties.
    ''' </summary>
    Public Class Action
        Public Property Name As String
        Public Property Icon As System.Drawing.Image
    End Class

    <Fact>
    Public Sub ComboBoxDrawsTheImageOfEachItemBeforeItsText()
        Dim Combo As New TS_ComboBox With {.DrawMode = DrawMode.OwnerDrawFixed, .DisplayMember = "Name", .ImageMember = "Icon"}
        ' The 32 px image has to fit into the item: the text is expected to start right of a
        ' square as wide as the item is high.
        Combo.Items.Add(New Action With {.Name = "Anrufen", .Icon = Filled(32, 32, Color.Gold)})
        Using Image As New Bitmap(120, Combo.ItemHeight + 2), G = System.Drawing.Graphics.FromImage(Image)
            G.Clear(Color.White)
            ' OnDrawItem is called directly with a graphics on the bitmap, so the drawing can be
            ' checked pixel by pixel.
            Raise(Combo, "OnDrawItem", New DrawItemEventArgs(G, Combo.Font, New Rectangle(0, 0, 120, Combo.ItemHeight), 0, DrawItemState.None, Color.Black, Color.White))
            Assert.Equal(Color.Gold.ToArgb, Image.GetPixel(5, 5).ToArgb)
            ' Counts dark pixels right of the image over the item's height; with an item height of
            ' 15 this scans columns 18 to 102, and more than ten dark pixels mean text was drawn
            ' there.
            Dim TextPixels = Enumerable.Range(Combo.ItemHeight + 3, 100 - Combo.ItemHeight).SelectMany(Function(x) Enumerable.Range(0, Combo.ItemHeight).Select(Function(y) Image.GetPixel(x, y))).Count(Function(p) p.R < 128)
            Assert.True(TextPixels > 10, TextPixels.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub BoundTextBoxMarksTextThatDiffersFromTheStoredValue()
        Dim Table = NewTable("Name", GetType(String), "Meier")
        ' The column's MaxLength is carried over to the box.
        Table.Columns(0).MaxLength = 20
        Dim Source As New BindingSource(Table, "")
        Dim Box As New TS_TextBox
        Box.DataBindings.Add("Text", Source, "Name")
        Using F = NewForm(Box)
            Assert.Equal("Meier", Box.Text)
            ' Text that differs from the stored value turns the box aqua.
            Box.Text = "Meierhof"
            Assert.Equal(Color.Aqua, Box.BackColor)
            Assert.Equal(20, Box.MaxLength)
            ' Back at the stored value, the box is white again.
            Box.Text = "Meier"
            Assert.Equal(Color.White, Box.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxBoundStraightToATableTakesTyping()
        Dim Table = NewTable("Name", GetType(String), "Meier")
        Dim Box As New TS_TextBox
        ' Bound to the table itself instead of a binding source, the box must still write to the
        ' row.
        Box.DataBindings.Add("Text", Table, "Name")
        Using F = NewForm(Box)
            Box.Text = "Meierhof"
            ' WriteValue pushes the typed text into the row at once instead of waiting for
            ' validation.
            Box.DataBindings("Text").WriteValue()
            Assert.Equal("Meierhof", Table.Rows(0)("Name"))
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxShowsItsCaptionOnlyWhileEmpty()
        Dim Box As New TS_TextBox With {.Caption = "Suchbegriff"}
        Using F = NewForm(Box)
            ' The caption is a label inside the box.
            Dim Caption = Box.Controls.OfType(Of Label).Single()
            Assert.True(Caption.Visible)
            Assert.Equal("Suchbegriff", Caption.Text)
            ' Any text hides it.
            Box.Text = "Meier"
            Assert.False(Caption.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxShowsSecondsAsHoursMinutesAndSeconds()
        Dim Box As New TS_TextBox With {.SpecialFormat = TS_TextBox.SpecialFormats.SecondToDate}
        Box.Text = "90125"
        ' 90125 seconds are 25 hours (90000 s), 2 minutes (120 s) and 5 seconds; the hours go past
        ' 24 without wrapping into days.
        Assert.Equal("25:02:05", Box.Text)
    End Sub
#End Region

#Region "Dates and colours"
    <Fact>
    Public Sub BoundDateTimePickerWritesThePickedDateAndShowsItReadOnly()
        Dim Table = NewTable("Termin", GetType(Date), New Date(2026, 12, 24, 18, 0, 0))
        Dim Source As New BindingSource(Table, "")
        Dim Picker As New TS_DateTimePicker
        ' Bound through Value_String, not through Value.
        Picker.DataBindings.Add("Value_String", Source, "Termin")
        Using F = NewForm(Picker)
            ' A stored date turns the check box on.
            Assert.True(Picker.Checked)
            Assert.Equal(New Date(2026, 12, 24, 18, 0, 0), Picker.Value)

            ' Setting Value writes the new date back into the row.
            Picker.Value = New Date(2026, 12, 31, 0, 0, 0)
            Assert.Equal(New Date(2026, 12, 31, 0, 0, 0), Table.Rows(0)("Termin"))

            ' Read-only replaces the picker with a text box that shows the date alone, day first,
            ' without the time.
            Picker.ReadOnly = True
            Dim Shown = Picker.Controls.OfType(Of TextBox).Single()
            Assert.True(Shown.Visible)
            Assert.Equal("31.12.2026", Shown.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DateSelectorPicksTheDayOfAnEarlierWeek()
        Dim Selector As New TS_DateSelector
        Using F = NewForm(Selector)
            ' Friday of the week before this one (weeks start on Sunday).
            Selector.Value = New DateSelector(DateSelector.Types.Week, "", 1, False, "5")
            ' Subtracting DayOfWeek gives this week's Sunday, plus 5 gives Friday and minus 7 goes
            ' a week back: on a Wednesday (3) that is −3 + 5 − 7 = −5 days.
            Dim Friday = Today.AddDays(-Today.DayOfWeek + 5 - 7)
            ' Offset 1 in a week selector is named "Letzte Woche".
            Assert.Equal("Letzte Woche", Selector.Value.Name)
            Assert.Equal(Friday, Selector.Value.Value)
            ' The date field shows the same day.
            Assert.Equal(Friday, Find(Of DateTimePicker)(Selector, "Date_DateTimePicker").Value.Date)

            ' Another type shows its own sub values: the last day of last month.
            Selector.Value = New DateSelector(DateSelector.Types.Month, "", 1, False, "2")
            ' The first of this month minus one day is the last day of the previous month.
            Assert.Equal(New Date(Today.Year, Today.Month, 1).AddDays(-1), Selector.Value.Value)

            ' A fixed date is the one picked in the date field.
            Selector.Value = New DateSelector("Fix", Today)
            ' With a fixed date, the value follows the date field.
            Find(Of DateTimePicker)(Selector, "Date_DateTimePicker").Value = New Date(2026, 12, 24)
            Assert.Equal(New Date(2026, 12, 24), Selector.Value.Value)
        End Using
    End Sub

    <Fact>
    Public Sub DateSelectorTurnedToEndDatesOffersTheLastDayOfTheWeek()
        Dim Selector As New TS_DateSelector
        Using F = NewForm(Selector)
            ' InitSelector rebuilds the choices for end dates after TheDateIs has changed.
            Selector.TheDateIs = TS_DateSelector.DateIsType.EndDate
            Selector.InitSelector()
            ' In the list built for end dates, index 4 is this week.
            Find(Of ComboBox)(Selector, "Type_ComboBox").SelectedIndex = 4
            Assert.Equal("Diese Woche", Selector.Value.Name)
            ' Day 7 of the week counted from its Sunday.
            Assert.Equal(Today.AddDays(-Today.DayOfWeek + 7), Find(Of DateTimePicker)(Selector, "Date_DateTimePicker").Value.Date)
        End Using
    End Sub

    <Fact>
    Public Sub ColorSelectShowsAndReturnsTheColourPickedInItsDialog()
        Dim Select1 As New TS_ColorSelect With {.SelectedColor = Color.Orange}
        Using F = NewForm(Select1)
            Dim Changed As String = Nothing
            AddHandler Select1.PropertyChanged, Sub(s, e) Changed = e.PropertyName
            ' The colour dialog is modal, so a timer answers it: the first open form other than
            ' the test form gets OK, which closes it, and the timer stops first so it answers
            ' once.
            Dim Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub()
                                        For Each Open As Form In Application.OpenForms
                                            If Open IsNot F Then
                                                Closer.Stop()
                                                Open.DialogResult = DialogResult.OK
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            Closer.Start()
            Dim Strip = Find(Of ToolStrip)(Select1, "ToolStrip1")
            ' Clicking the first strip item opens the dialog and returns once the dialog is
            ' closed.
            Strip.Items(0).PerformClick()

            Assert.Equal("SelectedColor", Changed)
            Assert.Equal(Color.Orange.ToArgb, Select1.SelectedColor.ToArgb)
            ' BGR order puts blue in the high byte: orange is red 255, green 165 and blue 0, which
            ' gives &H00A5FF.
            Assert.Equal(&HA5FF, Select1.SelectedColorBGR)
            Dim Box = Find(Of TextBox)(Select1, "Color_TextBox")
            Assert.Equal(Color.Orange.ToArgb, Box.BackColor.ToArgb)
            ' The text box shows the colour's name and is painted in the colour.
            Assert.Contains("Orange", Box.Text)
        End Using
    End Sub
#End Region

#Region "Lists and grids"
    Public Class Agent
        Public Property Key As String
        Public Property Name As String
        Public Sub New(Key As String, Name As String)
            Me.Key = Key
            Me.Name = Name
        End Sub
    End Class

    ''' <summary>A list selector with three agents, Schulz already selected.</summary>
    Private Shared Function NewListSelector(Agents As List(Of Agent)) As TS_ListSelector
        ' Items are keyed by the Key property, so list view items are found by the keys "1" to
        ' "3".
        Dim Selector As New TS_ListSelector With {.Size = New Size(400, 200), .Selection_KeyField_Name = "Key"}
        Agents.AddRange({New Agent("1", "Meier"), New Agent("2", "Müller"), New Agent("3", "Schulz")})
        Selector.FullList = Agents
        Selector.SelectedList = {Agents(2)}
        ' Reload and EndUpdate fill the two lists from FullList and SelectedList.
        Selector.Reload()
        Selector.EndUpdate()
        Return Selector
    End Function

    <Fact>
    Public Sub ListSelectorMovesTheSelectedItemsBetweenItsLists()
        Dim Agents As New List(Of Agent)
        Dim Selector = NewListSelector(Agents)
        Using F = NewForm(Selector)
            Dim Changes = 0
            AddHandler Selector.SelectionListChanged, Sub() Changes += 1
            ' List A shows the agents that are not selected.
            Assert.Equal({"Meier", "Müller"}, Selector.ListView_A.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            Selector.ListView_A.Items("1").Selected = True
            ' Moving appends to the selection, and the earlier selection stays first.
            Find(Of Button)(Selector, "MoveSel_A_to_B_Button").PerformClick()
            Dim Chosen As New List(Of Agent)
            Selector.GetObjectList(Chosen)
            Assert.Equal({Agents(2), Agents(0)}, Chosen)
            Assert.Equal({"Müller"}, Selector.ListView_A.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            ' Moving everything back empties the selection, and A again holds all three.
            Find(Of Button)(Selector, "MoveAll_B_to_A_Button").PerformClick()
            Selector.GetObjectList(Chosen)
            Assert.Empty(Chosen)
            Assert.Equal(3, Selector.ListView_A.Items.Count)
            ' One change event per move.
            Assert.Equal(2, Changes)
        End Using
    End Sub

    <Fact>
    Public Sub DroppingAnItemAboveAnotherReordersTheSelection()
        Dim Agents As New List(Of Agent)
        Dim Selector = NewListSelector(Agents)
        Using F = NewForm(Selector)
            Selector.ListView_A.Items("1").Selected = True
            Find(Of Button)(Selector, "MoveSel_A_to_B_Button").PerformClick()
            Dim B = Selector.ListView_B
            Dim Meier = B.Items("1")

            ' Meier (second in list B) is dragged onto the upper half of Schulz.
            Dim ItemsType = GetType(DragAndDropListView).GetNestedType("DragItems", Reflection.BindingFlags.NonPublic)
            Dim Dragged = Activator.CreateInstance(ItemsType)
            CType(ItemsType.GetField("Items").GetValue(Dragged), List(Of ListViewItem)).Add(Meier)
            ' Two pixels below the top of the first item in B lies in its upper half, so the
            ' dragged item goes in front of it.
            Dim Target = B.PointToScreen(New Point(10, B.Items(0).Bounds.Top + 2))
            Dim Drop As New DragEventArgs(New DataObject(Dragged), 0, Target.X, Target.Y, DragDropEffects.Move, DragDropEffects.Move)
            ' OnDragOver has to accept the move before OnDragDrop acts.
            Raise(B, "OnDragOver", Drop)
            Assert.Equal(DragDropEffects.Move, Drop.Effect)
            Raise(B, "OnDragDrop", Drop)

            Dim Chosen As New List(Of Agent)
            Selector.GetObjectList(Chosen)
            ' The dragged item now comes first.
            Assert.Equal({Agents(0), Agents(2)}, Chosen)
        End Using
    End Sub

    <Fact>
    Public Sub DropLeavesOutTheRowOfAKeyNoLongerListed()
        Dim Agents As New List(Of Agent)
        Dim Selector = NewListSelector(Agents)
        ' Key "9" has no agent in FullList, yet list B still shows it as a row with its key as
        ' text.
        Selector.SelectedList.Add("9", "9")
        Selector.Reload()
        Selector.EndUpdate()
        Using F = NewForm(Selector)
            Dim B = Selector.ListView_B
            Assert.Equal({"Schulz", "9"}, B.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            ' Schulz is dropped onto itself.
            Dim ItemsType = GetType(DragAndDropListView).GetNestedType("DragItems", Reflection.BindingFlags.NonPublic)
            Dim Dragged = Activator.CreateInstance(ItemsType)
            ' The first item is dropped onto its own place, which leaves the order unchanged.
            CType(ItemsType.GetField("Items").GetValue(Dragged), List(Of ListViewItem)).Add(B.Items(0))
            Dim Target = B.PointToScreen(New Point(10, B.Items(0).Bounds.Top + 2))
            Dim Drop As New DragEventArgs(New DataObject(Dragged), 0, Target.X, Target.Y, DragDropEffects.Move, DragDropEffects.Move)
            Raise(B, "OnDragOver", Drop)
            Raise(B, "OnDragDrop", Drop)

            Dim Chosen As New List(Of Agent)
            Selector.GetObjectList(Chosen)
            Assert.Equal({Agents(2)}, Chosen)
            ' The drop rebuilds list B without the unknown key, and the selection holds the one
            ' agent that exists.
            Assert.Equal({"Schulz"}, B.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        End Using
    End Sub

    <Fact>
    Public Sub ListRefusesItemsBeyondItsLimit()
        ' At most two entries once the limit is enabled.
        Dim Calls As New TS_List(Of String) With {.ListLimit = 2, .EnableListLimit = True}
        Dim Exceeded = 0, LastCount = 0
        AddHandler Calls.ListLimit_Exceeded, Sub(s, e) Exceeded += 1
        AddHandler Calls.ListCount_Changed, Sub(s, e) LastCount = e.Anzahl
        Calls.Add("Meier")
        Calls.Insert(0, "Müller")
        Calls.Add("Schulz")
        ' Insert at 0 put its entry in front, and the third entry was refused.
        Assert.Equal({"Müller", "Meier"}, Calls)
        Assert.Equal(1, Exceeded)
        Calls.Remove("Meier")
        ' The count event reports the count after the removal.
        Assert.Equal(1, LastCount)
    End Sub

    <Fact>
    Public Sub SelectedGridRowsGiveTheirDataRows()
        Dim Table = NewTable("Name", GetType(String), "Meier", "Müller", "Schulz")
        Dim Grid As New TS_DataGridView With {.Size = New Size(300, 200), .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .DataSource = Table}
        Using F = NewForm(Grid)
            ' The grid selects a row when it is shown, so the selection is cleared first.
            Grid.ClearSelection()
            Grid.Rows(1).Selected = True
            Dim Rows = DataGridView_Functions.SelectedRows(Grid)
            ' The helper returns the table's own DataRow, not a copy.
            Assert.Same(Table.Rows(1), Assert.Single(Rows))
        End Using
    End Sub

    <Fact>
    Public Sub IconComboBoxDrawsTheIconBeforeTheText()
        Dim Combo As New TS_IconComboBox With {.DrawMode = DrawMode.OwnerDrawFixed}
        ' A 16 px icon in a 16 px item.
        Combo.Items.Add(New TS_IconComboBox.IconComboItem("Speichern", Filled(16, 16, Color.Gold)))
        Using Image As New Bitmap(120, 16), G = System.Drawing.Graphics.FromImage(Image)
            G.Clear(Color.White)
            Raise(Combo, "OnDrawItem", New DrawItemEventArgs(G, Combo.Font, New Rectangle(0, 0, 120, 16), 0, DrawItemState.None, Color.Black, Color.White))
            ' The icon sits at the left edge.
            Assert.Equal(Color.Gold.ToArgb, Image.GetPixel(8, 8).ToArgb)
            ' Columns 18 to 117, right of the icon; dark pixels there come from the text.
            Dim TextPixels = Enumerable.Range(18, 100).SelectMany(Function(x) Enumerable.Range(0, 16).Select(Function(y) Image.GetPixel(x, y))).Count(Function(p) p.R < 128)
            Assert.True(TextPixels > 10, TextPixels.ToString)
        End Using
    End Sub
#End Region

#Region "Panels and tabs"
    <Fact>
    Public Sub TabControlOpensATabADragRestsOn()
        Dim Tabs As New TS_TabControl With {.Size = New Size(300, 200)}
        Tabs.TabPages.Add("Kunden")
        Tabs.TabPages.Add("Anrufe")
        Using F = NewForm(Tabs)
            Dim Rect = Tabs.GetTabRect(1)
            ' The middle of the second tab header, in screen coordinates as drag events carry
            ' them.
            Dim Over = Tabs.PointToScreen(New Point(Rect.X + Rect.Width \ 2, Rect.Y + Rect.Height \ 2))
            Dim Drag As New DragEventArgs(New DataObject("Meier"), 0, Over.X, Over.Y, DragDropEffects.Copy, DragDropEffects.None)
            Raise(Tabs, "OnDragOver", Drag)
            ' The first pass over the tab does not open it.
            Assert.Equal(0, Tabs.SelectedIndex)
            ' After resting 350 ms over the same tab, the next pass opens it.
            Threading.Thread.Sleep(350)
            Raise(Tabs, "OnDragOver", Drag)
            Assert.Equal(1, Tabs.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub GroupPanelCollapsesToItsCaptionAndBack()
        Dim Group As New TS_GroupPanel With {.Text = "Kunde", .Size = New Size(239, 192)}
        Group.Size_ButtonVisible = True
        Using F = NewForm(Group)
            Dim SizeButton = Find(Of Button)(Group, "Size_Button")
            ' Collapsing leaves a caption strip 25 px high, and the second click restores the
            ' height set before.
            SizeButton.PerformClick()
            Assert.True(Group.Collapsed)
            Assert.Equal(25, Group.Height)
            SizeButton.PerformClick()
            Assert.Equal(192, Group.Height)
        End Using
    End Sub

    <Fact>
    Public Sub GroupPanelCollapsedBeforeItsButtonShowsOpensToItsFullHeight()
        Dim Group As New TS_GroupPanel With {.Text = "Kunde", .Size = New Size(239, 192)}
        ' Collapsed before the button is visible and before the panel is shown, the panel still
        ' opens to the size set in the initializer.
        Group.Collapsed = True
        Group.Size_ButtonVisible = True
        Using F = NewForm(Group)
            Find(Of Button)(Group, "Size_Button").PerformClick()
            Assert.False(Group.Collapsed)
            Assert.Equal(192, Group.Height)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderPanelsShowTheImagesSetWhileShown()
        Dim Panel1 As New TS_HeaderPanel With {.Size = New Size(300, 80)}
        Dim Panel2 As New TS_HeaderPanel2 With {.Size = New Size(300, 80)}
        Using F = NewForm(Panel1)
            ' The images are set after the panel is shown, and the drawing must still use them.
            Panel1.BackgroundImage = Filled(100, 40, Color.SteelBlue)
            Panel1.LogoImage = Filled(64, 64, Color.Gold)
            ' The logo is placed by its offset from the right edge; the pixel checked at x 250
            ' must fall on it.
            Panel1.LogoRightOffset = 80
            Using Image As New Bitmap(300, 80)
                Panel1.DrawToBitmap(Image, New Rectangle(0, 0, 300, 80))
                ' The background image is not stretched: it covers the top left, and at y 70,
                ' below its 40 px, the panel's back colour shows.
                Assert.Equal(Color.SteelBlue.ToArgb, Image.GetPixel(20, 10).ToArgb)
                Assert.Equal(Color.Gold.ToArgb, Image.GetPixel(250, 40).ToArgb)
                Assert.Equal(Panel1.BackColor.ToArgb, Image.GetPixel(20, 70).ToArgb)
            End Using
            F.Controls.Remove(Panel1)
            F.Controls.Add(Panel2)
            UITests.Pump(50)
            Panel2.LogoImage = Filled(64, 64, Color.Gold)
            Panel2.LogoRightOffset = 80
            Using Image As New Bitmap(300, 80)
                Panel2.DrawToBitmap(Image, New Rectangle(0, 0, 300, 80))
                Dim Logo = Image.GetPixel(250, 20)
                ' For the second panel a red-leaning pixel is enough, red above blue by more than
                ' 30, rather than the exact gold.
                Assert.True(Logo.R > Logo.B + 30, Logo.ToString)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ValueTileLoadsItsIconFromThePathElseFromTheEmbeddedText()
        ' A unique file name in the temp folder keeps runs apart.
        Dim IconFile = Path.Combine(Path.GetTempPath(), "ControlTests_" & Guid.NewGuid.ToString("N") & ".png")
        Filled(12, 12, Color.Red).Save(IconFile, System.Drawing.Imaging.ImageFormat.Png)
        Dim Tile As New TS_ValueSplitPanel With {.LabelText = "Wartende", .ValueText = "12"}
        Using F = NewForm(Tile)
            Dim IconPanel = Find(Of Panel)(Tile, "Panel1")
            Tile.IconBase64 = ImageHelper.GetBase64StringFromImage(Filled(8, 8, Color.Blue))
            ' The embedded icon is set first, so there is a fallback when the path fails.
            Tile.IconPath = IconFile
            ' A readable file wins: the 12 px red image.
            Assert.Equal(12, IconPanel.BackgroundImage.Width)
            Tile.IconPath = IconFile & ".fehlt"
            ' A missing file falls back to the 8 px embedded image.
            Assert.Equal(8, IconPanel.BackgroundImage.Width)
        End Using
    End Sub

    <Fact>
    Public Sub AClonedValueTileHasItsOwnControlsAndOutlivesTheOriginal()
        Dim Tile As New TS_ValueSplitPanel With {.LabelText = "Wartende", .ValueText = "12", .ValueBackColor = Color.SteelBlue}
        ' Clone builds a new tile with its own child controls.
        Dim Copy = CType(Tile.Clone(), TS_ValueSplitPanel)
        Assert.NotSame(Find(Of Label)(Tile, "lblValue"), Find(Of Label)(Copy, "lblValue"))
        ' Disposing the original must not dispose the copy's controls.
        Tile.Dispose()
        Using F = NewForm(Copy)
            Assert.False(Find(Of Label)(Copy, "lblValue").IsDisposed)
            Assert.Equal({"Wartende", "12"}, {Copy.LabelText, Copy.ValueText})
            ' The texts and the colour are carried over.
            Assert.Equal(Color.SteelBlue, Copy.ValueBackColor)
        End Using
    End Sub
#End Region

#Region "Regular expressions"
    <Fact>
    Public Sub RegExTesterMarksAMatchAndReturnsThePatternTakenOver()
        Dim Marked As Color, Unmarked As Color
        ' ShowOnForm is modal and blocks, so this timer works the dialog: it waits for the dialog
        ' by its title, stops so it runs once, tests two inputs and accepts.
        Dim Taker As New Timer With {.Interval = 200}
        AddHandler Taker.Tick, Sub()
                                   Dim Dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Text = "RegularExpression Tester")
                                   If Dialog Is Nothing Then Exit Sub
                                   Taker.Stop()
                                   Dim Tester = Dialog.Controls.OfType(Of TS_RegExTest).Single()
                                   Dim TestBox = Find(Of TextBox)(Tester, "txtTest")
                                   Tester.RegEx = "^\d{4}$"
                                   ' Four digits match the pattern and mark the box green-yellow.
                                   Tester.TestExpression = "4711"
                                   Marked = TestBox.BackColor
                                   ' Five digits do not match, and the box returns to the window
                                   ' colour.
                                   Tester.TestExpression = "47110"
                                   Unmarked = TestBox.BackColor
                                   CType(Dialog.AcceptButton, Button).PerformClick()
                               End Sub
        Taker.Start()
        ' The pattern set in the dialog is returned, not the one passed in.
        Assert.Equal("^\d{4}$", TS_RegExTest.ShowOnForm("^\d+$"))
        Assert.Equal(Color.GreenYellow, Marked)
        Assert.Equal(System.Drawing.SystemColors.Window, Unmarked)
    End Sub
#End Region

#Region "Pop-ups, context menus and tray notices"
    <Fact>
    Public Sub PopupFollowsItsTextAndFadesOutWhenTheMouseLeavesItsControl()
        Dim Shown As PopUpForm = Nothing
        ' Open is a shared event, so the handler is removed at the end; otherwise it would outlive
        ' the test.
        Dim Handler As PopUpManager.OpenEventHandler = Sub(s, e) Shown = e.PopUpForm
        AddHandler PopUpManager.Open, Handler
        Dim Target As New Button With {.Name = "Kunde", .Location = New Point(10, 10)}
        Using F = NewForm(Target)
            Dim Info As New PopupInfo("Kunde Meier", "Rückruf")
            ' The manager ties the pop-up to the button, so leaving the button can close it.
            PopUpManager.Add(Target, Info)
            Info.Show(Target.PointToScreen(New Point(5, 5)))
            ' Time for the show effect to reach full opacity.
            UITests.Pump(400)
            Assert.Equal(PopUpForm.EffectType.Show, Shown.Effect)
            Assert.Equal(1.0, Shown.Opacity)

            Dim Width = Shown.Width
            ' Longer text makes the pop-up wider.
            Info.BodyText = "Rückruf um 10 Uhr wegen der offenen Rechnung 4711"
            Assert.True(Shown.Width > Width)

            Raise(Target, "OnMouseLeave", EventArgs.Empty)
            ' Leaving the control fades the pop-up out, and after 1.2 s it is closed and disposed.
            UITests.Pump(1200)
            Assert.True(Shown.IsDisposed)
            PopUpManager.Remove(Target)
        End Using
        RemoveHandler PopUpManager.Open, Handler
    End Sub

    <Fact>
    Public Sub ContextMenuKeepsItsPopupOpenWhileShown()
        Dim Popup As New PopUpForm
        Dim Label As New Label With {.Text = "Meier"}
        Popup.Controls.Add(Label)
        Popup.Show(Nothing, New PopupInfo("Kunde Meier", "Rückruf"), New Point(100, 100), 1)
        Try
            Dim Menu As New TS_ContextMenuStrip
            Menu.Items.Add("Kopieren")
            Label.ContextMenuStrip = Menu
            ' WM_CONTEXTMENU: the context menu key pressed over the label (no mouse position).
            Send(Label, &H7B, Label.Handle, New IntPtr(-1))
            UITests.Pump(50)
            ' While the menu is open, the pop-up suspends hiding.
            Assert.True(Popup.SuspendHide)
            Menu.Close()
            UITests.Pump(50)
            ' Closing the menu lifts the suspension again.
            Assert.False(Popup.SuspendHide)
        Finally
            ' Disposing in Finally closes the pop-up even when an assertion fails.
            Popup.Dispose()
        End Try
    End Sub
#End Region

End Class
