' Stand-in for the COM class "WScript.Shell" (Windows Script Host) that 011's ShortcutCreator
' makes with CreateObject("WScript.Shell"). Mono's VB runtime finds it by its ProgId in the
' program's folder. Only the members 011 calls: CreateShortcut and the shortcut's properties and
' Save. Save writes the shortcut as a plain text file (one "Name=Value" line a property) at the
' given path, since there is no Windows shell to read .lnk files here.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell
    Public Function CreateShortcut(PathLink As String) As WshShortcut
        Return New WshShortcut(PathLink)
    End Function
End Class

Public Class WshShortcut
    Private ReadOnly FullName As String
    Public Property TargetPath As String
    Public Property Arguments As String
    Public Property WindowStyle As Integer
    Public Property Hotkey As String
    Public Property IconLocation As String
    Public Property Description As String
    Public Property WorkingDirectory As String

    Public Sub New(PathLink As String)
        FullName = PathLink
    End Sub

    Public Sub Save()
        File.WriteAllLines(FullName, {"[Shortcut]", "TargetPath=" & TargetPath, "Arguments=" & Arguments,
                                      "WindowStyle=" & WindowStyle, "Hotkey=" & Hotkey, "IconLocation=" & IconLocation,
                                      "Description=" & Description, "WorkingDirectory=" & WorkingDirectory})
    End Sub
End Class
