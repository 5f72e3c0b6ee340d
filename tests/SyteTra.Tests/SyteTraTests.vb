Imports System.Threading
Imports SyteTra
Imports SyteTra.Tree
Imports SyteTra.TK
Imports SyteTra.TCP
Imports SyteTra.Tests.ServicesTests

''' <summary>
''' The parts of the base library that run without a host, called as the program parts call them.
''' </summary>
Public Class SyteTraTests

#Region "Tree binding"
    ''' <summary>
    ''' Minimal bindable object whose only sub-node class is its Children list, so the tree builds
    ''' one child node per entry, in list order; Image1 returns Nothing, so nodes get no picture.
    ''' </summary>
    Public Class Folder
        Inherits BindObjectToTreeNode
        ''' <summary>
        ''' Created with the object, so GetSubNodeClasses has a list to hand over even when the
        ''' parameterless constructor is used.
        ''' </summary>
        Public Children As New List(Of Folder)
        Public Sub New()
        End Sub
        Public Sub New(Name As String, ParamArray Children As Folder())
            Me.Name = Name
            Me.Children.AddRange(Children)
        End Sub
        Public Overrides ReadOnly Property Image1 As System.Drawing.Image
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' One entry binds the Children list; the German text and Nothing are passed with it as the
        ''' remaining arguments.
        ''' </summary>
        Public Overrides Function GetSubNodeClasses() As List(Of NodeBindable_ObjectList)
            Return New List(Of NodeBindable_ObjectList) From {New NodeBindable_ObjectList(Children, "Ordner hinzufügen", Nothing)}
        End Function
    End Class

    <Fact>
    Public Sub TreeBindingListsTheChildNodesOfAnObject()
        ' Three levels: Kunden holds Nord and Süd, and Nord holds Hamburg, which sits two levels
        ' below the root.
        Dim Root As New Folder("Kunden", New Folder("Nord", New Folder("Hamburg")), New Folder("Süd"))
        Dim Node As New TS_TreeNode(Root)
        ' With depth 2 the nodes reach the grandchildren, which is why Nord's first node can be
        ' asserted as Hamburg below.
        Node.CreateSubNodes(2)

        Assert.Equal("Kunden", Node.Text)
        Assert.Equal({"Nord", "Süd"}, Node.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
        Dim Nord = CType(Node.Nodes(0), TS_TreeNode)
        Assert.Same(Root.Children(0), Nord.BoundedObject)
        ' Building the nodes also sets each bound child's Parent to the object whose list held it;
        ' the test checks this for Nord.
        Assert.Same(Root, Root.Children(0).Parent)
        Assert.Equal("Hamburg", Nord.Nodes(0).Text)
    End Sub
#End Region

#Region "Serializers"
    ''' <summary>
    ''' Public fields only, including a list created with the object, so the XML round trip has a
    ''' string, a second string and a collection to rebuild.
    ''' </summary>
    Public Class Contact
        Public Name As String
        Public Phone As String
        Public Numbers As New List(Of Integer)
    End Class

    <Fact>
    Public Sub XmlSerializerRoundTripsAnObjectThroughTextAndFile()
        Dim C As New Contact With {.Name = "Müller", .Phone = "+49 30 123456"}
        C.Numbers.AddRange({1, 2, 3})

        ' Text overload; the Boolean and the empty string are passed the same way to the
        ' deserializer so both sides agree.
        Dim Text As String = xml_Serializer.Serializer(C, True, "")
        Dim FromText = CType(xml_Serializer.Deserializer(Text, GetType(Contact), True), Contact)
        Assert.Equal("Müller", FromText.Name)
        Assert.Equal({1, 2, 3}, FromText.Numbers.ToArray)

        ' A new temporary folder keeps the file out of the working directory and away from other
        ' runs.
        Dim FileName = Path.Combine(NewTempFolder(), "contact.xml")
        xml_Serializer.Serializer(C, FileName, True, "", Nothing)
        Dim FromFile = CType(xml_Serializer.Deserializer(GetType(Contact), FileName, True, ""), Contact)
        Assert.Equal("+49 30 123456", FromFile.Phone)
    End Sub

    <Fact>
    Public Sub BinarySerializerRoundTripsAHashtableThroughAString()
        ' Mixed value types check that the string form keeps each entry's type: Back("Port") must
        ' come back as the Integer 4711, not as text.
        Dim Table As New Hashtable From {{"Port", 4711}, {"Server", "localhost"}}
        Dim Text = bin_Serializer.SerializeHashTableToString(Table)
        Dim Back = bin_Serializer.DeserializeHashTableFromString(Text)
        Assert.Equal(4711, Back("Port"))
        Assert.Equal("localhost", Back("Server"))
    End Sub
#End Region

#Region "TCP"
    ''' <summary>
    ''' Interpreter of the server side, as the callers of TCP_Server hand it in: commands arrive
    ''' as "NAME parameters" and the return value is sent back.
    ''' </summary>
    Public Class EchoInterpreter
        Public Property Client As TCP_Client
        ''' <summary>
        ''' The command "ECHO hallo Welt" reaches this method with Text = "hallo Welt", so the reply
        ''' is "ECHO:hallo Welt".
        ''' </summary>
        Public Function ECHO(Sender As Object, Text As String) As String
            Return "ECHO:" & Text
        End Function
    End Class

    <Fact>
    Public Sub ClientAndServerExchangeAMessageOnLoopback()
        ' A free port avoids clashing with other listeners on the machine running the tests.
        Dim Port = FreePort()
        NewLogWriter()
        Dim Server As New TCP_Server("127.0.0.1", Port)
        ' NewClient passes the interpreter ByRef; assigning here gives each connecting client its
        ' own EchoInterpreter.
        AddHandler Server.NewClient, Sub(ByRef Interpreter As Object) Interpreter = New EchoInterpreter
        Server.Start()

        Dim Client As New TCP_Client
        Dim Answer As String = Nothing
        ' Set from the receive handler so the test thread can wait with a timeout instead of
        ' polling Answer.
        Dim Received As New ManualResetEvent(False)
        AddHandler Client.MessageReviced, Sub(sender, data)
                                              Answer = data
                                              Received.Set()
                                          End Sub
        Try
            ' The connection is not complete when this returns, hence the polling loop below with
            ' a limit of 10 seconds.
            Client.ConnectTCPClient("127.0.0.1", Port, 0)
            Dim Until = Now.AddSeconds(10)
            While Not Client.IsConnected AndAlso Now < Until
                Thread.Sleep(50)
            End While
            Assert.True(Client.IsConnected)
            Assert.True(Client.Send("ECHO hallo Welt"))
            ' WaitOne returns False after 10000 ms, which fails the test instead of leaving it
            ' hanging.
            Assert.True(Received.WaitOne(10000))
            Assert.Contains("ECHO:hallo Welt", Answer)
            Assert.Equal(1, Server.NbOfClients)
        Finally
            ' Both are disposed in Finally so the port is released even when an assertion fails.
            Client.Dispose()
            Server.Dispose()
        End Try
    End Sub
#End Region

#Region "Phone numbers"
    <Fact>
    Public Sub PhoneNumbersAreConvertedWithTheShippedTables()
        ' Own country 49 and own area 9544 are the reference for every conversion below.
        Dim Setting As New TKSetting With {.CountryCode = "49", .AreaCode = "9544"}
        Assert.Equal("Germany", Setting.CountryInfo.Name)
        Assert.Equal("Baunach", Setting.CityInfo.Name)

        Dim Converter As New PhoneNumberConverter(Setting)
        ' National form: the leading 0 is replaced by +49 and separators are dropped, so "030 /
        ' 123456" gives +4930123456.
        Assert.Equal("+4930123456", Converter.GetCanonicalPhoneNumber("030 / 123456"))
        ' The international prefix 00 selects country 44 instead of the own country.
        Assert.Equal("+4420794600", Converter.GetCanonicalPhoneNumber("0044 20 794600"))
        ' With False as the second argument, a bare local number takes the own country and area:
        ' 1234 becomes +49 9544 1234.
        Assert.Equal("+4995441234", Converter.GetCanonicalPhoneNumber("1234", False))
        ' Readable form: the area code is put in parentheses after the country code.
        Assert.Equal("+49 (30) 123456", Converter.GetReadablePhoneNumber("030123456"))

        ' Dialled: own area without prefix, other areas with the national, other countries with
        ' the international rule, all behind the external line prefix.
        Assert.Equal("0123456", New PhoneNumberConverter("+499544123456", "", Setting).NumberToCall)
        ' Another German area: the external 0 comes first, then the national 030123456.
        Assert.Equal("0030123456", New PhoneNumberConverter("+4930123456", "", Setting).NumberToCall)
        ' Another country: the external 0 comes first, then 00 and 4420794600.
        Assert.Equal("0004420794600", New PhoneNumberConverter("+4420794600", "", Setting).NumberToCall)
    End Sub
#End Region

End Class
