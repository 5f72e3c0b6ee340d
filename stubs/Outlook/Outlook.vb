' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), called members only.
' One running Outlook per process, as COM gives it: every New Application shares the session, a
' store of folders and contacts kept in memory, and the explorer windows with their command bars.
' Items.Restrict and Table.Restrict evaluate the DASL filters the add-in writes (Dasl.vb).
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Outlook
    Public Enum OlDefaultFolders
        olFolderContacts = 10
    End Enum

    Public Enum OlItemType
        olContactItem = 2
    End Enum

    Public Class Application
        Private Shared ReadOnly _Session As New [NameSpace]
        Private Shared ReadOnly _Explorers As New Explorers

        ''' <summary>
        ''' Quit is never raised in this stub, while Outlook raises it when it closes.
        ''' </summary>
        Public Event Quit()

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _Session
            End Get
        End Property

        Public ReadOnly Property Explorers As Explorers
            Get
                Return _Explorers
            End Get
        End Property

        ''' <summary>The explorer last activated or opened; Nothing when no window is open.</summary>
        Public Function ActiveExplorer() As Explorer
            Return _Explorers.Active
        End Function

        Public Function CreateItem(ItemType As OlItemType) As Object
            ' ItemType is ignored and a contact is always returned, whereas Outlook creates an
            ' item of the requested type.
            Return New ContactItem(_Session)
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly _Store As New Store

        Public Sub New()
            _Store.Root.Folders.Add("Kontakte").DefaultFor = OlDefaultFolders.olFolderContacts
        End Sub

        ''' <summary>The add-in runs inside Outlook's own session, so there is nothing to sign in to.</summary>
        Public Sub Logon()
        End Sub

        Public Sub Logoff()
        End Sub

        Public ReadOnly Property DefaultStore As Store
            Get
                Return _Store
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return _Store.AllFolders.FirstOrDefault(Function(f) f.DefaultFor = FolderType)
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String) As MAPIFolder
            Dim folder = _Store.AllFolders.FirstOrDefault(Function(f) f.EntryID = EntryIDFolder)
            If folder Is Nothing Then Throw New ArgumentException("The operation failed. An object could not be found: " & EntryIDFolder)
            Return folder
        End Function

        Public Function GetItemFromID(EntryIDItem As String) As Object
            For Each folder In _Store.AllFolders
                For Each item As ContactItem In folder.Contents.ToArray()
                    If item.EntryID = EntryIDItem Then Return item
                Next
            Next
            Throw New ArgumentException("The operation failed. An object could not be found: " & EntryIDItem)
        End Function
    End Class

    Public Class Store
        Friend ReadOnly Root As New MAPIFolder("Outlook", Nothing)

        Public Function GetRootFolder() As MAPIFolder
            Return Root
        End Function

        Friend Iterator Function AllFolders(Optional folder As MAPIFolder = Nothing) As IEnumerable(Of MAPIFolder)
            folder = If(folder, Root)
            Yield folder
            For Each subFolder In folder.Folders
                For Each f In AllFolders(subFolder)
                    Yield f
                Next
            Next
        End Function
    End Class

    Public Class MAPIFolder
        Private ReadOnly _Parent As MAPIFolder
        Friend ReadOnly Contents As New List(Of ContactItem)
        Friend DefaultFor As OlDefaultFolders

        Friend Sub New(Name As String, Parent As MAPIFolder)
            Me.Name = Name
            _Parent = Parent
        End Sub

        Public ReadOnly Property EntryID As String = Guid.NewGuid().ToString("N").ToUpper()
        Public ReadOnly Property Name As String
        Public ReadOnly Property Folders As New Folders(Me)

        Public ReadOnly Property FolderPath As String
            Get
                Return If(_Parent Is Nothing, "\\" & Name, _Parent.FolderPath & "\" & Name)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                ' Each call copies the folder's current contents, so an Items object taken earlier
                ' does not see contacts saved later, unlike Outlook's live collection.
                Return New Items(Me, Contents)
            End Get
        End Property

        Public Function GetTable() As Table
            Return New Table(Contents)
        End Function
    End Class

    Public Class Folders
        Implements IEnumerable
        Private ReadOnly owner As MAPIFolder
        Private ReadOnly list As New List(Of MAPIFolder)

        Friend Sub New(owner As MAPIFolder)
            Me.owner = owner
        End Sub

        Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
            Dim folder As New MAPIFolder(Name, owner)
            list.Add(folder)
            Return folder
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Items
        Implements IEnumerable
        Private ReadOnly folder As MAPIFolder
        Private ReadOnly list As List(Of ContactItem)

        Friend Sub New(folder As MAPIFolder, list As IEnumerable(Of ContactItem))
            Me.folder = folder
            Me.list = list.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Function Restrict(Filter As String) As Items
            Return New Items(folder, list.Where(Function(c) Dasl.Matches(c, Filter)).ToList())
        End Function

        ''' <summary>A new contact that Save puts into this folder.</summary>
        Public Function Add(Optional Type As Object = Nothing) As Object
            Return New ContactItem(Nothing) With {.Folder = folder}
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class ContactItem
        Friend Folder As MAPIFolder
        Private ReadOnly session As [NameSpace]

        Friend Sub New(session As [NameSpace])
            Me.session = session
        End Sub

        Public Property EntryID As String = ""
        Public Property Saved As Boolean
        Public Property FirstName As String = ""
        Public Property LastName As String = ""
        Public Property CompanyName As String = ""
        Public Property CustomerID As String = ""
        Public Property BusinessAddressStreet As String = ""
        Public Property BusinessAddressPostalCode As String = ""
        Public Property BusinessAddressCity As String = ""
        Public Property BusinessTelephoneNumber As String = ""
        Public Property Business2TelephoneNumber As String = ""
        Public Property CompanyMainTelephoneNumber As String = ""
        Public Property MobileTelephoneNumber As String = ""
        Public Property HomeTelephoneNumber As String = ""
        Public Property Home2TelephoneNumber As String = ""
        Public Property PrimaryTelephoneNumber As String = ""
        Public Property OtherTelephoneNumber As String = ""
        Public Property BusinessFaxNumber As String = ""
        Public Property Email1Address As String = ""
        Public ReadOnly Property Attachments As New Attachments

        ''' <summary>First and last name; setting it takes the last word as the last name.</summary>
        Public Property FullName As String
            Get
                Return Trim(FirstName & " " & LastName)
            End Get
            Set(value As String)
                ' Everything before the last space becomes FirstName, so "A B C" gives FirstName
                ' "A B" and LastName "C"; Outlook splits out middle names and also reads "Last,
                ' First".
                Dim words = If(value, "").Trim().Split(" "c)
                LastName = words.Last()
                FirstName = String.Join(" ", words.Take(words.Length - 1))
            End Set
        End Property

        ''' <summary>
        ''' Read-only in this stub and always the full name, while Outlook lets Subject be set.
        ''' </summary>
        Public ReadOnly Property Subject As String
            Get
                Return FullName
            End Get
        End Property

        Public ReadOnly Property BusinessAddress As String
            Get
                Return String.Join(vbCrLf, {BusinessAddressStreet, Trim(BusinessAddressPostalCode & " " & BusinessAddressCity)}.Where(Function(s) s <> ""))
            End Get
        End Property

        Public ReadOnly Property HasPicture As Boolean
            Get
                Return Attachments.Item("ContactPicture.jpg") IsNot Nothing
            End Get
        End Property

        ''' <summary>Stores the contact in its folder, the default contacts folder for a new item.</summary>
        Public Sub Save()
            If Folder Is Nothing Then Folder = session.GetDefaultFolder(OlDefaultFolders.olFolderContacts)
            If EntryID = "" Then EntryID = Guid.NewGuid().ToString("N").ToUpper()
            If Not Folder.Contents.Contains(Me) Then Folder.Contents.Add(Me)
            ' Saved stays True after later property changes, whereas Outlook sets it back to False
            ' when the item is modified.
            Saved = True
        End Sub

        ''' <summary>Shows the contact form; with Modal True it returns when the form is closed.</summary>
        Public Sub Display(Optional Modal As Object = False)
            Dim form As New ContactInspector(Me)
            If CBool(Modal) Then
                form.ShowDialog()
            Else
                form.Show()
            End If
        End Sub
    End Class

    Public Class Attachments
        Private ReadOnly list As New List(Of Attachment)

        Public Function Item(Index As Object) As Attachment
            Return list.FirstOrDefault(Function(a) a.FileName = CStr(Index))
        End Function

        Public Function Add(Source As Object, Optional DisplayName As Object = Nothing) As Attachment
            Dim a As New Attachment With {.FileName = CStr(If(DisplayName, IO.Path.GetFileName(CStr(Source)))), .Data = IO.File.ReadAllBytes(CStr(Source))}
            list.Add(a)
            Return a
        End Function
    End Class

    Public Class Attachment
        Public Property FileName As String
        Friend Data As Byte()

        Public Sub SaveAsFile(Path As String)
            IO.File.WriteAllBytes(Path, Data)
        End Sub
    End Class

    Public Class Explorer
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars
        Public ReadOnly Property Selection As New Selection
        Public Property CurrentFolder As MAPIFolder
        Friend Owner As Explorers

        Public Event Activate()
        ''' <summary>
        ''' BeforeFolderSwitch, BeforeViewSwitch, Deactivate, FolderSwitch and ViewSwitch are never
        ''' raised in this stub.
        ''' </summary>
        Public Event BeforeFolderSwitch(NewFolder As Object, ByRef Cancel As Boolean)
        Public Event BeforeViewSwitch(NewView As Object, ByRef Cancel As Boolean)
        Public Event Close()
        Public Event Deactivate()
        Public Event FolderSwitch()
        Public Event SelectionChange()
        Public Event ViewSwitch()

        ''' <summary>Opens the explorer's window with its command bars and the items of its folder.</summary>
        Public Sub Display()
            Dim window As New ExplorerWindow(Me)
            window.Show()
        End Sub

        Public Sub AddToSelection(Item As Object)
            ' SelectionChange is raised for each added item and for each clearing, so one
            ' selection made in ExplorerWindow raises it one time more than there are selected
            ' items, while Outlook raises it once.
            Selection.list.Add(Item)
            RaiseEvent SelectionChange()
        End Sub

        Public Sub ClearSelection()
            Selection.list.Clear()
            RaiseEvent SelectionChange()
        End Sub

        Friend Sub OnActivate()
            Owner.Active = Me
            RaiseEvent Activate()
        End Sub

        Friend Sub OnClose()
            RaiseEvent Close()
            Owner.Remove(Me)
        End Sub
    End Class

    Public Class Selection
        Friend ReadOnly list As New List(Of Object)

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Function Item(Index As Object) As Object
            Return list(CInt(Index) - 1)
        End Function
    End Class

    Public Class Explorers
        Implements IEnumerable
        Private ReadOnly list As New List(Of Explorer)
        Friend Active As Explorer

        Public Event NewExplorer(Explorer As Explorer)

        Public Function Add(Folder As Object, Optional DisplayMode As Object = Nothing) As Explorer
            Dim explorer As New Explorer With {.CurrentFolder = CType(Folder, MAPIFolder), .Owner = Me}
            list.Add(explorer)
            Active = explorer
            RaiseEvent NewExplorer(explorer)
            Return explorer
        End Function

        Friend Sub Remove(explorer As Explorer)
            list.Remove(explorer)
            If Active Is explorer Then Active = list.LastOrDefault()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Table
        Private ReadOnly rows As List(Of ContactItem)
        Private position As Integer

        Friend Sub New(rows As IEnumerable(Of ContactItem))
            Me.rows = rows.ToList()
        End Sub

        Public ReadOnly Property Columns As New Columns

        Public Function Restrict(Filter As String) As Table
            Return New Table(rows.Where(Function(c) Dasl.Matches(c, Filter)))
        End Function

        Public ReadOnly Property EndOfTable As Boolean
            Get
                Return position >= rows.Count
            End Get
        End Property

        Public Function GetNextRow() As Row
            position += 1
            Return New Row(rows(position - 1))
        End Function

        Public Function GetRowCount() As Integer
            Return rows.Count
        End Function
    End Class

    ''' <summary>A row gives every field the filters know (Row.Item), so the columns chosen change nothing.</summary>
    Public Class Columns
        Public Sub RemoveAll()
        End Sub

        Public Sub Add(Name As String)
        End Sub
    End Class

    Public Class Row
        Private ReadOnly contact As ContactItem

        Friend Sub New(contact As ContactItem)
            Me.contact = contact
        End Sub

        Public Function Item(Index As Object) As Object
            ' Only the schema names known to Dasl answer; plain names such as "EntryID" or
            ' "Subject", which Outlook's default table columns give, return Nothing here.
            Return Dasl.GetValue(contact, CStr(Index))
        End Function
    End Class

    ''' <summary>The contact form that Display shows.</summary>
    Friend Class ContactInspector
        Inherits Form

        Public Sub New(contact As ContactItem)
            Text = If(contact.FullName = "", "Unbenannt", contact.FullName) & " - Kontakt"
            Size = New Drawing.Size(420, 520)
            Dim grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = contact, .ToolbarVisible = False}
            Dim save As New Button With {.Text = "Speichern && schließen", .Dock = DockStyle.Bottom}
            Dim cancel As New Button With {.Text = "Schließen", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
            AddHandler save.Click, Sub()
                                       contact.Save()
                                       DialogResult = DialogResult.OK
                                       Close()
                                   End Sub
            Controls.Add(grid)
            Controls.Add(save)
            Controls.Add(cancel)
            AcceptButton = save
            CancelButton = cancel
        End Sub
    End Class
End Namespace
