Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports System.IO

Namespace Configuration
    ''' <summary>
    ''' Writes log information to file
    ''' </summary>
    <ComClass(FileLogger.ClassId, FileLogger.InterfaceId, FileLogger.EventsId)>
    Public Class FileLogger

        Private Const KEYVALUE_SystemEnabledLogSections As String = "SystemEnabledLogSections"
        Private Const LOCALMACHINE_REGISTRYLOCATION As String = "SOFTWARE\WeldaVan\WeldaVanFramework"

        ''' <summary>
        ''' COM clients bind to these three GUIDs, so changing any of them makes this a different
        ''' COM class, interface and event source to already registered callers.
        ''' </summary>
        Public Const ClassId = "1fff079d-c4fd-4858-97c7-8bea2958f3ee"
        Public Const InterfaceId = "581db948-40cc-4f0f-9a82-2d7f7ead738f"
        Public Const EventsId = "b80fa047-67ec-4725-8127-f4245caa6d02"

        REM Instance Variables
        Private _filePath As String
        Private _indentSize As Integer = 2
        Private _indentLevel As Integer = 0
        Private _loggerThread As Thread
        Private _logQueue As New ConcurrentQueue(Of String)
        ''' <summary>
        ''' Besides waking the writer thread, this handle is the lock object in WriteMessageToLog,
        ''' so all file appends from one instance are serialized.
        ''' </summary>
        Private _waitHandle As New AutoResetEvent(False)
        Private _useBackgroundThread As Boolean
        Private _processId As String
        Private _scheduleId As String = ""

        REM Class Variables
        Private Shared _logAll As Boolean
        ''' <summary>
        ''' Shared by every FileLogger in the process. The "" key is the default section that backs
        ''' LogEnabled. Lookups are case-sensitive.
        ''' </summary>
        Private Shared _sections As New ConcurrentDictionary(Of String, Boolean)
        ''' <summary>
        ''' MinValue stands for no expiry found, and HasLoggingExpired treats it as expired, so
        ''' logging stays off until a future expiry is loaded.
        ''' </summary>
        Private Shared _logUntil As DateTime = DateTime.MinValue

        Public Property LockLogFileLocation As Boolean

        ''' <summary>
        ''' Gets the class making the log request
        ''' </summary>
        ''' <returns>The declaring class</returns>
        Public Shared Function GetLogSectionClass() As String
            ' Frame 0 is this function and frame 1 its direct caller, so calling this through
            ' another helper reports the helper's type instead.
            Dim st As New StackTrace()
            Dim sf As StackFrame = st.GetFrame(1) REM Go up the stack one level to get the calling method
            Dim method As MethodBase = sf.GetMethod()

            Dim objType As Type
            objType = method.DeclaringType

            'Get the LogSection attribute off of the declaring type (if defined), or just the FullName
            Dim pAttributes() As Object = method.DeclaringType.GetCustomAttributes(GetType(LogSectionAttribute), False)
            ' The type's own attribute is preferred, and inherited ones are only checked when the
            ' type declares none.
            If pAttributes.Count = 0 Then
                pAttributes = method.DeclaringType.GetCustomAttributes(GetType(LogSectionAttribute), True)
            End If
            Dim sSection As String = ""
            If pAttributes.Count > 0 Then
                sSection = DirectCast(pAttributes(0), LogSectionAttribute).Name
            End If
            ' A missing or blank attribute name falls back to the full type name. The lowercased
            ' result only matches sections stored in lower case.
            If String.IsNullOrWhiteSpace(sSection) Then
                sSection = method.DeclaringType.FullName
            End If
            Return LCase(sSection)
        End Function

#Region "Construction"
        ''' <summary>
        ''' Instantiates a new FileLogger
        ''' </summary>
        Public Sub New()
            Call InitialSetup()
        End Sub

        Private Sub InitialSetup()
            _processId = CStr(Process.GetCurrentProcess().Id)

            Call EnableSystemWideLogSections()

            ' Only the Boolean constructor sets the flag before this point, so only it can start
            ' the writer thread. Setting UseBackgroundThread later does not start one.
            If Me.UseBackgroundThread Then
                _loggerThread = New Thread(AddressOf ProcessLogRequests)
                _loggerThread.Name = "MIBELOR XML API - Logger Thread"
                ' A background thread does not keep the process alive, and messages still queued
                ' at exit are not written.
                _loggerThread.IsBackground = True
                _loggerThread.Start()
            End If
        End Sub

        ''' <summary>
        ''' Instantiates a new file logger with the optional setting of the background thread
        ''' </summary>
        ''' <param name="ab_useBackgroundThread">Specifies which thread the Write method will be called from</param>
        ''' <remarks>If called from an asynchronous web config, the event might be raised with a faulted execution context.  To prevent
        ''' exceptions, specify that the log statements should be queued for output on a separate thread and written out asynchronously.</remarks>
        Public Sub New(ByVal ab_useBackgroundThread As Boolean)
            _useBackgroundThread = ab_useBackgroundThread

            Call InitialSetup()

            ' _logUntil is shared, so an expiry loaded here also applies to instances built with
            ' New(), which never load it themselves.
            RefreshExpiry()
        End Sub


        Public Shared Function IsLogFileEnabled() As Boolean
            ' Only an exact "1" after trimming enables logging. A missing key or value reads as an
            ' empty string, which means disabled.
            Return Trim(CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileEnabled", ""))) = "1"
        End Function


        Public Shared Sub SetLoggingExpiryKey(expires As DateTime)
            ' Stored in the current culture's date format and parsed back with the current
            ' culture, so a reader under another culture may fail to parse it and get no expiry.
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileExpiry", expires.ToString)
        End Sub

        Public Shared Sub SetLogFileEnabledKey(enabled As Boolean)
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileEnabled", If(enabled, "1", "0"))
        End Sub

        Public Shared Sub SetLogForSchedules(schedules As String)
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogForSchedules", CStr(schedules))
        End Sub

        Public Shared Function GetLogForSchedules() As String
            Return CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogForSchedules", ""))
        End Function

        ''' <summary>
        ''' Returns Nothing when the value is missing, blank or unparsable. Every exception is
        ''' swallowed.
        ''' </summary>
        Public Shared Function GetLoggingExpiry() As DateTime?
            Try
                Dim regVal As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileExpiry", ""))
                If Not String.IsNullOrWhiteSpace(regVal) Then
                    Return DateTime.Parse(regVal)
                End If
                'Else Return nothing (default)
            Catch ex As Exception
                'Return nothing
            End Try
            Return Nothing
        End Function


        Public Shared Function HasLoggingExpired() As Boolean
            ' Compared with local time. An expiry equal to now still counts as live.
            Return _logUntil < DateTime.Now
        End Function

        ''' <summary>
        ''' Writes the shared expiry, so the change applies to every instance.
        ''' </summary>
        Public Sub RefreshExpiry()
            Dim logUntil As DateTime? = FileLogger.GetLoggingExpiry()
            If logUntil.HasValue Then
                _logUntil = logUntil.Value
            Else
                _logUntil = DateTime.MinValue
            End If
        End Sub

        Public Function IsLogEnabledForSchedule(scheduleId As String) As Boolean
            ' Entries are not trimmed. With "12,15", id "15" matches but " 15" does not. An empty
            ' list or a blank id allows logging.
            Dim schedules As String() = GetLogForSchedules().Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Return schedules.Count <= 0 Or String.IsNullOrWhiteSpace(scheduleId) OrElse schedules.Contains(scheduleId)
        End Function

        Public Sub ConfigureXmlApiDefaults()
            If Not String.IsNullOrWhiteSpace(_scheduleId) Then
                'If _scheduleId has been set once, use it to regenerate
                Call ConfigureXmlApiDefaults(_scheduleId)
            Else
                ' No schedule id is remembered on this path, so the LogForSchedules filter is not
                ' applied.
                Dim strLogFileLocation As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileLocation", ""))
                ' A blank location leaves the current path and the enabled state unchanged.
                If Trim(strLogFileLocation) = "" Then Return
                Call SetLogFile(strLogFileLocation)
                Call SetLogEnabled(IsLogFileEnabled() AndAlso Not HasLoggingExpired())
            End If
        End Sub

        Public Sub ConfigureXmlApiDefaults(scheduleId As String)
            'Only set it once so this value persists through subsequent log file call from ERP
            If String.IsNullOrWhiteSpace(_scheduleId) AndAlso Not String.IsNullOrWhiteSpace(scheduleId) Then
                _scheduleId = scheduleId
            End If

            Dim enableLog As Boolean = True

            Dim strLogFileLocation As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileLocation", ""))
            If Trim(strLogFileLocation) = "" Then Return
            ' The default path is set first. A schedule-specific path replaces it only when the
            ' schedule passes the filter.
            Call SetLogFile(strLogFileLocation)

            'Only write log info for schedules listed by the user
            If Not String.IsNullOrWhiteSpace(_scheduleId) AndAlso Not String.IsNullOrWhiteSpace(GetLogForSchedules) Then
                If IsLogEnabledForSchedule(_scheduleId) Then
                    'Set a separate log file for each schedule
                    Dim directoryName As String = Path.GetDirectoryName(strLogFileLocation)
                    ' With location "C:\Logs\api.log" and schedule "7", this gives
                    ' "C:\Logs\Automation Manager - Schedule 7.log".
                    Call SetLogFile(directoryName + "\Automation Manager - Schedule " + _scheduleId + ".log")
                    enableLog = True
                Else
                    'Schedule sending this request was not in our list.  Ignore it.
                    enableLog = False
                End If
            End If

            ' enableLog starts True, so without a schedule filter only the registry flag and the
            ' expiry decide.
            Call SetLogEnabled(IsLogFileEnabled() AndAlso enableLog AndAlso Not HasLoggingExpired())

        End Sub
#End Region
#Region "Write"
        ''' <summary>
        ''' Grabs individual log requests off the queue and writes 'em
        ''' </summary>
        ''' <remarks>Method runs on a background thread.</remarks>
        Private Sub ProcessLogRequests()
            Dim val As String = ""
            ' The wait has no timeout, so the loop never ends on its own. AutoResetEvent folds
            ' several Set calls into one wake, and the inner loop drains the whole queue each
            ' time.
            While _waitHandle.WaitOne()
                While _logQueue.TryDequeue(val)
                    Try
                        Call WriteMessageToLog(val)
                    Catch ex As Exception
                        REM don't throw an exception within a logging routine.  The message is dropped and the thread continues.
                    End Try
                End While
            End While
        End Sub

        ''' <summary>
        ''' Write the message to the file system synchronously
        ''' </summary>
        ''' <param name="as_message">The message to write</param>
        ''' <remarks>This is all done synchronously, but via a background thread.</remarks>
        Private Sub WriteMessageToLog(as_message As String)
            SyncLock _waitHandle
                ' Opens in append mode and closes again for every message, creating the file if it
                ' is missing. Instances writing to the same file do not share the lock.
                Using writer As StreamWriter = New StreamWriter(Me.FilePath, True)
                    writer.Write(as_message)
                End Using
            End SyncLock
        End Sub

        ''' <summary>
        ''' Enqueues the messages for output, or writes 'em, based on the preference
        ''' </summary>
        ''' <param name="as_message">The message to write</param>
        ''' <remarks>All writing is done from a background thread, but the boolean switch effects how the thread is used.</remarks>
        Private Sub AddToQueue(as_message As String)
            If Me.UseBackgroundThread Then
                'This was called via an asynchronous web request or browser script.  Just add the message to a queue and exit immediately
                'This puts the actual output on a separate thread so the web request will execute as quickly as possible
                _logQueue.Enqueue(as_message)
                _waitHandle.Set()
            Else
                'The user specified synchronous logging
                WriteMessageToLog(as_message)
            End If
        End Sub

#End Region

#Region "Properties"
        Public Overridable Function SetLogFile(as_filePath As String) As Integer
            ' Returns -1 when the path is locked and 1 on success. The notice goes to the current,
            ' unchanged path.
            If Me.LockLogFileLocation Then
                WriteLine("Log file path cannot be changed because it's locked: " + as_filePath)
                Return -1
            Else
                If Trim(_filePath) <> "" Then
                    ' Written before the switch, so this notice lands in the old file.
                    WriteLine("Log file path changed to: " + as_filePath)
                End If

                If Me.UseBackgroundThread Then
                    'This is an asynchronous web config being called from a separate HttpContext, so using a Synchronized object or wrapping the original save to file into a separate method, etc.
                    'was ineffective.  This statement was thus required.
                    _filePath = as_filePath
                Else
                    _filePath = as_filePath
                End If
                Return 1
            End If
        End Function

        REM Expose default section as Enabled setting
        Public Shared Property LogEnabled() As Boolean
            Get
                ' Shared across all instances. Both the default section and the expiry must allow
                ' logging.
                Return SectionEnabled("") AndAlso Not HasLoggingExpired()
            End Get
            Set(value As Boolean)
                ' Once "*" has set _logAll, the getter ignores this entry, and only the expiry
                ' gates LogEnabled.
                SectionEnabled("") = value
            End Set
        End Property

        Public Sub SetLogEnabled(ab_enabled As Boolean)
            Me.LogEnabled = ab_enabled
        End Sub

        Public Overridable ReadOnly Property FilePath() As String
            Get
                Return _filePath
            End Get
        End Property

        Public Property IndentLevel() As Integer
            Get
                Return _indentLevel
            End Get
            Set(ByVal value As Integer)
                ' Negative levels are clamped to 0, so an extra Unindent is harmless.
                If value < 0 Then
                    _indentLevel = 0
                Else
                    _indentLevel = value
                End If
            End Set
        End Property

        Public Property IndentSize() As Integer
            Get
                Return _indentSize
            End Get
            Set(ByVal value As Integer)
                ' Kept at 1 or more, so each indent level adds at least one space.
                If value < 1 Then
                    _indentSize = 1
                Else
                    _indentSize = value
                End If
            End Set
        End Property

        Public Sub Indent()
            Me.IndentLevel += 1
        End Sub

        Public Sub Unindent()
            Me.IndentLevel -= 1
        End Sub

        Public Shared Property SectionEnabled(ByVal as_section As String) As Boolean
            Get
                ' _logAll overrides every entry, including sections explicitly set to False.
                If _logAll Then
                    Return True
                End If

                Dim enabled As Boolean
                ' Unknown sections count as disabled.
                If _sections.TryGetValue(as_section, enabled) Then
                    Return enabled
                Else
                    Return False
                End If
            End Get

            Set(ByVal value As Boolean)
                _sections.AddOrUpdate(as_section, value, Function(key, oldvalue) value)
            End Set
        End Property

        ''' <summary>
        ''' Enables the Log for specified sections enabled via registry key.  Every system should have a "Log Section"
        ''' </summary>
        ''' <remarks>Call it once at startup</remarks>
        Private Shared Sub EnableSystemWideLogSections()
            ' Read before Clear so the current default survives the rebuild. Because LogEnabled
            ' includes the expiry check, an expired default is carried over as False.
            Dim defaultEnabled As Boolean = LogEnabled

            ' _logAll is never reset here. Once "*" has been seen, it stays on for the life of the
            ' process.
            _sections.Clear()
            _sections.TryAdd("", defaultEnabled)

            For Each section As String In SystemEnabledLogSections
                ' Checked before trimming, so only an exact "*" entry turns on _logAll. " *" just
                ' adds a section named "*".
                If section = "*" Then
                    _logAll = True
                    Exit For
                End If
                If section.Trim <> "" Then SectionEnabled(section.Trim) = True
            Next
        End Sub

        ''' <summary>
        ''' Get/Set the logging sections enabled
        ''' </summary>
        <System.Runtime.InteropServices.ComVisible(False)>
        Public Shared Property SystemEnabledLogSections As IEnumerable(Of String)
            Get
                ' A missing value yields "[Not Set]", which becomes one section name that no
                ' caller matches by default.
                Dim sections As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", KEYVALUE_SystemEnabledLogSections, "[Not Set]"))
                Dim lsSections() As String = Split(sections, ",")

                Return lsSections.ToList
            End Get
            'You can't set the logging section if the attribute is passed marshalled because it sends an array of dimension zero upon assignment
            Set(value As IEnumerable(Of String))
                Dim strNewSetting As String = ""
                ' RegistryKey.ToString gives the hive name, so this forms
                ' "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework".
                Dim sLocation As String = Registry.LocalMachine.ToString + "\" + FileLogger.LOCALMACHINE_REGISTRYLOCATION

                For Each item In value
                    strNewSetting += "," + Trim(item)
                Next

                ' Drops the leading comma: {"a","b"} builds ",a,b" and stores "a,b". An empty list
                ' stores "".
                If strNewSetting.Length > 1 Then strNewSetting = strNewSetting.Substring(1)

                REM Write to registry and update the list
                Registry.SetValue(sLocation, FileLogger.KEYVALUE_SystemEnabledLogSections, strNewSetting)

                ' Rebuilds the shared table from the value just written, which affects every
                ' instance.
                Call EnableSystemWideLogSections()
            End Set
        End Property

        Public Property UseBackgroundThread As Boolean
            Get
                Return _useBackgroundThread
            End Get
            Set(value As Boolean)
                _useBackgroundThread = value
            End Set
        End Property
#End Region

#Region "Logging"
        REM Externally visible methods
        ''' <summary>
        ''' Writes a message to the log file
        ''' </summary>
        ''' <param name="as_text">The text to write to the log file</param>
        <System.Runtime.InteropServices.ComVisible(False)>
        Public Overridable Sub Write(ByVal as_text As String)
            Call Write(as_text, "")
        End Sub

        <System.Runtime.InteropServices.ComVisible(True)>
        Public Overridable Sub Write(as_text As String, as_section As String)
            Try
                'Only log to a section that's defined.  This prevents writes to the log file.
                'This mechanism also allows us to check to see if a section is enabled before expending resources calling the write routine.
                If LogEnabled AndAlso SectionEnabled(as_section) Then
                    AddToQueue(as_text)
                End If
            Catch ex As Exception
                REM don't throw an exception within a logging routine.  Simply allow the process to continue.  For rare instances
                REM where you want logging to halt a process entirely, put your own try-catch logic around the call to the log routine.
            End Try
        End Sub

        REM Write only if the condition is met
        <System.Runtime.InteropServices.ComVisible(False)>
        Public Overridable Sub WriteIf(ByVal ab_condition As Boolean, ByVal as_text As String)
            Call WriteIf(ab_condition, as_text, "")
        End Sub

        <System.Runtime.InteropServices.ComVisible(True)>
        Public Overridable Sub WriteIf(ByVal ab_condition As Boolean, as_text As String, as_section As String)
            If ab_condition Then
                Call Write(as_text, as_section)
            End If
        End Sub

        <System.Runtime.InteropServices.ComVisible(False)>
        Public Overridable Sub WriteLine(ByVal as_text As String)
            Call WriteLine(as_text, "")
        End Sub

        <System.Runtime.InteropServices.ComVisible(True)>
        Public Overridable Sub WriteLine(ByVal as_text As String, as_section As String)
            Try
                'Only log to a section that's defined.  This prevents writes to the log file.
                'This mechanism also allows us to check to see if a section is enabled before expending resources calling the write routine.
                If LogEnabled AndAlso SectionEnabled(as_section) AndAlso IsLogEnabledForSchedule(_scheduleId) Then
                    ' The prefix holds the time to the millisecond, process id, thread id and
                    ' schedule id. PadLeft adds IndentLevel*IndentSize spaces, so level 2 with
                    ' size 2 gives 4. Nothing text throws and the line is dropped silently.
                    AddToQueue(Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + ":P: " + _processId + ":T:" + CStr(Thread.CurrentThread.ManagedThreadId) + ":S: " + _scheduleId + ": " + as_text.PadLeft(IndentLevel * IndentSize + as_text.Length) + vbNewLine)
                End If
            Catch ex As Exception
                REM don't throw an exception within a logging routine.  Simply allow the process to continue.  For rare instances
                REM where you want logging to halt a process entirely, put your own try-catch logic around the call to the log routine.
            End Try
        End Sub

        <System.Runtime.InteropServices.ComVisible(False)>
        Public Overridable Sub WriteLine(as_text As String, as_section As String, <CallerMemberName> Optional methodName As String = "", <CallerLineNumber> Optional lineNumber As Integer = -1)
            Try
                'Only log to a section that's defined.  This prevents writes to the log file.
                'This mechanism also allows us to check to see if a section is enabled before expending resources calling the write routine.
                If LogEnabled AndAlso SectionEnabled(as_section) AndAlso IsLogEnabledForSchedule(_scheduleId) Then
                    AddToQueue(Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + ":P: " + _processId + ":T:" + CStr(Thread.CurrentThread.ManagedThreadId) + ":M:" + methodName + ":L:" + CStr(lineNumber) + ": " + as_text.PadLeft(IndentLevel * IndentSize + as_text.Length) + vbNewLine)
                End If
            Catch ex As Exception
                REM don't throw an exception within a logging routine.  Simply allow the process to continue.  For rare instances
                REM where you want logging to halt a process entirely, put your own try-catch logic around the call to the log routine.
            End Try
        End Sub

        REM Write a line if the condition is met
        <System.Runtime.InteropServices.ComVisible(False)>
        Public Overridable Sub WriteLineIf(ByVal ab_condition As Boolean, ByVal as_text As String)
            WriteLineIf(ab_condition, as_text, "")
        End Sub

        <System.Runtime.InteropServices.ComVisible(True)>
        Public Overridable Sub WriteLineIf(ByVal ab_condition As Boolean, ByVal as_text As String,
                                           as_section As String)
            If ab_condition Then
                WriteLine(as_text, as_section)
            End If
        End Sub

        ''' <summary>
        ''' Just dump an empty string over the log location, overwriting the data and emptying the file
        ''' </summary>
        ''' <remarks>Without .Close(), the file doesn't empty in time for subsequent writes to work if the Clear and Write happen near-simultaneously.</remarks>
        Public Overridable Sub Clear()
            Try
                If LogEnabled Then
                    ' Runs only while logging is enabled. It bypasses the queue and lock, so
                    ' messages queued earlier may still be appended after the truncation.
                    Dim streamWrite As New StreamWriter(FilePath, False)
                    streamWrite.Write("")
                    streamWrite.Close()
                End If
            Catch ex As Exception

            End Try
        End Sub
#End Region
        Public Function IsLogSectionEnabled(LOG_SECTION_VERBOSE As String) As Boolean
            ' Tests the stored value: a section stored as False returns False, and _logAll is
            ' ignored.
            Dim enabled As Boolean
            Return _sections.TryGetValue(LOG_SECTION_VERBOSE, enabled) AndAlso enabled
        End Function
    End Class
End Namespace
