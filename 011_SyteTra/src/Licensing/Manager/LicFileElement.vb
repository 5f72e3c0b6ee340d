' Models a license component as a node in a bindable tree. Its amount, multiplier, activation mode
' and day limit decide how many units it grants and how it is labelled and shown by icon.
' Components nest through LicFileElements, and GetListOfLicElements flattens the keyed ones while
' filling in missing parent links. Text, icon and insert behaviour depend on whether an ancestor
' LicFileInfo is marked default. Setters of values that affect the node's display call
' RefreshNode, so the tree redraws after each change.
Imports SyteTra.Licensing
Imports SyteTra.Tree

Namespace Licensing.Manager
Public Class LicFileElement
    Inherits BindObjectToTreeNode

    ''' <summary>
    ''' Serialized as an integer under "ActiveMode" because the ActiveMode property is XmlIgnore'd.
    ''' Writing this field directly bypasses RefreshNode.
    ''' </summary>
    <Xml.Serialization.XmlElement("ActiveMode")>
    Public _ActiveMode As Integer = ActiveModes.Activated
    ''' <summary>
    ''' Overridden only to serialize the key under "ID" and keep it visible in property grids. Get
    ''' and set just pass through to the base.
    ''' </summary>
    <Xml.Serialization.XmlElement("ID")>
    <System.ComponentModel.Browsable(True)>
    Public Overrides Property DB_Key As String
        Set(value As String)
            MyBase.DB_Key = value
        End Set
        Get
            Return MyBase.DB_Key
        End Get
    End Property
    Private _ElementInfo As String
    Private _Amount As Integer = 1
    Private _Factor As Integer = 1

    Private _ItemNumber As String
    ''' <summary>
    ''' Number of days a Runtime-mode element stays valid, counted from CreatedDate.
    ''' </summary>
    Private _Rays As Integer = 44
    ''' <summary>
    ''' Disabled grants nothing, Activated grants Amount × Factor, and Runtime grants the same only
    ''' inside the day window.
    ''' </summary>
    Public Enum ActiveModes
        Disabled = 0
        Activated = 1
        Runtime = 2
    End Enum

    <Xml.Serialization.XmlIgnore()> Public Property ActiveMode As ActiveModes
        Set(value As ActiveModes)
            _ActiveMode = value
            RefreshNode(False, True)
        End Set
        Get
            Return _ActiveMode
        End Get
    End Property

    ''' <summary>
    ''' ElementInfo and ItemNumber do not refresh the node because neither appears in NodeText or
    ''' Image1.
    ''' </summary>
    Public Property ElementInfo As String
        Set(value As String)
            _ElementInfo = value
        End Set
        Get
            Return _ElementInfo
        End Get
    End Property

    Public Property Amount As Integer
        Set(value As Integer)
            _Amount = value
            RefreshNode(False, True)
        End Set
        Get
            Return _Amount
        End Get
    End Property
    'Multiplikator (Anzahl mehrfache von)
    Public Property Factor As Integer
        Set(value As Integer)
            _Factor = value
            RefreshNode(False, True)
        End Set
        Get
            Return _Factor
        End Get
    End Property

    Public Property ItemNumber As String
        Set(value As String)
            _ItemNumber = value
        End Set
        Get
            Return _ItemNumber
        End Get
    End Property

    Public Property Rays As Integer
        Set(value As Integer)
            _Rays = value
            RefreshNode(False, True)
        End Set
        Get
            Return _Rays
        End Get
    End Property

    ''' <summary>
    ''' Example: Amount 2, Factor 5, Runtime mode, Rays 44 gives 10 through day 44 after creation
    ''' and 0 from day 45 on. An unset CreatedDate yields 0. A stored integer outside the enum
    ''' matches no case and returns the default 0.
    ''' </summary>
    ReadOnly Property ValidAmount As Integer
        Get
            Select Case ActiveMode
                Case ActiveModes.Disabled
                    Return 0
                Case ActiveModes.Activated
                    Return Amount * Factor
                Case ActiveModes.Runtime
                    If CreatedDate > Date.MinValue Then
                        If CreatedDate.AddDays(_Rays) < Today Then
                            Return 0
                        Else
                            Return Amount * Factor
                        End If
                    Else
                        Return 0
                    End If
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property NodeText As String
        Get
            ' Example: Amount 3, Factor 2, Name "Modul" gives "3 x 2 x Modul". A Factor of 1 omits
            ' the middle part.
            Dim result As String = Name
            If (Factor > 1) Then result = Factor & " x " & result
            result = Amount & " x " & result

            Dim LicInfo As LicFileInfo = Me.FindParent(GetType(LicFileInfo), False)
            If LicInfo IsNot Nothing Then
                ' Under a default LicFileInfo the amount prefix is dropped. Keyed elements are
                ' marked unavailable unless they are Activated with an Amount above 0, and keyless
                ' nodes show only their name.
                If LicInfo.IsDefault Then
                    If Not String.IsNullOrEmpty(DB_Key) Then
                        If Amount > 0 And _ActiveMode = ActiveModes.Activated Then
                            If Factor > 1 Then
                                Return Factor & " x " & Name
                            Else
                                Return Name
                            End If
                        Else
                            Return "NICHT VERFÜGBAR: " & Name
                        End If
                    Else
                        Return Name
                    End If
                Else
                    ' Under a non-default LicFileInfo, Runtime elements get an expiry date
                    ' (CreatedDate's day plus Rays), an "invalid since" date, or the day count if
                    ' not yet activated.
                    If Not String.IsNullOrEmpty(DB_Key) Then
                        If Amount > 0 And _ActiveMode = ActiveModes.Activated Then
                            Return result
                        ElseIf _ActiveMode = ActiveModes.Runtime Then
                            If CreatedDate > Date.MinValue Then
                                If ValidAmount > 0 Then
                                    Return result & " - Gültig bis: " & CreatedDate.Date.AddDays(Rays).ToShortDateString
                                Else
                                    Return result & " - UNGÜLTIG SEIT: " & CreatedDate.Date.AddDays(Rays).ToShortDateString
                                End If
                            Else
                                Return result & " - Gültig bis " & Rays & " Tage nach Aktivierung!"
                            End If
                        Else
                            Return "NICHT VERFÜGBAR: " & Name
                        End If
                    Else
                        Return Name
                    End If
                End If
            Else
                ' With no LicFileInfo ancestor the DB_Key check is skipped, so keyless elements
                ' also get the amount prefix and runtime suffixes.
                If Amount > 0 And _ActiveMode = ActiveModes.Activated Then
                    Return result
                ElseIf _ActiveMode = ActiveModes.Runtime Then
                    If CreatedDate > Date.MinValue Then
                        If ValidAmount > 0 Then
                            Return result & " - Gültig bis: " & CreatedDate.Date.AddDays(Rays).ToShortDateString
                        Else
                            Return result & " - UNGÜLTIG SEIT: " & CreatedDate.Date.AddDays(Rays).ToShortDateString
                        End If
                    Else
                        Return result & " - Gültig " & Rays & " Tage nach Aktivierung!"
                    End If
                Else
                    Return "NICHT VERFÜGBAR: " & Name
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, which ValidAmount, NodeText and Image1 treat as not yet
    ''' activated.
    ''' </summary>
    Private _CreatedDate As Date = Nothing
    Public Property CreatedDate As Date
        Set(value As Date)
            _CreatedDate = value
            RefreshNode(False, True)
        End Set
        Get
            Return _CreatedDate
        End Get
    End Property

    Private _LicFileElements As New List(Of LicFileElement)
    Public Property LicFileElements As List(Of LicFileElement)
        Set(value As List(Of LicFileElement))
            _LicFileElements = value
        End Set
        Get
            Return _LicFileElements
        End Get
    End Property

    ''' <summary>
    ''' Keyless nodes show the folder icon. A Runtime element shows the clock icon while valid or
    ''' not yet activated, and the inactive icon once expired.
    ''' </summary>
    Public Overrides ReadOnly Property Image1 As System.Drawing.Image
        Get
            If String.IsNullOrEmpty(DB_Key) Then Return My.Resources.icon_16x16_ordner_hellblau
            Select Case ActiveMode
                Case ActiveModes.Activated
                    Return My.Resources.Icon_16x16_PrimaryKey
                Case ActiveModes.Disabled
                    Return My.Resources.abort_inactive
                Case ActiveModes.Runtime
                    If ValidAmount > 0 And CreatedDate > Date.MinValue Then
                        Return My.Resources.icon_16x16_zeit
                    ElseIf CreatedDate = Date.MinValue Then
                        Return My.Resources.icon_16x16_zeit
                    Else
                        Return My.Resources.abort_inactive
                    End If
                Case Else
                    Return My.Resources.abort_inactive
            End Select
        End Get
    End Property

    Public Overrides Function CreatePropertyControl() As System.Windows.Forms.Control
        Return New LicFileElement_PropertyControl
    End Function

    ''' <summary>
    ''' ByRef lets a Nothing argument be replaced by a new list that the caller sees. The walk is
    ''' depth-first in pre-order, and keyless elements are skipped while their descendants are still
    ''' collected. An exception from one child is swallowed, and the loop continues with the next
    ''' child.
    ''' </summary>
    Public Sub GetListOfLicElements(ByRef LicFileElements As List(Of LicFileElement))
        If LicFileElements Is Nothing Then LicFileElements = New List(Of LicFileElement)
        For Each c As LicFileElement In _LicFileElements
            ' Filling in a missing Parent lets FindParent calls from a child reach this element
            ' and its ancestors.
            If c.Parent Is Nothing Then c.Parent = Me
            Try
                If c.DB_Key <> "" Then 'LicFileElements only List
                    LicFileElements.Add(c)
                End If
                c.GetListOfLicElements(LicFileElements)
            Catch : End Try
        Next
    End Sub

    ''' <summary>
    ''' Offers one insertable child list, with the caption and icon used for adding a component.
    ''' </summary>
    Public Overrides Function GetSubNodeClasses() As List(Of SyteTra.Tree.NodeBindable_ObjectList)
        Dim result As New List(Of NodeBindable_ObjectList)
        result.Add(New NodeBindable_ObjectList(_LicFileElements,
                                               "Lizenz Baustein hinzufügen", My.Resources.icon_16x16_checked))
        Return result
    End Function

    Public Sub New()
        Name = "LicInfo"
    End Sub


    ''' <summary>
    ''' Outside a non-default LicFileInfo, a new element is named "Neue Konfiguration N", with N =
    ''' list count + 1 (two existing entries give 3), and gets a fresh GUID key. A paste asks first
    ''' and, on Yes, adds " Kopie N" and a new key. Always returns True, so an insert is never
    ''' refused.
    ''' </summary>
    Public Overrides Function BeforeInsert(Parent As SyteTra.Tree.I_TreeNodeBindable, List As Object, ByRef ObjectToInsert As SyteTra.Tree.I_TreeNodeBindable, Insert_From As I_TreeNodeBindable.INSERT_FROM) As Boolean
        Dim _LicFileInfo As LicFileInfo = Nothing
        If TypeOf Parent Is LicFileInfo Then _LicFileInfo = Parent
        ' Parent itself is checked first. Only if it is not a LicFileInfo are its ancestors
        ' searched.
        If _LicFileInfo Is Nothing Then _LicFileInfo = Parent.FindParent(GetType(LicFileInfo), False)
        If _LicFileInfo IsNot Nothing Then
            If _LicFileInfo.IsDefault Then
                Select Case Insert_From
                    Case I_TreeNodeBindable.INSERT_FROM.AsNew
                        Name = "Neue Konfiguration " & List.count + 1
                        DB_Key = Guid.NewGuid.ToString
                    Case I_TreeNodeBindable.INSERT_FROM.Pasted
                        If MessageBox.Show("Eine neue Baustein ID erstellen?", "Einfügen", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            ObjectToInsert.Name = ObjectToInsert.Name & " Kopie " & List.count + 1
                            DB_Key = Guid.NewGuid.ToString
                        End If
                End Select
            Else
            End If
            ' Every insert below a LicFileInfo, default or not, resets its ListOfLicFileElements
            ' to Nothing.
            _LicFileInfo.ListOfLicFileElements = Nothing
        Else
            Select Case Insert_From
                Case I_TreeNodeBindable.INSERT_FROM.AsNew
                    Name = "Neue Konfiguration " & List.count + 1
                    DB_Key = Guid.NewGuid.ToString
                Case I_TreeNodeBindable.INSERT_FROM.Pasted
                    If MessageBox.Show("Eine neue Baustein ID erstellen?", "Einfügen", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        ObjectToInsert.Name = ObjectToInsert.Name & " Kopie " & List.count + 1
                        DB_Key = Guid.NewGuid.ToString
                    End If
            End Select
        End If
        Return True
    End Function

End Class
End Namespace
