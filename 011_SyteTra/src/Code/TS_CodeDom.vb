Imports System.Windows.Forms
Imports System.CodeDom.Compiler
Imports System.CodeDom
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Reflection
Imports System.IO
Imports System.Data
Imports System.ComponentModel

Namespace Code
''' <summary>
''' Klasse um Codezeilen zu kompilieren
''' </summary>
''' <remarks></remarks>
Public Class TS_CodeDom

    ''' <summary>
    ''' Assembly aus SourceCode erstellen
    ''' </summary>
    ''' <param name="SourceCode">Quellcode</param>
    ''' <param name="DisplayError">True = Fehler im Notifier ausgeben</param>
    ''' <param name="ListOfReference">Liste mit Referenzen auf ergänzende Assemblies</param>
    ''' <param name="AssemblyName">Name für die Datei, wenn ein Name über GAC verfügbar gmacht wird</param>
    ''' <returns></returns>
    ''' <remarks>EldeTia-Assembly: 7.x.x</remarks>
    Public Shared Function GetAssembyFromSource(ByVal SourceCode As String, ByVal DisplayError As Boolean, Optional ByVal ListOfReference As List(Of String) = Nothing, Optional AssemblyName As String = "") As Assembly
        ' Input that is empty or only whitespace returns Nothing before any folder or compiler
        ' work is done. A Nothing SourceCode throws on Trim.
        If SourceCode.Trim = "" Then Return Nothing
        Dim Filename As String = ""
        ' When a name is given, the compiled assembly is kept as a file in a folder under the
        ' user's local application data, named after the product. On later calls the existing file
        ' is loaded instead of compiling, so changes to SourceCode take effect only after that
        ' file is removed. Without a name, Filename stays empty and every call compiles anew.
        If AssemblyName <> "" Then
            Dim AssemblyDir As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\EldeTia\" & My.Application.Info.ProductName & "\Assembly")
            If Not AssemblyDir.Exists Then AssemblyDir.Create()
            Filename = AssemblyDir.FullName & "\" & AssemblyName
            If File.Exists(Filename) Then
                'Assembly aus Datei starten
                Logging.TraceInformation("Lade vohandene Assembly: " & Filename)
                ' The cached path returns at once, so DisplayError and ListOfReference play no
                ' part when the file already exists.
                Dim AssemblyFromFile As Assembly = Assembly.LoadFrom(Filename)
                Return AssemblyFromFile
            End If
        End If
        Dim compiler As CodeDomProvider = New VBCodeProvider()
        ' Set options. 
        Dim cp As CompilerParameters = New CompilerParameters()
        With cp
            .GenerateInMemory = True
            .GenerateExecutable = False
            ' Setting OutputAssembly makes the compiler write the library to the cache path, which
            ' is the file the File.Exists check finds on the next call with the same name.
            If Not String.IsNullOrEmpty(Filename) Then .OutputAssembly = Filename

            ' References to other assemblies. 
            .ReferencedAssemblies.Add("System.dll")
            .ReferencedAssemblies.Add("System.Core.dll")
            .ReferencedAssemblies.Add("System.Windows.Forms.dll")
            .ReferencedAssemblies.Add("System.Data.dll")
            .ReferencedAssemblies.Add("System.Drawing.dll")
            ' System.xml.dll is referenced by full path from the framework folder under WinDir,
            ' and the 4.0 folder is preferred over the 2.0 folder. If neither file exists, or
            ' WinDir is unset, no System.xml reference is added here.
            Dim WinDir As String = Environment.GetEnvironmentVariable("WinDir")
            If Not String.IsNullOrEmpty(WinDir) Then
                Dim FI As New FileInfo(Path.Combine(WinDir, "Microsoft.NET\Framework\v4.0.30319\System.xml.dll"))
                Dim FIorg As New FileInfo(Path.Combine(WinDir, "Microsoft.NET\Framework\v2.0.50727\System.xml.dll"))
                If FI.Exists Then
                    .ReferencedAssemblies.Add(FI.FullName)
                    ' Caller entries that name the other framework's System.xml.dll are rewritten
                    ' to the chosen path, so the same library is not referenced from two framework
                    ' folders. The match ignores case and surrounding spaces. The rewrite changes
                    ' the caller's List itself, because the list object is shared with the caller.
                    If ListOfReference IsNot Nothing AndAlso ListOfReference.Count > 0 Then
                        For i As Integer = 0 To ListOfReference.Count - 1
                            If ListOfReference(i).ToUpper.Trim = FIorg.FullName.ToUpper.Trim Then ListOfReference(i) = FI.FullName
                        Next
                    End If
                ElseIf FIorg.Exists Then
                    .ReferencedAssemblies.Add(FIorg.FullName)
                    If ListOfReference IsNot Nothing AndAlso ListOfReference.Count > 0 Then
                        For i As Integer = 0 To ListOfReference.Count - 1
                            If ListOfReference(i).ToUpper.Trim = FI.FullName.ToUpper.Trim Then ListOfReference(i) = FIorg.FullName
                        Next
                    End If

                End If
            End If

            ' Each caller reference is added only if no entry already added matches it, ignoring
            ' case and spaces. For example, "system.dll" is skipped because of the default
            ' "System.dll". A name that appears twice in the list is added once, since the first
            ' copy is already in the collection when the second is checked.
            If ListOfReference IsNot Nothing Then
                For Each Ass As String In ListOfReference
                    Dim Found As Boolean = False
                    For Each Name As String In .ReferencedAssemblies
                        If Ass.Trim.ToUpper = Name.Trim.ToUpper Then Found = True
                    Next
                    If Found = False Then .ReferencedAssemblies.Add(Ass)
                Next
            End If

            ' Set other options.
            .CompilerOptions = "/Target:Library"
            .IncludeDebugInformation = True
        End With
        Logging.TraceInformation("Starte CompileAssemblyFromSource")
        ' Compilation happens only after all references and options are set on cp. The trace lines
        ' around the call bracket its duration in the log.
        Dim result As CompilerResults = compiler.CompileAssemblyFromSource(cp, SourceCode)
        Logging.TraceInformation("Fertig mit: CompileAssemblyFromSource")
        ' Errors holds warnings as well as errors. Each kind goes into its own text, which gets a
        ' header line on its first entry and then one line per item: line/column, message and
        ' error number. For example, one error at 3/10 yields the header plus "Fehler in
        ' Zeile/Spalte: 3/10 …".
        If result.Errors.Count > 0 Then
            Dim ErrorText As String = ""
            Dim WarningText As String = ""
            For Each e As CompilerError In result.Errors
                If e.IsWarning Then
                    If WarningText = "" Then WarningText &= "Warnings building Assembly: " & vbNewLine
                    WarningText &= "WARNING in Zeile/Spalte: " & e.Line & "/" & e.Column & " " & e.ErrorText & " (" & e.ErrorNumber & ")" & vbNewLine
                Else
                    If ErrorText = "" Then ErrorText &= "Errors building Assembly: " & vbNewLine
                    ErrorText &= "Fehler in Zeile/Spalte: " & e.Line & "/" & e.Column & " " & e.ErrorText & " (" & e.ErrorNumber & ")" & vbNewLine
                End If
            Next
            ' Both texts are always logged. DisplayError only chooses whether they are also shown
            ' in the Notifier or kept in the log only.
            If DisplayError Then
                If ErrorText <> "" Then Logging.TraceError("Fehler in Code", ErrorText, Nothing, Log.TraceMessage.DisplayTypes.Notifier)
                If WarningText <> "" Then Logging.TraceWarning(WarningText, Nothing, Log.TraceMessage.DisplayTypes.Notifier)
            Else
                If ErrorText <> "" Then Logging.TraceError("Fehler in Code", ErrorText, Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
                If WarningText <> "" Then Logging.TraceWarning(WarningText, Nothing, Log.TraceMessage.DisplayTypes.Log_Only)
            End If
            ' If the only entries are warnings, the compiled assembly is still returned. Any real
            ' error gives Nothing.
            If result.Errors.HasErrors Then Return Nothing
            Return result.CompiledAssembly
        Else
            Return result.CompiledAssembly
        End If
    End Function

    ''' <summary>
    ''' Funkioniert nicht sauber
    ''' </summary>
    ''' <param name="SourceCode"></param>
    ''' <param name="DisplayError"></param>
    ''' <param name="ListOfReference"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCompilerFromSource(ByVal SourceCode As String, ByVal DisplayError As Boolean, Optional ByVal ListOfReference As List(Of String) = Nothing) As CompilerResults
        ' Unlike GetAssembyFromSource, this does no caching and no empty-source check. It adds no
        ' System.Core or System.xml reference, adds caller references without removing duplicates,
        ' and omits debug information. It returns the raw CompilerResults, so the caller must
        ' inspect Errors and CompiledAssembly itself.
        Dim compiler As CodeDomProvider = New VBCodeProvider()
        ' Set options. 
        Dim cp As CompilerParameters = New CompilerParameters()
        With cp
            .GenerateInMemory = True
            .GenerateExecutable = False

            ' References to other assemblies. 
            .ReferencedAssemblies.Add("System.dll")
            .ReferencedAssemblies.Add("System.Windows.Forms.dll")
            .ReferencedAssemblies.Add("System.Data.dll")
            .ReferencedAssemblies.Add("System.Drawing.dll")

            If ListOfReference IsNot Nothing Then
                For Each Assembly As String In ListOfReference
                    .ReferencedAssemblies.Add(Assembly)
                Next
            End If

            ' Set other options.
            .CompilerOptions = "/Target:Library"
            .IncludeDebugInformation = False
        End With

        Dim result As CompilerResults = compiler.CompileAssemblyFromSource(cp, SourceCode)

        Return result

    End Function

    ''' <summary>
    ''' Finder nach Method
    ''' </summary>
    ''' <param name="Assembly">Assembly</param>
    ''' <param name="Modul">Modul in dem die Method sich befindet</param>
    ''' <param name="Method">Name der Methode</param>
    ''' <returns>MethodeInfo;  Nothing wenn nichts gefunden werden konnte</returns>
    ''' <remarks></remarks>
    Public Shared Function FindMethod(ByVal Assembly As Assembly, ByVal Modul As String, ByVal Method As String) As MethodInfo
        If Assembly IsNot Nothing Then
            ' Only the first module of the assembly is searched. GetModules(False) leaves out
            ' resource modules. Modul must be the full type name, including namespace, as
            ' Module.GetType expects it.
            Dim ContainingModules As [Module]() = Assembly.GetModules(False)
            Dim CallModul As Type = ContainingModules(0).GetType(Modul)
            If CallModul IsNot Nothing Then
                ' The flags find shared methods only, public or not. An instance method of that
                ' name is not found, and overloads sharing the name make GetMethod throw an
                ' ambiguity exception. Nothing is returned when the assembly is Nothing, the type
                ' is missing, or no such method exists.
                Dim CallMethod As MethodInfo = CallModul.GetMethod(Method, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                Return CallMethod
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Finder nach Member
    ''' </summary>
    ''' <param name="Assembly">Assembly</param>
    ''' <param name="Modul">Modul in dem Member sich befindet</param>
    ''' <param name="Member">Name des Members</param>
    ''' <returns>Array mit einem Inhalt vom Typ MemberInfo</returns>
    ''' <remarks></remarks>
    Public Shared Function FindMember(ByVal Assembly As Assembly, ByVal Modul As String, ByVal Member As String) As Array
        Throw New Exception("Nicht Fertig")
    End Function

    ''' <summary>
    ''' Übernimmt alle Namen und Werte eines Enums in eine Datatable
    ''' </summary>
    ''' <param name="enumType"></param>
    ''' <returns></returns>
    ''' <remarks> EldeTia-Assembly:  7.00.140 </remarks>
    Public Shared Function EnumToTable(enumType As Type) As DataTable
        ' GetNames and GetValues list members in the same order, so index i pairs a name with its
        ' value. Each member becomes one row. For example, a member Red = 1 carrying a Description
        ' "Rot" gives Key "Red", Value 1, Description "Rot". Without the attribute, Description
        ' repeats "Red".
        Dim nameArray As String() = [Enum].GetNames(enumType)
        Dim valuesArray As Array = [Enum].GetValues(enumType)
        Dim TBL As New DataTable
        TBL.Columns.Add("Key", GetType(String))
        TBL.Columns.Add("Value", GetType(Integer))
        TBL.Columns.Add("Description", GetType(String))
        For i As Integer = 0 To nameArray.Length - 1
            Dim NewRow As DataRow = TBL.NewRow
            NewRow("Key") = nameArray(i)
            ' The Value column is typed Integer, so each underlying value passes through CInt.
            NewRow("Value") = CInt(valuesArray.GetValue(i))
            NewRow("Description") = GetEnumDescription(enumType.GetEnumValues(i))
            TBL.Rows.Add(NewRow)
        Next
        Return TBL
    End Function

    ''' <summary>
    ''' BindEnumToListControl
    ''' </summary>
    ''' <param name="enumType"></param>
    ''' <param name="_ctl"></param>
    ''' <remarks> EldeTia-Assembly:  7.00.140 </remarks>
    Public Shared Sub BindEnumToListControl(enumType As Type, ByRef _ctl As ListControl)
        With _ctl
            ' The list shows the Key column (the member name, not the Description). SelectedValue
            ' yields the Integer from the Value column.
            .DataSource = EnumToTable(enumType)
            .ValueMember = "Value"
            .DisplayMember = "Key"
        End With
    End Sub

    ''' <summary>
    ''' gibt die Description zu einem Enum zurück
    ''' </summary>
    ''' <param name="enumValue"></param>
    ''' <returns>String die Description</returns>
    ''' <remarks>Wenn nichts gefunden, dann wird Name des Enum zurückgegeben</remarks>
    Public Shared Function GetEnumDescription(enumValue As [Enum]) As String
        ' ToString gives the member name, which is then used to look up the matching public field
        ' of the enum type. The first DescriptionAttribute found on that field supplies the text;
        ' otherwise the name itself is returned.
        Dim valueStr As String = enumValue.ToString()
        Dim fieldInfo As System.Reflection.FieldInfo = enumValue.[GetType]().GetField(valueStr)

        Dim attribs As Object() = fieldInfo.GetCustomAttributes(GetType(DescriptionAttribute), False)

        If attribs.Length > 0 Then
            Dim attrib As DescriptionAttribute = DirectCast(attribs(0), DescriptionAttribute)
            Return attrib.Description
        End If

        Return valueStr
    End Function


End Class
End Namespace
