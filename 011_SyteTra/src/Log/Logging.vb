Imports System.IO
Imports System.Collections.Generic
Imports SyteTra.Log

Namespace Log

''' <summary>
''' Writes to one file per day whose path comes from fileformat, and adds itself to Trace.Listeners.
''' Each Initialize deletes *.log files in that folder that are older than LogExceedDays.
''' </summary>
Public Class LogTraceListener : Inherits TraceListener

    Private _logFile As FileInfo = Nothing
    ''' <summary>
    ''' Composite format that String.Format fills with DateTime.Now, giving one file name per day.
    ''' The relative path resolves against the process's current directory.
    ''' </summary>
    Private fileformat As String = ".\log\{0:yyyy-MM-dd}.log"
    Private writer As TextWriter = Nothing
    ''' <summary>
    ''' Read only inside Initialize, so a new value takes effect at the next Initialize, which is
    ''' construction or the day change.
    ''' </summary>
    Private _logExceedDays As Integer = 30

    ''' <summary>
    ''' Declared without a type, so the value is an Object; the setter's CType throws
    ''' InvalidCastException for text that is not a number.
    ''' </summary>
    Public Property LogExceedDays
        Get
            Return _logExceedDays
        End Get
        Set(ByVal value)
            _logExceedDays = CType(value, Integer)
        End Set
    End Property

    Public ReadOnly Property LogFile() As FileInfo
        Get
            Return _logFile
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        Name = "Log"
        Initialize()
    End Sub

    ''' <summary>
    ''' path is expected without a trailing backslash, because the separator is added here.
    ''' </summary>
    Public Sub New(ByVal path As String)
        MyBase.New()
        Name = "Log"
        fileformat = path & "\{0:yyyy-MM-dd}.log"
        Initialize()
    End Sub

    ''' <summary>
    ''' The order matters: resolve today's file, make sure its folder exists, prune old files, open
    ''' the writer in append mode so a restart on the same day continues the file, then register. An
    ''' exception at any step is swallowed and can leave writer Nothing, and Write/WriteLine then do
    ''' nothing.
    ''' </summary>
    Private Sub Initialize()
        Try
            _logFile = New FileInfo(String.Format(fileformat, DateTime.Now))

            If Not IO.Directory.Exists(_logFile.DirectoryName) Then
                IO.Directory.CreateDirectory(_logFile.DirectoryName)
            End If

            Dim dirInfo As New DirectoryInfo(_logFile.DirectoryName)
            For Each logFile2Delete As FileInfo In dirInfo.GetFiles("*.log", SearchOption.TopDirectoryOnly)
                ' Uses CreationTime. With LogExceedDays = 30, a file created 31 days ago is
                ' deleted and one created 29 days ago is kept.
                If logFile2Delete.CreationTime < (DateTime.Now - TimeSpan.FromDays(LogExceedDays)) Then
                    'delete file
                    Try
                        logFile2Delete.Delete()
                    Catch ex As Exception
                        'NOP
                    End Try
                End If
            Next

            writer = New StreamWriter(_logFile.FullName, True)

            ' Reinitialisation from checkDate must not add the listener a second time, so the
            ' filter and AutoFlush are set only on first registration.
            If Not Diagnostics.Trace.Listeners.Contains(Me) Then
                Me.Filter = New EventTypeFilter(SourceLevels.All)
                Diagnostics.Trace.Listeners.Add(Me)
                Diagnostics.Trace.AutoFlush = True
            End If
        Catch ex As Exception
            'NOP
        End Try
    End Sub

    ''' <summary>
    ''' Only tests whether today's file exists; the local _logFile hides the field. A missing file
    ''' (a new day, or the file removed from outside) makes it close the writer and run Initialize,
    ''' which opens the new file. The listener stays registered.
    ''' </summary>
    Private Sub checkDate()
        Try
            Dim _logFile As FileInfo = New FileInfo(String.Format(fileformat, DateTime.Now))
            If Not _logFile.Exists Then
                Me.Close()
                Me.Initialize()
            End If
        Catch ex As Exception
            'NOP
        End Try
    End Sub

    ''' <summary>
    ''' After this, writer is Nothing and Write/WriteLine do nothing until Initialize opens a file
    ''' again.
    ''' </summary>
    Public Overloads Overrides Sub Close()
        MyBase.Close()
        Try
            If writer IsNot Nothing Then
                writer.Flush()
                writer.Close()
            End If
            writer = Nothing
        Catch ex As Exception
            'NOP
        End Try
    End Sub

    ''' <summary>
    ''' Prefixes the text with a round-trip ("o") timestamp and adds no line break. The base
    ''' TraceListener writes TraceEvent headers through Write, so such an entry starts with one
    ''' timestamp.
    ''' </summary>
    Public Overloads Overrides Sub Write(ByVal message As String)
        Try
            If writer IsNot Nothing Then
                writer.Write(String.Format("{0:o} {1}", DateTime.Now, message))
            End If
        Catch ex As Exception
            'NOP
        End Try
    End Sub

    Public Overloads Overrides Sub WriteLine(ByVal message As String)
        ' Runs before writing so that the first line after midnight goes into the new day's file
        ' and not the old one.
        checkDate()
        'must check for date!
        Try
            If writer IsNot Nothing Then
                writer.WriteLine(String.Format("{0}", message))
                writer.Flush()
            End If
        Catch ex As Exception
            'NOP
        End Try
    End Sub

End Class

''' <summary>
''' Writes each line with a time, the milliseconds since the previous line and a running counter,
''' and echoes it to the console. The file path is FolderPath\FileName+Suffix, with &lt;Date&gt; in
''' FileName replaced. A new file is opened on a day change or after the size limit.
''' </summary>
Public Class TS_LogWriter : Inherits TraceListener

    ''' <summary>
    ''' The inner listener that actually writes the file. WriteLine and ChangeLogFileName replace it
    ''' under WritLock.
    ''' </summary>
    Public TextWriter As TextWriterTraceListener
    Private FileName As String
    ''' <summary>
    ''' The day of the file currently open; WriteLine compares it with Today to decide on rollover.
    ''' </summary>
    Private LoggedDay As Date = "01.01.1900"
    Public Property FolderPath As String

    Private Suffix As String
    Private DateFormat As String
    Private DeleteOlderThanDays As Integer
    ''' <summary>
    ''' Time of the last written line, the base for the "+ms" column.
    ''' </summary>
    Private Lastdebugtime As Date
    Public Property DisablePopUpWarnings As Boolean = False
    ''' <summary>
    ''' Line counter that runs across files; it is never reset.
    ''' </summary>
    Public MCount As Integer = 0
    ''' <summary>
    ''' Counts the characters written to the current file (string lengths, not bytes, line breaks
    ''' not counted). It is reset to 0 whenever a new writer is opened.
    ''' </summary>
    Dim Lenght As Integer
    ''' <summary>
    ''' Limit in millions of characters, compared with Lenght. The default 10 rolls over after about
    ''' 10,000,000 characters.
    ''' </summary>
    Public MaxSizeInMB As Integer = 10

    Public Sub ChangeLogFileName(ByVal NewPath As String, ByVal NewFileName As String)
        Me.FolderPath = NewPath
        ChangeLogFileName(NewFileName)
    End Sub

    ''' <summary>
    ''' The notice goes through the module's LogWriter before the switch. When that is this
    ''' instance, the line lands in the old file as a pointer to the new one. GetNewTextWriter then
    ''' stamps LoggedDay and prunes the folder again.
    ''' </summary>
    Public Sub ChangeLogFileName(ByVal NewFileName As String)
        Me.FileName = NewFileName
        Logging.WriteLine("Continue log at: " & GetFullName())
        SyncLock WritLock
            If TextWriter IsNot Nothing Then TextWriter.Close()
            TextWriter = GetNewTextWriter()
            Lenght = 0
        End SyncLock
        ' Resetting the timer makes the next line's elapsed value count from the switch.
        Lastdebugtime = Now()
    End Sub
    Private Shared IsWriting As Boolean
    Private WritLock As New Object
    ''' <summary>
    ''' Empty, so only WriteLine produces output; headers that the base class sends through Write
    ''' are dropped.
    ''' </summary>
    Overloads Overrides Sub Write(ByVal message As String)
    End Sub
    Overloads Overrides Sub WriteLine(ByVal message As String)

        ' Null or empty messages are ignored and do not advance MCount.
        If String.IsNullOrEmpty(message) Then Exit Sub

        IsWriting = True
        SyncLock WritLock

            Try

                ' A new writer is needed on a new day or whenever TextWriter is Nothing: the first
                ' call, after the size limit, or after a caught exception.
                If LoggedDay <> Today Or TextWriter Is Nothing Then
                    If TextWriter IsNot Nothing Then TextWriter.Close()
                    TextWriter = Me.GetNewTextWriter()
                    Lenght = 0
                End If

                ' A message starting with "0:" restarts the timer, so its own elapsed value is
                ' close to zero.
                If message.StartsWith("0:") Then Lastdebugtime = Now()
                Dim ms As Integer
                ' A Date that was never set equals the time-only literal (midnight of the minimum
                ' date). The first line therefore keeps ms = 0.
                If Lastdebugtime = CDate("00:00:00") Then
                    Lastdebugtime = Now()
                Else
                    ms = CInt(Now.Subtract(Lastdebugtime).TotalMilliseconds)
                End If
                MCount += 1
                ' Prefix layout: long time, "." and milliseconds padded to 3 digits, " +" and
                ' elapsed ms right-aligned in 7 characters, then the counter. Example: ms = 42,
                ' MCount = 15 gives "<time>.007 +     42 15 ". Right keeps only the last 7 digits
                ' of larger values.
                Dim rt As String = Now.ToLongTimeString & "." & Right("000" & Now.Millisecond, 3) & " +" & Right("       " & CStr(ms), 7) & " " & MCount & " "
                Lastdebugtime = Now()
                If TextWriter IsNot Nothing Then
                    Lenght += rt.Length
                    Lenght += message.Length
                    TextWriter.WriteLine(rt & message)
                    TextWriter.Flush()
                    ' Once over the limit, the writer is closed and cleared. The next call reaches
                    ' the rollover branch and GetNewTextWriter picks the name again from the
                    ' current time.
                    If Lenght > 1000000 * MaxSizeInMB Then
                        Lenght = 0
                        TextWriter.Close()
                        TextWriter = Nothing
                    End If
                End If

                ' The console echo happens even when no file writer could be opened.
                Console.WriteLine(rt & message)

            Catch ex As Exception
                ' Clearing the writer makes the next call try to open a new file.
                TextWriter = Nothing
            End Try

        End SyncLock
        IsWriting = False
    End Sub

    ''' <summary>
    ''' Only stores settings and registers; no file is opened until the first WriteLine. The filter
    ''' also sets the module-wide Logging.LogLevel, so the most recently constructed writer decides
    ''' what Logging lets through.
    ''' </summary>
    Public Sub New(ByVal FolderPath As String, ByVal FileName As String, Optional ByVal Suffix As String = ".txt", Optional ByVal DateFormat As String = "dd.MM.yyyy HH.mm.ss", Optional ByVal DeleteOlderThanDays As Integer = 30, Optional ByVal AddToDefault As Boolean = True, Optional ByVal filter As SourceLevels = SourceLevels.All, Optional ByVal DisablePopUpWarnings As Boolean = False)
        MyBase.New
        Me.FolderPath = FolderPath
        Me.FileName = FileName
        Me.Suffix = Suffix
        Me.DateFormat = DateFormat
        Me.DeleteOlderThanDays = DeleteOlderThanDays
        Me.Filter = New EventTypeFilter(filter)

        ' Only the single named values are mapped; a combined flag value matches no case and
        ' leaves LogLevel unchanged. Critical counts as Error, and ActivityTracing counts as
        ' Verbose.
        Select Case filter
            Case SourceLevels.All
                Logging.LogLevel = TraceLevel.Verbose
            Case SourceLevels.Critical
                Logging.LogLevel = TraceLevel.Error
            Case SourceLevels.Error
                Logging.LogLevel = TraceLevel.Error
            Case SourceLevels.Information
                Logging.LogLevel = TraceLevel.Info
            Case SourceLevels.Off
                Logging.LogLevel = TraceLevel.Off
            Case SourceLevels.Warning
                Logging.LogLevel = TraceLevel.Warning
            Case SourceLevels.Verbose
                Logging.LogLevel = TraceLevel.Verbose
            Case SourceLevels.ActivityTracing
                Logging.LogLevel = TraceLevel.Verbose
        End Select

        Me.DisablePopUpWarnings = DisablePopUpWarnings
        If AddToDefault Then
            Debug.Listeners.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Stamps LoggedDay, makes sure the folder exists, prunes old files and opens the listener on
    ''' GetFullName. It returns Nothing when the folder cannot be created; WriteLine then writes to
    ''' the console only.
    ''' </summary>
    Public Function GetNewTextWriter() As TextWriterTraceListener
        LoggedDay = Today
        Dim Dir As New DirectoryInfo(Me.FolderPath)
        If Not Dir.Exists Then
            Try
                Dir.Create()
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        ' DirectoryInfo caches Exists, so Refresh is needed for the check below to see the folder
        ' that Create just made.
        Dir.Refresh()
        If Dir.Exists Then
            ' An Integer used as a condition: 0 turns pruning off, and any other value turns it
            ' on.
            If Me.DeleteOlderThanDays Then
                ' Matches every file with the suffix (for example "*.txt") in the folder, not only
                ' this writer's. With 30 days, a file last written 31 days ago is deleted.
                For Each fi As FileInfo In Dir.GetFiles("*" & Me.Suffix)
                    If fi.LastWriteTime.AddDays(Me.DeleteOlderThanDays) < Today Then
                        Try
                            fi.Delete()
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            Return New TextWriterTraceListener((Me.GetFullName))
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Replaces every "&lt;Date&gt;" (case-insensitive, from the first character, no count limit)
    ''' with Now in DateFormat, then adds folder and suffix. With the module defaults this gives
    ''' &lt;app&gt;\Log\Log_&lt;dd.MM.yyyy HH.mm.ss&gt;@.txt, so each reopening usually gets a new
    ''' name.
    ''' </summary>
    Public Function GetFullName() As String
        Dim at As String
        at = Replace(FileName, "<Date>", Format(Now, DateFormat), 1, -1, CompareMethod.Text)
        at = Me.FolderPath & "\" & at & Me.Suffix
        _FullName = at
        Return at
    End Function
    Dim _FullName As String = ""
    ''' <summary>
    ''' Holds the last path built by GetFullName; it is empty until that runs.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property


End Class

''' <summary>
''' One log entry: the level and display type that LogAndDisplayLastMessage acts on, plus the texts
''' it formats for the file, the notifier and a tree node.
''' </summary>
Public Class TraceMessage
    Implements IDisposable

    Public Exception As Exception
    Private _MessageText As String
    Public Property MessageText As String
        Get
            If _MessageText Is Nothing Then Return Nothing
            ' Substitutes NUL characters on every read while the stored text stays unchanged.
            ' Example: "a", NUL, "b" reads as "a <NULL> b".
            Return _MessageText.Replace(Chr(0), " <NULL> ")
        End Get
        Set(value As String)
            _MessageText = value
        End Set
    End Property
    Public [Object] As Object
    Public ActionClass As Object
    Public Level As TraceLevel = TraceLevel.Info

    ''' <summary>
    ''' MsgBox leads to a message box and Notifier to Notifier.Notify. Log_Only and StatusBar are
    ''' only logged and passed to the trace viewer.
    ''' </summary>
    Enum DisplayTypes
        MsgBox
        Notifier
        Log_Only
        StatusBar
    End Enum
    Public DisplayType As DisplayTypes = TraceMessage.DisplayTypes.Notifier
    Public CreateDate As Date
    Private _TitelText As String
    ''' <summary>
    ''' A title given to the constructor wins. Nothing or "" (equal under VB string comparison)
    ''' falls back to a title chosen by Level, and Off uses the Else branch.
    ''' </summary>
    Public ReadOnly Property Titel As String
        Get
            If _TitelText = "" Then
                Select Case Level
                    Case Diagnostics.TraceLevel.Error : Return "Fehler"
                    Case Diagnostics.TraceLevel.Info : Return "Information"
                    Case Diagnostics.TraceLevel.Warning : Return "Warnung"
                    Case Diagnostics.TraceLevel.Verbose : Return "Benutzer"
                    Case Else : Return "Hinweis"
                End Select
            Else
                Return _TitelText
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stacks the message, the exception message and at most one inner exception message on
    ''' separate lines.
    ''' </summary>
    Public ReadOnly Property NotifierText As String
        Get
            If Me.Exception Is Nothing Then
                Return Me.MessageText
            ElseIf Me.Exception.InnerException Is Nothing Then
                Return Me.MessageText & vbCrLf & Exception.Message
            Else
                Return MessageText & vbCrLf & Me.Exception.Message & vbCrLf & Me.Exception.InnerException.Message
            End If
        End Get
    End Property
    ''' <summary>
    ''' A one-line form: CRLF is replaced by spaces, and with an exception it reads "message:
    ''' exception message".
    ''' </summary>
    Public ReadOnly Property NodeText As String
        Get
            If Me.Exception Is Nothing Then
                If Me.MessageText IsNot Nothing Then
                    Return Me.MessageText.Replace(vbCrLf, " ")
                Else
                    Return ""
                End If
            Else
                Return (Me.MessageText & ": " & Me.Exception.Message).Replace(vbCrLf, " ")
            End If
        End Get
    End Property
    Public ReadOnly Property LineText As String
        Get
            ' Level.ToString's first letter marks the entry, for example "| E | text" for Error or
            ' "| W | text" for Warning.
            Dim Text As String = "| " & Level.ToString.Substring(0, 1) & " | " & Me.MessageText
            ' Exception.ToString includes the stack trace; flattening CRLF keeps the whole entry
            ' on one line of the log file.
            If Exception IsNot Nothing Then Text &= " | " & Exception.ToString
            Return Text.Replace(vbCrLf, " ")
        End Get
    End Property
    Public Sub New(ByVal Titel As String, ByVal MessageText As String, ByVal Exception As Exception, ByVal Level As TraceLevel, ByVal DisplayType As DisplayTypes, ByVal Parent_Object As Object, ByVal ActionClass As Object)
        MyClass.New(Titel, MessageText, Exception, Level, DisplayType)
        Me.Object = Parent_Object
        Me.ActionClass = ActionClass
    End Sub
    ''' <summary>
    ''' The raw title is stored so that Titel can tell whether one was given. CreateDate records
    ''' when the entry was built.
    ''' </summary>
    Public Sub New(ByVal Titel As String, ByVal MessageText As String, ByVal Exception As Exception, ByVal Level As TraceLevel, ByVal DisplayType As DisplayTypes)
        _TitelText = Titel
        Me.MessageText = MessageText
        Me.Exception = Exception
        Me.Level = Level
        Me.DisplayType = DisplayType
        Me.CreateDate = Now()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Drops references so that entries pruned from ListOfMessages do not keep exceptions or
        ' caller objects alive.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Exception = Nothing
                Me.Object = Nothing
                Me.ActionClass = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
    End Sub
#End Region

End Class

End Namespace

''' <summary>
''' Static front end shared by the whole application; ListOfMessages, LogWriter and LogLevel are its
''' common state.
''' </summary>
Public Module Logging

    'http://stackoverflow.com/questions/8827040/how-can-i-export-read-trace-messages-logged-in-my-application-from-within-my

    Public ListOfMessages As New List(Of SyteTra.Log.TraceMessage)

    ''' <summary>
    ''' Keeps the message, writes and shows it, trims the history, then forwards it to an open trace
    ''' viewer. Any exception is swallowed, so a failing display also skips the trim and the viewer.
    ''' </summary>
    Private Sub Add(ByVal Message As SyteTra.Log.TraceMessage)
        Try
            ListOfMessages.Add(Message)
            LogAndDisplayLastMessage(Message)
            ' Past 20000 entries, indices 7000 down to 0 (the 7001 oldest) are removed. Going
            ' backwards keeps the indices still to visit valid: 20001 entries leave 13000.
            ' Cleaning blocks a second trim started from inside this one.
            If ListOfMessages.Count > 20000 And Not Cleaning Then
                Cleaning = True
                For i As Integer = 7000 To 0 Step -1
                    Try
                        Dim tm As SyteTra.Log.TraceMessage = ListOfMessages.Item(i)
                        ListOfMessages.RemoveAt(i)
                        tm.Dispose()
                    Catch ex As Exception
                        LogWriter.WriteLine("--------->" & ex.Message)
                    End Try
                Next
                Cleaning = False
            End If
            If Form_TraceViewer.Form IsNot Nothing Then
                Form_TraceViewer.AddMessage(Message)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private _LogWriter As Diagnostics.TraceListener
    Public Property LogWriter() As SyteTra.Log.TS_LogWriter
        Get
            ' Created on first use with the folder Log under the application directory and a
            ' 30-day retention. Its constructor also sets LogLevel to Verbose and adds it to
            ' Debug.Listeners.
            If _LogWriter Is Nothing Then _LogWriter = New SyteTra.Log.TS_LogWriter(My.Application.Info.DirectoryPath & "\Log", "Log_<Date>@", ".txt", "dd.MM.yyyy HH.mm.ss", 30, True, SourceLevels.All, False)
            Return _LogWriter
        End Get
        Set(ByVal value As SyteTra.Log.TS_LogWriter)
            ' Replacing the writer unregisters, closes and disposes the old one, but not when the
            ' same instance is assigned again.
            If _LogWriter IsNot Nothing AndAlso _LogWriter IsNot value Then
                Debug.Listeners.Remove(_LogWriter)
                Dim oldWriter As SyteTra.Log.TS_LogWriter = TryCast(_LogWriter, SyteTra.Log.TS_LogWriter)
                If oldWriter IsNot Nothing AndAlso oldWriter.TextWriter IsNot Nothing Then oldWriter.TextWriter.Close()
                _LogWriter.Dispose()
            End If
            _LogWriter = value
        End Set
    End Property

    Public DisablePopUpWarnings As Boolean = False
    ''' <summary>
    ''' Receives the LineText of errors and warnings only.
    ''' </summary>
    Public SecondLogWriter As System.Diagnostics.TraceListener
    ''' <summary>
    ''' Compared as a number: Off 0, Error 1, Warning 2, Info 3, Verbose 4. It stays 0 until a
    ''' TS_LogWriter is constructed.
    ''' </summary>
    Public LogLevel As TraceLevel
    Private Cleaning As Boolean
    ''' <summary>
    ''' Checks the field, so the call never creates the writer. Without one, the text goes straight
    ''' to Trace.TraceError with no LogLevel check; with one, it needs LogLevel at Error or above.
    ''' </summary>
    Public Sub TraceError(ByVal Message As String)
        If _LogWriter Is Nothing Then
            Trace.TraceError(Message)
        Else
            If LogLevel >= 1 Then
                Add(New SyteTra.Log.TraceMessage("Fehler", Message, Nothing, TraceLevel.Error, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a writer, a Nothing exception writes nothing and otherwise only its stack trace is
    ''' written. With a writer the entry uses a fixed title and text.
    ''' </summary>
    Public Sub TraceError(ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
            Else
                Trace.TraceError(ex.StackTrace)
            End If
        Else
            If LogLevel >= 1 Then
                Add(New SyteTra.Log.TraceMessage("Fehler", "Fehler", ex, TraceLevel.Error, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a writer, the fallback text is "message(exception message): stack trace".
    ''' </summary>
    Public Sub TraceError(ByVal Message As String, ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceError(String.Format("{0}", Message))
            Else
                Trace.TraceError(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 1 Then
                Add(New SyteTra.Log.TraceMessage("Fehler", Message, ex, TraceLevel.Error, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    Public Sub TraceError(ByVal Titel As String, ByVal Message As String, ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceError(String.Format("{0}", Message))
            Else
                Trace.TraceError(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 1 Then
                Add(New SyteTra.Log.TraceMessage(Titel, Message, ex, TraceLevel.Error, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The only TraceError overload that lets the caller choose how the entry is displayed.
    ''' </summary>
    Public Sub TraceError(ByVal Titel As String, ByVal Message As String, ByVal ex As Exception, ByVal DisplayType As SyteTra.Log.TraceMessage.DisplayTypes)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceError(String.Format("{0}", Message))
            Else
                Trace.TraceError(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 1 Then
                Add(New SyteTra.Log.TraceMessage(Titel, Message, ex, TraceLevel.Error, DisplayType))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as TraceError, gated at Warning (2) and shown through the notifier.
    ''' </summary>
    Public Sub TraceWarning(ByVal Message As String)
        If _LogWriter Is Nothing Then
            Trace.TraceWarning(Message)
        Else
            If LogLevel >= 2 Then
                Add(New SyteTra.Log.TraceMessage("Warnung", Message, Nothing, TraceLevel.Warning, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    Public Sub TraceWarning(ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
            Else
                Trace.TraceWarning(ex.StackTrace)
            End If
        Else
            If LogLevel >= 2 Then
                Add(New SyteTra.Log.TraceMessage("Warnung", "Warnung", ex, TraceLevel.Warning, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    Public Sub TraceWarning(ByVal Message As String, ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceWarning(String.Format("{0}", Message))
            Else
                Trace.TraceWarning(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 2 Then
                Add(New SyteTra.Log.TraceMessage("Warnung", Message, ex, TraceLevel.Warning, SyteTra.Log.TraceMessage.DisplayTypes.Notifier))
            End If
        End If
    End Sub

    Public Sub TraceWarning(ByVal Message As String, ByVal ex As Exception, ByVal DisplayType As SyteTra.Log.TraceMessage.DisplayTypes)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceWarning(String.Format("{0}", Message))
            Else
                Trace.TraceWarning(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 2 Then
                Add(New SyteTra.Log.TraceMessage("Warnung", Message, ex, TraceLevel.Warning, DisplayType))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gated at Info (3) and logged without a popup by default.
    ''' </summary>
    Public Sub TraceInformation(ByVal Message As String)
        If _LogWriter Is Nothing Then
            Trace.TraceInformation(Message)
        Else
            If LogLevel >= 3 Then
                Add(New SyteTra.Log.TraceMessage("Information", Message, Nothing, TraceLevel.Info, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
            End If
        End If
    End Sub

    Public Sub TraceInformation(ByVal Message As String, ByVal DisplayType As SyteTra.Log.TraceMessage.DisplayTypes)
        If _LogWriter Is Nothing Then
            Trace.TraceInformation(Message)
        Else
            If LogLevel >= 3 Then
                Add(New SyteTra.Log.TraceMessage("Information", Message, Nothing, TraceLevel.Info, DisplayType))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a writer, a Nothing exception writes nothing.
    ''' </summary>
    Public Sub TraceInformation(ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
            Else
                Trace.TraceInformation(String.Format("{0}: {1}", ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 3 Then
                Add(New SyteTra.Log.TraceMessage("Information", "Information", ex, TraceLevel.Info, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
            End If
        End If
    End Sub

    Public Sub TraceInformation(ByVal Message As String, ByVal ex As Exception)
        If _LogWriter Is Nothing Then
            If ex Is Nothing Then
                Trace.TraceInformation(String.Format("{0}", Message))
            Else
                Trace.TraceInformation(String.Format("{0}({1}): {2}", Message, ex.Message, ex.StackTrace))
            End If
        Else
            If LogLevel >= 3 Then
                Add(New SyteTra.Log.TraceMessage("Information", Message, ex, TraceLevel.Info, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Needs Verbose (4) and has no Trace fallback, so calls made before any TS_LogWriter exists
    ''' are dropped.
    ''' </summary>
    Public Sub WriteLine(ByVal Message As String)
        If LogLevel >= 4 Then
            Add(New SyteTra.Log.TraceMessage("Log", Message, Nothing, TraceLevel.Verbose, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
        End If
    End Sub

    ''' <summary>
    ''' Category is accepted but not used.
    ''' </summary>
    Public Sub WriteLine(ByVal Message As String, ByVal Category As String)
        If LogLevel >= 4 Then
            Add(New SyteTra.Log.TraceMessage("Log", Message, Nothing, TraceLevel.Verbose, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
        End If
    End Sub

    ''' <summary>
    ''' Logged at Info level, so it passes at Info or Verbose, and it is never shown.
    ''' </summary>
    Public Sub TraceUser(ByVal Message As String)
        If LogLevel >= 3 Then
            Add(New SyteTra.Log.TraceMessage("User", Message, Nothing, TraceLevel.Info, SyteTra.Log.TraceMessage.DisplayTypes.Log_Only))
        End If
    End Sub


    ''' <summary>
    ''' The file line is written first, so the entry is on disk even if showing it throws.
    ''' MessageBox.Show blocks the caller until the box is closed.
    ''' </summary>
    Private Sub LogAndDisplayLastMessage(ByVal Message As SyteTra.Log.TraceMessage)
        LogWriter.WriteLine(Message.LineText)
        ' Overwrites the message's own DisplayType, so the stored entry also reads as Log_Only
        ' afterwards.
        If LogWriter.DisablePopUpWarnings Then Message.DisplayType = SyteTra.Log.TraceMessage.DisplayTypes.Log_Only
        Select Case Message.DisplayType
            Case SyteTra.Log.TraceMessage.DisplayTypes.MsgBox
                ' Verbose and Off entries marked MsgBox show nothing.
                Select Case Message.Level
                    Case TraceLevel.Error : MessageBox.Show(Message.NotifierText, Message.Titel, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Case TraceLevel.Warning : MessageBox.Show(Message.NotifierText, Message.Titel, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    Case TraceLevel.Info : MessageBox.Show(Message.NotifierText, Message.Titel, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
                End Select
            Case SyteTra.Log.TraceMessage.DisplayTypes.Notifier
                Notifier.Notify(Message)
            Case Else
        End Select
        If SecondLogWriter IsNot Nothing Then
            Select Case Message.Level
                Case Diagnostics.TraceLevel.Error, Diagnostics.TraceLevel.Warning
                    SecondLogWriter.WriteLine(Message.LineText)
                Case Else
                    Exit Select
            End Select
        End If
    End Sub

End Module

''' <summary>
''' TraceSource that can be built from a TraceLevel as well as from a name alone.
''' </summary>
Public Class mTraceSource : Inherits TraceSource

    Public Sub New(ByVal Name As String, ByVal Level As TraceLevel)
        MyBase.New(Name, ToSourceLevels(Level))
    End Sub

    ''' <summary>
    ''' Error maps to Error, Warning to Warning, Info to Information and Verbose to Verbose; Off and
    ''' any other value give Off.
    ''' </summary>
    Private Shared Function ToSourceLevels(ByVal Level As TraceLevel) As SourceLevels
        Select Case Level
            Case TraceLevel.Error : Return SourceLevels.Error
            Case TraceLevel.Warning : Return SourceLevels.Warning
            Case TraceLevel.Info : Return SourceLevels.Information
            Case TraceLevel.Verbose : Return SourceLevels.Verbose
            Case Else : Return SourceLevels.Off
        End Select
    End Function

    Public Sub New(ByVal Name As String)
        MyBase.New(Name)
    End Sub

    ''' <summary>
    ''' Passes the base list through, so no extra configuration attributes are recognised.
    ''' </summary>
    Protected Overrides Function GetSupportedAttributes() As String()
        Return MyBase.GetSupportedAttributes()
    End Function

    Sub TraceError(ByVal x As String, ByVal y As String)
    End Sub

End Class
