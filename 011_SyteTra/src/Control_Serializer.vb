' Walks a tree of Windows Forms controls by reflection and writes Visual Basic source that
' rebuilds it, and can compile such source at runtime and run its CreateControls sub on a live
' parent. Serialize clears the shared text buffers and GetControls recurses through named
' children. For each control, AnalyseControl appends a declaration, a constructor call, binding
' code and the properties that differ from defaults, with BulidLine rendering each property as one
' assignment line. CreateControls places that designer text in a user template, compiles it and
' invokes Module1.CreateControls with the parent, an item collection and an event object.
Imports System.Reflection
Imports System.ComponentModel

Public Class Control_Serializer

    ''' <summary>
    ''' The four buffers below hold the generated text for one Serialize run and are emitted in the
    ''' order DefText, ConstText, AssignText, AddText; they are instance state reset at the start of
    ''' every Serialize call.
    ''' </summary>
    Private ConstText As String = ""
    Private AddText As String = ""
    Private AssignText As String = ""
    Private DefText As String = ""
    Private ParentControl As Control
    ''' <summary>
    ''' Names of properties that BulidLine must not emit for the current control; AnalyseControl
    ''' recreates it per control and fills it with bound property names, and BulidLine adds
    ''' ColumnCount and RowCount when it meets a BindingSource value.
    ''' </summary>
    Private IgnoreList As Collection
    Private _DefaultControl As Control


#Region "CodeDOM"
    ''' <summary>
    ''' Template for the compiled module: the 'DESINGERCODE' marker is replaced by designer text,
    ''' the module name Module1 is what FindMethod looks up, and the field P must exist because the
    ''' generated sub assigns P = e_Object.
    ''' </summary>
    Public Shared Default_VBCode_User As String = "Imports System" & vbCrLf &
                                     "Imports System.Drawing" & vbCrLf &
                                         "Imports System.Drawing.Color" & vbCrLf &
                                          "Imports System.Windows.Forms" & vbCrLf &
                                          "Module Module1" & vbCrLf & vbCrLf &
"Public WithEvents P as Object" & vbCrLf & vbCrLf &
"'DESINGERCODE'" & vbCrLf &
                                          "'Diesen Bereich nicht verändern!" & vbCrLf & vbCrLf &
                                          "'USERCODE'" & vbCrLf & vbCrLf &
                                          "'Ab hier können Sie Ihren eigenen Quellcode einfügen:'" & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                                         "End Module"


    Private ReadOnly Property DefaultControl As Control
        Get
            ' Created once on first use and never modified, so every comparison in AnalyseControl
            ' reads the values of an untouched TextBox.
            If _DefaultControl Is Nothing Then _DefaultControl = New TextBox
            Return _DefaultControl
        End Get
    End Property

    Public Function Serialize(ParentControl As Control, CollectionOfItmes As Collection) As String
        Me.ParentControl = ParentControl
        ConstText = ""
        AddText = ""
        AssignText = ""
        DefText = ""

        ' The generated sub names its first parameter ParentControl, so top-level controls are
        ' added with "ParentControl.Controls.Add"; nested ones use their container's Name, which
        ' is a module-level field in the generated code.
        Dim PartentControlName As String = "ParentControl"
        GetControls(ParentControl, PartentControlName, CollectionOfItmes)

        ' DefText sits at module level outside the sub. Inside it, every control is constructed
        ' and configured (AssignText) before any is attached (AddText). For example, Panel1
        ' holding Button1 yields "ParentControl.Controls.Add(Panel1)" followed by
        ' "Panel1.Controls.Add(Button1)".
        Dim R_Value As String = ""
        R_Value &= DefText & vbCrLf & vbCrLf
        R_Value &= "Sub CreateControls(ByVal ParentControl As Control, ByVal CollectionOfItmes As Object, ByVal e_Object As Object) " & vbCrLf
        R_Value &= "P = e_Object" & vbCrLf & vbCrLf
        ' With On Error Resume Next, a generated line that throws, such as an unsupported property
        ' value, is skipped and the remaining controls are still built.
        R_Value &= "On Error Resume Next" & vbCrLf & vbCrLf
        R_Value &= ConstText & vbCrLf & vbCrLf
        R_Value &= AssignText & vbCrLf & vbCrLf
        R_Value &= AddText & vbCrLf
        R_Value &= "End Sub" & vbCrLf & vbCrLf

        Return R_Value
    End Function

    ''' <summary>
    ''' Erstellt die Controls atuomatisch aus der Desingerdatei 
    ''' </summary>
    ''' <param name="ParentControl"></param>
    ''' <param name="VBCode_Desing">Der Quellcode der erstellt werden soll</param>
    ''' <param name="CollectionOfItmes">Eine Auflistung aller Items wie Treview oder Listview Items</param>
    ''' <returns>Die DLL als Assembly</returns>
    Public Function CreateControls(ParentControl As Control, ByVal VBCode_Desing As String, VBCode_User As String,
                                   CollectionOfItmes As Collection, e_Object As Object,
                                   ListOfReference As List(Of String), Optional AssemblyName As String = "") As Assembly

        ' An empty user code string falls back to the default template; if the given code lacks
        ' the 'DESINGERCODE' marker, Replace changes nothing and no designer code is inserted.
        If VBCode_User = "" Then
            VBCode_User = Default_VBCode_User
        End If
        Dim VBCode As String = VBCode_User.Replace("'DESINGERCODE'", VBCode_Desing)
        Try
            ' A Nothing result means compilation produced no assembly, and the caller gets Nothing
            ' without any method being run.
            Dim ass = Code.TS_CodeDom.GetAssembyFromSource(VBCode, True, ListOfReference, AssemblyName)
            If ass Is Nothing Then
                Return Nothing
            End If


            Dim MeThodInfo = Code.TS_CodeDom.FindMethod(ass, "Module1", "CreateControls")
            If MeThodInfo Is Nothing Then
                Return Nothing
            End If
            Logging.TraceInformation("Assembly erstellt....")


            ' The sub lives in a Module and is therefore Shared, so the first Invoke argument is
            ' not used as a target; the array supplies the three parameters of the generated sub
            ' in order.
            MeThodInfo.Invoke(ParentControl, {ParentControl, CollectionOfItmes, e_Object})
            Logging.TraceInformation("Assembly ausgeführt....")

            Return ass
        Catch ex As Exception
            Logging.TraceError("Formulardesigner", "Fehler bei der Formularerstellung", ex)

            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compiles the source as given, with no template substitution, and returns
    ''' Module1.CreateControls without running it; any exception is shown in a message box and the
    ''' result is Nothing.
    ''' </summary>
    Public Function GetMethod(VBCode As String, ListOfReference As List(Of String)) As MethodInfo
        Try


            Dim ass = Code.TS_CodeDom.GetAssembyFromSource(VBCode, True, ListOfReference, "")
            If ass Is Nothing Then
                Return Nothing
            End If


            Dim MeThodInfo = Code.TS_CodeDom.FindMethod(ass, "Module1", "CreateControls")
            Return MeThodInfo

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return Nothing
    End Function

#End Region

    Private Sub GetControls(ParentControl As Control, ByVal ParentControlName As String, CollectionOfItmes As Collection)

        For Each O As Control In ParentControl.Controls
            ' A control with an empty Name is skipped together with all its children, because
            ' generated code refers to each control only by its Name.
            If O.Name <> "" Then
                AnalyseControl(ParentControlName, O, CollectionOfItmes)
                If O.HasChildren Then
                    ' A UserControl is itself emitted through its own constructor, but its
                    ' children are not walked.
                    If TypeOf O Is System.Windows.Forms.UserControl Then
                    Else
                        ' The child's Name becomes the parent name for its own children's
                        ' Controls.Add lines.
                        If O.Name <> "" Then GetControls(O, O.Name, CollectionOfItmes)
                    End If
                End If
            End If
        Next

    End Sub


    Private Sub AnalyseControl(PartentControlName As String, O As Windows.Forms.Control, CollectionOfItmes As Collection)

        ' GetType.ToString gives the full type name, so the generated New does not depend on the
        ' template's Imports.
        AssignText &= " " & O.Name & " = New " & O.GetType.ToString() & vbCrLf


        AddText &= PartentControlName & ".Controls.Add(" & O.Name & ")" & vbCrLf

        DefText &= "Public WithEvents " & O.Name & " AS " & O.GetType.ToString() & vbCrLf


        ' These three lines write a comment block naming the control into the generated sub.
        AssignText &= "	'" & vbCrLf
        AssignText &= "	'" & O.Name & vbCrLf
        AssignText &= "	'" & vbCrLf
        ' A fresh list per control keeps one control's bound or ignored properties from
        ' suppressing another's.
        IgnoreList = New Collection

        'Bindungen..
        If O.DataBindings.Count > 0 Then
            For Each Bind As Binding In O.DataBindings
                Dim BindingText As String = ""
                Try
                    ' Binding code is generated only when the binding's DataSource is exactly a
                    ' BindingSource, matched by type name. Other bindings produce no code, but
                    ' their property is still added to IgnoreList below.
                    If Bind.DataSource.GetType.ToString.ToUpper = "SYSTEM.WINDOWS.FORMS.BINDINGSOURCE" Then
                        Dim CollectionItemKey As String = ""
                        Dim BindingMemberInfo As BindingMemberInfo = Bind.BindingMemberInfo
                        Dim FieldName As String = BindingMemberInfo.BindingField


                        ' The key is chosen as DataMember if set, else the TableName of an inner
                        ' DataTable, else the inner source's type name; for example, an empty
                        ' DataMember over a DataTable named "Customers" gives "Customers". These
                        ' calls are late-bound.
                        If (Bind.DataSource.DataMember = "") Then

                            If TypeOf Bind.DataSource Is BindingSource Then
                                If TypeOf Bind.DataSource.DataSource Is DataTable Then
                                    CollectionItemKey = CType(Bind.DataSource.DataSource, DataTable).TableName
                                Else
                                    CollectionItemKey = Bind.DataSource.DataSource.GetType.Name
                                End If

                            End If
                        Else
                            CollectionItemKey = Bind.DataSource.DataMember
                        End If

                        'Property BindSourceName
                        Try


                            ' Controls that expose BindSourceName or BindFieldName properties
                            ' override the key and field found above; if reading them throws, the
                            ' warning is logged and the earlier values are kept.
                            If Not O.GetType.GetProperty("BindSourceName") Is Nothing Then

                                If CType(O, Object).BindSourceName.ToString <> CollectionItemKey Then
                                    CollectionItemKey = CType(O, Object).BindSourceName
                                End If
                            End If

                            If Not O.GetType.GetProperty("BindFieldName") Is Nothing Then
                                If CType(O, Object).BindFieldName.ToString <> FieldName Then
                                    FieldName = CType(O, Object).BindFieldName
                                End If
                            End If
                        Catch ex As Exception
                            Logging.TraceWarning("Warnung: Fehler beim Auslesen von BindSourceName / BindFieldName.", ex)
                        End Try
                        ' The emitted Binding looks up CollectionOfItmes by the key at run time,
                        ' so the collection passed to the generated sub must contain an entry
                        ' under that exact key.
                        BindingText &= vbTab & O.Name & ".DataBindings.Add(New System.Windows.Forms.Binding(""" & Bind.PropertyName & """, CollectionOfItmes(""" & CollectionItemKey & """), """ & FieldName & """, True))" & vbCrLf

                    End If
                Catch ex As Exception
                    ' BindingText is only filled as the last step of the Try, so on any error it
                    ' stays empty and no binding line is emitted.
                    Logging.TraceError(ex)
                    'nichts tun...
                End Try
                AssignText &= BindingText

                ' The bound property is ignored even when no binding line was written, so its
                ' current value is never also emitted as a literal assignment.
                IgnoreList.Add(Bind.PropertyName, Bind.PropertyName)
            Next
        End If

        ' Name is always assigned explicitly, independent of the property loop below.
        AssignText &= vbTab & O.Name & ".Name=""" & O.Name & """" & vbCrLf

        ' GetProperties returns the public instance properties, including inherited ones.
        Dim PropertyList As PropertyInfo() = O.GetType().GetProperties()
        Dim PropertyLine As String
        For Each P As PropertyInfo In PropertyList
            ' These five property names are never emitted for any control.
            If P.Name = "BindingContext" Then Continue For
            If P.Name = "TopLevelControl" Then Continue For
            If P.Name = "Parent" Then Continue For
            If P.Name = "ColumnCount" Then Continue For
            If P.Name = "RowCount" Then Continue For


            ' Only an attribute value exactly equal to SpecialName is skipped; combined flag
            ' values do not match this test.
            If P.Attributes = PropertyAttributes.SpecialName Then
                Continue For
            End If

            ' For a TextBox, a fresh TextBox serves as the reference for default values. If the values match by
            ' ToString, the property is skipped. If they differ, or the control is of another type,
            ' the DefaultValue attribute decides.
            Dim x As PropertyInfo = DefaultControl.GetType.GetProperty(P.Name)


            ' The comparison applies only when the control's type is exactly TextBox. If reading
            ' either value throws, the empty Catch falls through to the attribute checks below.
            If x IsNot Nothing AndAlso O.GetType Is DefaultControl.GetType Then
                Try
                    Dim v1 = P.GetValue(O, Nothing)
                    Dim v2 = x.GetValue(DefaultControl, Nothing)
                    If v1 Is Nothing And v2 Is Nothing Then
                        Continue For
                    ElseIf v1 Is Nothing And v2 IsNot Nothing Then
                        Me.BulidLine(O, P)
                        Continue For
                    ElseIf v1 IsNot Nothing And v2 Is Nothing Then
                        Me.BulidLine(O, P)
                        Continue For
                    Else
                        If v1.ToString = v2.ToString Then
                            Continue For
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            ' Properties with a DefaultValueAttribute are emitted only when their value differs by
            ' ToString; for example, Enabled has a default of True, so a disabled control emits
            ' "False".
            Dim attrarr() As DefaultValueAttribute = CType(P.GetCustomAttributes(GetType(DefaultValueAttribute), True), DefaultValueAttribute())

            If attrarr.Length > 0 Then
                Dim s As Object = attrarr(0).Value
                Dim v3 = P.GetValue(O, Nothing)

                If s Is Nothing And v3 Is Nothing Then
                    Continue For
                ElseIf s Is Nothing And v3 IsNot Nothing Then
                    Me.BulidLine(O, P)
                ElseIf s IsNot Nothing And v3 Is Nothing Then
                    Me.BulidLine(O, P)
                Else
                    ' When the values differ, the value is read again and emitted only if it is
                    ' not Nothing; equal values produce no line.
                    If s.ToString() <> v3.ToString() Then
                        Try
                            Dim Obj As Object = P.GetValue(O, Nothing)
                            If Obj IsNot Nothing Then

                                Me.BulidLine(O, P)
                                Continue For
                            End If
                        Catch ex As Exception
                            Logging.TraceError("Error: " & P.Name, ex)
                        End Try
                    Else
                        'Standard
                    End If
                End If


            Else
                ' Without a DefaultValueAttribute, a property is dropped only if marked
                ' Browsable(False) or serialization-Hidden. Everything else, such as Location or
                ' Size, is emitted even when equal to its default.
                Dim attrarr2() As BrowsableAttribute = CType(P.GetCustomAttributes(GetType(BrowsableAttribute), True), BrowsableAttribute())
                If attrarr2.Length > 0 Then
                    Dim browsable As Boolean = attrarr2(0).Browsable

                    If Not browsable Then
                        Continue For
                    End If
                End If
                Dim attrarr3() As BrowsableAttribute = CType(P.GetCustomAttributes(GetType(BrowsableAttribute), False), BrowsableAttribute())
                If attrarr3.Length > 0 Then
                    Dim browsable As Boolean = attrarr3(0).Browsable

                    If Not browsable Then
                        Continue For
                    End If
                End If

                Dim attrarr4() As DesignerSerializationVisibilityAttribute = CType(P.GetCustomAttributes(GetType(DesignerSerializationVisibilityAttribute), True), DesignerSerializationVisibilityAttribute())
                If attrarr4.Length > 0 Then
                    Dim Visibility As DesignerSerializationVisibility = attrarr4(0).Visibility

                    If Visibility = DesignerSerializationVisibility.Hidden Then
                        Continue For
                    End If
                End If
                Me.BulidLine(O, P)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Turns one property of c into a single assignment line appended to AssignText; types it
    ''' cannot render produce no line.
    ''' </summary>
    Private Sub BulidLine(c As Control, P As PropertyInfo)
        Dim l As String = ""

        ' Bound properties and, after a BindingSource value, ColumnCount and RowCount are never
        ' written.
        If IgnoreList.Contains(P.Name) Then
            Exit Sub
        End If

        Try

            ' The case is chosen by the declared property type, not by the runtime type of the
            ' value.
            Select Case P.PropertyType
                Case GetType(String)
                    Dim s As String = P.GetValue(c, Nothing)
                    If s IsNot Nothing Then
                        s = s.Replace("""", """""")
                        ' Quotes are doubled first, then line breaks become ChrW concatenations so
                        ' the literal stays on one line. CRLF is replaced before lone CR or LF so
                        ' a pair is not split; for example a"b plus CRLF plus c becomes "a""b" &
                        ' ChrW(13) & ChrW(10) & "c".
                        s = s.Replace(vbCrLf, """ & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """)
                        s = s.Replace(vbCr, """ & Global.Microsoft.VisualBasic.ChrW(13) & """)
                        s = s.Replace(vbLf, """ & Global.Microsoft.VisualBasic.ChrW(10) & """)
                        l = vbTab & c.Name & "." & P.Name & " = """ & s & """" & vbCrLf
                    End If
                Case GetType(Integer)
                    l = vbTab & c.Name & "." & P.Name & " = " & P.GetValue(c, Nothing) & vbCrLf
                Case GetType(Boolean)
                    ' Boolean.ToString yields "True" or "False", which are valid Visual Basic
                    ' literals.
                    l = vbTab & c.Name & "." & P.Name & " = " & (P.GetValue(c, Nothing)).ToString() & vbCrLf


                Case GetType(System.Drawing.Size)

                    Dim Size As Size = P.GetValue(c, Nothing)
                    l = vbTab & c.Name & "." & P.Name & " = New " & P.PropertyType.ToString() & "(" & Size.Width & "," & Size.Height & ")" & vbCrLf

                Case GetType(System.Drawing.Point)
                    Dim Point As Point = P.GetValue(c, Nothing)
                    l = vbTab & c.Name & "." & P.Name & " = New " & P.PropertyType.ToString() & "(" & Point.X & "," & Point.Y & ")" & vbCrLf


                Case GetType(System.Drawing.Font)

                    Dim F As Font = P.GetValue(c, Nothing)
                    ' Commas in the size become dots for cultures that use a decimal comma, and
                    ' the ! suffix makes a Single literal. For example, Arial 9.75 Regular in
                    ' points gives New System.Drawing.Font("Arial",9.75!, 0, 3, CType(0, Byte)).
                    l = vbTab & c.Name & "." & P.Name & " = New " & P.PropertyType.ToString() & "(" & """" & F.Name & """,".ToString & F.Size.ToString.Replace(",", ".") & "!, " & CInt(F.Style).ToString
                    l = l & ", " & CInt(F.Unit).ToString & _
                        ", " & "CType(0, Byte))" & vbCrLf
                Case GetType(System.Windows.Forms.DockStyle)
                    Dim DockStyle As DockStyle = P.GetValue(c, Nothing)
                    ' Written as the fully qualified enum member, e.g.
                    ' System.Windows.Forms.DockStyle.Fill.
                    l = vbTab & c.Name & "." & P.Name & " =  " & P.PropertyType.ToString & "." & DockStyle.ToString & vbCrLf

                Case GetType(System.Windows.Forms.AnchorStyles)
                    Dim AnchorStyles As AnchorStyles = P.GetValue(c, Nothing)
                    ' Concatenating the enum yields its numeric value, so combined flags such as
                    ' Top Or Left are written as 5.
                    l = vbTab & c.Name & "." & P.Name & " =  " & AnchorStyles & vbCrLf

                Case GetType(System.Windows.Forms.Padding)
                    Dim Padding As Padding = P.GetValue(c, Nothing)
                    l = vbTab & c.Name & "." & P.Name & " =  New " & P.PropertyType.ToString & "(" & Padding.Left & "," & Padding.Top & "," & Padding.Right & "," & Padding.Bottom & ")" & vbCrLf

                ' Object-typed properties are emitted only for BindingSource and String values;
                ' any other value produces no line.
                Case GetType(Object)
                    Dim Obj = P.GetValue(c, Nothing)
                    If Obj IsNot Nothing Then

                        If Obj.GetType.Equals(GetType(BindingSource)) Then
                            Dim BindingSource As BindingSource = P.GetValue(c, Nothing)
                            ' A BindingSource value is replaced by a lookup in CollectionOfItmes
                            ' keyed by its DataMember, or by the DataTable's TableName when that is
                            ' empty. ColumnCount and RowCount are then kept out,
                            ' and a DataGridView builds its columns from the source.
                            Dim SourceKey As String = BindingSource.DataMember
                            If SourceKey = "" AndAlso TypeOf BindingSource.DataSource Is DataTable Then SourceKey = CType(BindingSource.DataSource, DataTable).TableName
                            l = vbTab & c.Name & "." & P.Name & " = CollectionOfItmes(""" & SourceKey & """)" & vbCrLf
                            IgnoreList.Add("ColumnCount", "ColumnCount")
                            IgnoreList.Add("RowCount", "RowCount")
                            If TypeOf c Is DataGridView Then
                                l &= vbTab & c.Name & ".AutoGenerateColumns = True" & vbCrLf
                            End If
                        ElseIf Obj IsNot Nothing AndAlso TypeOf Obj Is String Then

                            Dim s As String = P.GetValue(c, Nothing)
                            s = s.Replace("""", """""")
                            s = s.Replace(vbCrLf, """ & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """)
                            s = s.Replace(vbCr, """ & Global.Microsoft.VisualBasic.ChrW(13) & """)
                            s = s.Replace(vbLf, """ & Global.Microsoft.VisualBasic.ChrW(10) & """)
                            l = vbTab & c.Name & "." & P.Name & " = """ & s & """" & vbCrLf


                        Else

                        End If
                    Else
                        Try

                        Catch ex As Exception
                            Logging.TraceError(ex)
                        End Try
                    End If
                Case GetType(System.Drawing.Color)
                    Dim Color As Color = P.GetValue(c, Nothing)
                    ' System colors go through SystemColors and known names through Color; any
                    ' other color is written as its ARGB integer, e.g. opaque RGB(1,2,3) becomes
                    ' FromArgb(-16711165).
                    If Color.IsSystemColor Then
                        l = vbTab & c.Name & "." & P.Name & " = System.Drawing.SystemColors." & Color.Name & vbCrLf
                    ElseIf Color.IsNamedColor Then
                        l = vbTab & c.Name & "." & P.Name & " = System.Drawing.Color." & Color.Name & vbCrLf
                    Else
                        l = vbTab & c.Name & "." & P.Name & " = System.Drawing.Color.FromArgb(" & Color.ToArgb & ")" & vbCrLf
                    End If
                Case Else


                    ' Enums are written as their numeric value. The listed types are skipped
                    ' silently, and any other unhandled type is logged and skipped.
                    If P.PropertyType.IsEnum Then
                        l = vbTab & c.Name & "." & P.Name & " =  " & (P.GetValue(c, Nothing)) & vbCrLf
                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.Cursor) Then
                    ElseIf P.PropertyType Is GetType(System.Drawing.Rectangle) Then
                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.ContextMenu) Then
                    ElseIf P.PropertyType Is GetType(System.Drawing.Image) Then
                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.TreeNodeCollection) Then
                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.ImageList) Then
                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.RichTextBox) Then
                    ElseIf P.PropertyType Is GetType(TS_ToolStrip) Then

                    ElseIf P.PropertyType Is GetType(System.Windows.Forms.FlatButtonAppearance) Then

                    Else


                        Logging.TraceWarning("NOT FOUND " & c.Name & " " & P.PropertyType.ToString(), Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                    End If

            End Select

            ' l is still empty when nothing was rendered, so nothing is appended; an exception
            ' anywhere above skips this property without a line.
            AssignText &= l

        Catch ex As Exception

        End Try


    End Sub


End Class
