Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Licensing.Manager
Public Class LicFileInfo
    Inherits Tree.BindObjectToTreeNode

    ''' <summary>
    ''' The override only adds attributes and delegates to the base, so the key is written as the
    ''' XML element "ID" and shown in the property grid.
    ''' </summary>
    <Xml.Serialization.XmlElement("ID")> _
    <ComponentModel.Browsable(True)> _
    Public Overrides Property DB_Key As String
        Get
            Return MyBase.DB_Key
        End Get
        Set(value As String)
            MyBase.DB_Key = value
        End Set
    End Property


    Public Property CID As String

    Public Property CompanyName As String
    Public Property CreatedDate As String = ""

    ''' <summary>
    ''' This is the serialized top-level element list, while ListOfLicFileElements is a cache built
    ''' from it.
    ''' </summary>
    Public Property LicFileElements As New List(Of LicFileElement)

    ''' <summary>
    ''' LicFileManager reads this to decide whether an unknown key yields an active default element
    ''' with Amount 1, or a disabled one with Amount 0.
    ''' </summary>
    Public Property AllowNewFeatures As Boolean = False


    Public Overrides ReadOnly Property Image1 As Image
        Get
            If IsDefault Then
                Return My.Resources.TS_BG_Orange_16
            Else
                Return My.Resources.icon_16x16_vorwaerts
            End If
        End Get
    End Property
    ''' <summary>
    ''' This is the lazily built backing list for ListOfLicFileElements and is not serialized.
    ''' </summary>
    Private _ListOfLicElements As List(Of LicFileElement)
    Public Overrides Function CreatePropertyControl() As System.Windows.Forms.Control
        Return New LicFileInfo_PropertyControl
    End Function
    Public Overrides Function GetSubNodeClasses() As List(Of Tree.NodeBindable_ObjectList)
        Dim lst As New List(Of Tree.NodeBindable_ObjectList)
        lst.Add(New Tree.NodeBindable_ObjectList(LicFileElements, "Lizenz Baustein hinzufügen", My.Resources.icon_16x16_checked))
        Return lst
    End Function

    <XmlIgnore()> _
    Public Property ListOfLicFileElements As List(Of LicFileElement)
        Get
            ' The cache is built once, so later edits to LicFileElements show up only after the
            ' setter assigns Nothing and the next read rebuilds it.
            If _ListOfLicElements Is Nothing Then
                _ListOfLicElements = New List(Of LicFileElement)
                For Each FileElement As LicFileElement In LicFileElements
                    ' A missing Parent is set before the shared cache list is handed to each
                    ' top-level element's GetListOfLicElements.
                    If FileElement.Parent Is Nothing Then FileElement.Parent = Me
                    FileElement.GetListOfLicElements(_ListOfLicElements)
                Next
            End If
            Return _ListOfLicElements
        End Get
        Set(ByVal value As List(Of LicFileElement))
            If value Is Nothing Then
            End If
            _ListOfLicElements = value
        End Set
    End Property
    Public Sub New()
        Name = "LicInfo"
    End Sub
    ''' <summary>
    ''' Modified and IsDefault are excluded from XML, so a deserialized instance always starts with
    ''' both False.
    ''' </summary>
    <XmlIgnore()> _
    Public Modified As Boolean = False
    <XmlIgnore()> _
    Public IsDefault As Boolean = False
End Class
End Namespace
