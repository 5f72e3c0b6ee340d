Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>What the tests share: the add-in's registry key, waiting, and answering dialogs.</summary>
Friend Module Helpers
    Private Const KeyName As String = "Software\Eldetia GmbH\TS_EasySuccess"

    ''' <summary>Sets a value of the key the add-in reads; Nothing removes it.</summary>
    Public Sub SetRegistry(name As String, value As String)
        Using key = Registry.LocalMachine.CreateSubKey(KeyName)
            If value Is Nothing Then key.DeleteValue(name, False) Else key.SetValue(name, value)
        End Using
    End Sub

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim until = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Return False
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs action and answers each dialog it opens, as a user would: a message box is read and
    ''' closed, another form is confirmed with its accept button (or closed with accept False).
    ''' Returns the text of each message box and the title of each form.
    ''' </summary>
    Public Function AnswerDialogs(action As Action, Optional accept As Boolean = True) As List(Of String)
        Dim seen As New List(Of String)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each form In Application.OpenForms.Cast(Of Form).ToList()
                                           Dim text = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           seen.Add(If(text Is Nothing, form.Text, CStr(text.GetValue(form))))
                                           Dim ok = TryCast(form.AcceptButton, Button)
                                           If text Is Nothing AndAlso accept AndAlso ok IsNot Nothing Then ok.PerformClick() Else form.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return seen
    End Function
End Module
