' Holds one help mapping entry: a control key, a topic link and an optional help file, and opens
' that topic on request. Changing any of the three notifies the owning Mapping.
Imports System.Xml.Serialization

Namespace TS_Help
Public Class MapItem
    Private m_id As String = ""
    Private m_link As String = ""
    Private m_helpfile As String = ""
    Private m_parent As Mapping = Nothing

    Public Property ID() As String
        Get
            Return m_id
        End Get
        Set(ByVal value As String)
            m_id = value
            ' An item with no parent yet, such as during deserialization, raises nothing.
            If m_parent IsNot Nothing Then
                m_parent.ItemChanged(Me)
            End If
        End Set
    End Property

    Public Property Link() As String
        Get
            Return m_link
        End Get
        Set(ByVal value As String)
            m_link = value
            If m_parent IsNot Nothing Then
                m_parent.ItemChanged(Me)
            End If
        End Set
    End Property
    Public Property HelpFile() As String
        Get
            Return m_helpfile
        End Get
        Set(ByVal value As String)
            m_helpfile = value
            If m_parent IsNot Nothing Then
                m_parent.ItemChanged(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML so the back-reference is not written. Mapping.Load sets it again on each
    ''' loaded item.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent() As Mapping
        Get
            Return m_parent
        End Get
        Set(ByVal value As Mapping)
            m_parent = value
        End Set
    End Property

    Public Sub ShowHelp()
        Try
            Dim helpfile As String = m_helpfile
            ' An empty HelpFile falls back to the shared default file. Any failure while opening
            ' help is swallowed.
            If String.IsNullOrEmpty(m_helpfile) Then helpfile = Helper.DefaultHelpFile
            Help.ShowHelp(Nothing, helpfile, HelpNavigator.Topic, Link)
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
