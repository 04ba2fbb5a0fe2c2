Imports System.Reflection
Imports System.ServiceModel
Imports System.Text
Imports System.Threading
Imports WeldaVan.Configuration
Imports WeldaVan.Configuration.Diagnostics
Imports WeldaVan.ErrorHandler
Imports WeldaVan.UI.Vcl

Namespace ErrorHandler

 ''' <summary>
 ''' Process-wide shared state. Initialise must run first, because so_app and so_logger are set only
 ''' there and the log-file and notify paths use them directly.
 ''' </summary>
 Public Class ExceptionManager

  Private Const LOG_SECTION As String = "exceptionmanager"

  Private Shared ss_lastErrorContent As String
  Private Shared so_lastException As Exception
  Private Shared so_errorObject As ErrorObject
  Private Shared ss_errorEmailAddress As String
  Private Shared ss_comments As String
  Private Shared ss_errorLog As String
  Private Shared ss_applicationName As String
  Private Shared sb_lockConfig As Boolean
  Private Shared so_app As App
  Private Shared sb_initialised As Boolean
  Private Shared so_logger As LoggerClass

  Private Shared sb_logOutput As Boolean = False
  Private Shared sb_sendErrorReports As Boolean = True
  Private Shared sb_logErrors As Boolean = False
  Private Shared so_exceptionOutputMode As ExceptionOutputMode = ExceptionOutputMode.Standard

  ''' <summary>
  ''' The signature matches the Windows Forms Application.ThreadException handler.
  ''' </summary>
  Public Shared Sub OnThreadException(sender As Object, args As ThreadExceptionEventArgs)
   HandleError(args.Exception)
  End Sub

  Public Shared Sub Initialise(Optional name As String = Nothing)
   ' Repeated calls keep the first App and logger. Only the application name can change, and only
   ' until LockConfig is called.
   If so_app Is Nothing Then
    so_app = App.SharedInstance
    sb_initialised = True
   End If

   If so_logger Is Nothing Then
    so_logger = New LoggerClass(so_app)
   End If

   ' Only set the application name if config has not been locked
   If sb_lockConfig = False Then
    ' Only Nothing falls back to the configured title. An empty string is kept as given.
    If name Is Nothing Then
     name = Config.ApplicationTitle
    End If
    ss_applicationName = name
   End If
  End Sub

  ''' <summary>
  ''' Nothing resets this flag, so the application name set before this call is kept for the rest of
  ''' the process.
  ''' </summary>
  Public Shared Sub LockConfig()
   sb_lockConfig = True
  End Sub

  Public Shared Function GetApplicationName() As String
   Return ss_applicationName
  End Function

  Public Shared Function GetAppObject() As App
   Return so_app
  End Function

  ''' <summary>
  ''' Is the error log switched on.
  ''' </summary>
  ''' <value>true if the error log is switched on and use the default log path; otherwise, error log is off. 
  ''' </value>
  Public Shared Property LogEnabled As Boolean
   Get
    Return sb_logOutput
   End Get
   Set(value As Boolean)
    sb_logOutput = value
   End Set
  End Property

  ''' <summary>
  '''  if the error log is switched on in the user's registry settings.
  ''' </summary>
  Private Shared Function GetLogEnabledFromRegistry() As Boolean
   ' Reads the per-user registry setting. Only the exact string "1" turns logging on.
   Dim ls_value As String = GetSetting("WeldaVanFramework", "Settings", "LogErrors", "0")
   If ls_value = "1" Then Return True

   Return False
  End Function

  ''' <summary>
  ''' Gets or sets a value indicating whether to send error reports
  ''' </summary>
  ''' <value><c>true</c> if send error reports otherwise, <c>false</c>.</value>
  Public Shared Property SendErrorReports As Boolean
   Get
    Return sb_sendErrorReports
   End Get
   Set(value As Boolean)
    sb_sendErrorReports = value
   End Set
  End Property

  ''' <summary>
  ''' Log runtime errors if they are switched on explicitly or by the user's registry setting
  ''' </summary>
  ''' <value><c>true</c> if errors are logged; otherwise, <c>false</c>.</value>
  Public Shared Property LogErrors As Boolean
   Get
    ' The registry is read on every get. Setting False cannot switch logging off while the
    ' registry holds "1".
    Return sb_logErrors Or GetLogEnabledFromRegistry()
   End Get
   Set(value As Boolean)
    sb_logErrors = value
   End Set
  End Property

  Public Shared Property ErrorLogLocation As String
   Get
    ' The default path applies only when nothing is saved. The setter writes to the user's
    ' registry, so the value persists across runs.
    Return GetSetting("WeldaVanFramework", "Settings", "ErrorLog", "C:\WeldaVanFramework ErrorLog.log")
   End Get
   Set(value As String)
    SaveSetting("WeldaVanFramework", "Settings", "ErrorLog", value)
   End Set
  End Property

  Public Shared Property ExceptionOutputMode As ExceptionOutputMode
   Get
    Return so_exceptionOutputMode
   End Get
   Set(value As ExceptionOutputMode)
    so_exceptionOutputMode = value
   End Set
  End Property

  ''' <summary>
  ''' Returns 1 when the error was shown or logged, and -1 for any other output mode.
  ''' </summary>
  Public Shared Function ShowCritialErrorDialog(ao_errorObject As ErrorObject) As Long
   Try
    App.SharedInstance.GetLogger().WriteLine("Show Critical Error Dialog", LOG_SECTION)
    If Config.ParentForm Is Nothing Then
     App.SharedInstance.GetLogger().WriteLine("Parent Form Is Null", LOG_SECTION)
     ' With no configured parent, the process main window is used. A zero handle means there is no
     ' window yet, and the dialog is then shown without an owner.
     Dim mainHandle As IntPtr = System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle
     If mainHandle <> IntPtr.Zero Then
      Config.SetParentForm(mainHandle)
     End If
    End If

    If Config.ParentForm IsNot Nothing Then
     Dim win As System.Windows.Forms.Control
     Try
      win = Control.FromHandle(Config.ParentForm.Handle)
     Catch ex As System.InvalidOperationException
      ' Thrown when the handle doesn't exist, so fall back to the parent form itself
      win = Config.ParentForm
     End Try

     If win IsNot Nothing Then
      ' Invoke if required 
      App.SharedInstance.GetLogger().WriteLine("Control is not null", LOG_SECTION)
      If win.InvokeRequired Then
       App.SharedInstance.GetLogger().WriteLine("Invoke Required", LOG_SECTION)
       ' Re-enters this method on the owner's UI thread and returns its result. The calling thread
       ' blocks until the dialog closes.
       Return CLng(win.Invoke(Function() ShowCritialErrorDialog(ao_errorObject)))
      End If
     End If
    End If
   Catch ex As Exception
    ' A failure while finding the UI thread is only logged, and the output below still runs on the
    ' current thread.
    App.SharedInstance.GetLogger().WriteLine("Exception Manager Exception: " + ex.ToString(), LOG_SECTION)
   End Try

   App.SharedInstance.GetLogger().WriteLine("Exception Output Mode: " & ExceptionOutputMode, LOG_SECTION)
   ' continue here regardless
   Select Case ExceptionOutputMode
    Case ExceptionOutputMode.Standard
     Dim errorForm As New CriticalErrorForm
     ' Shared field, so each critical error replaces the previous one.
     so_errorObject = ao_errorObject
     errorForm.SetErrorObject(ao_errorObject)
     App.SharedInstance.GetLogger().WriteLine("Before Show Dialog", LOG_SECTION)
     errorForm.ShowDialog(Config.ParentForm)
     errorForm.Dispose()
     Return 1
    Case ExceptionOutputMode.LogFileOnly
     so_logger.GetLogger().WriteLine(ao_errorObject.ToString())
     Return 1
    Case Else
     Return -1
   End Select
  End Function

  ''' <summary>
  ''' Unlike the critical dialog, this is not marshalled to the UI thread. The message box shows on
  ''' the calling thread, captioned with the application name.
  ''' </summary>
  Public Shared Function ShowFriendlyErrorDialog(ao_errorObject As ErrorObject) As Long
   App.SharedInstance.GetLogger().WriteLine("ShowFriendlyErrorDialog", LOG_SECTION)
   Dim errorForm As New CriticalErrorForm

   Select Case so_exceptionOutputMode
    Case ExceptionOutputMode.Standard
     System.Windows.Forms.MessageBox.Show(ao_errorObject.DetailedErrorMessage, ss_applicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
     Return 1
    Case ExceptionOutputMode.LogFileOnly
     so_logger.GetLogger().WriteLine(ao_errorObject.ToString())
     Return 1
    Case Else
     Return -1
   End Select
  End Function

  ''' <summary>
  ''' Processes the exception.
  ''' </summary>
  ''' <param name="ao_exception">The Exception.</param>
  ''' <returns>The error object for the exception.</returns>
  Public Shared Function ProcessException(ao_exception As System.Exception) As ErrorObject

   Return ProcessException(ao_exception, Nothing)
  End Function

  ''' <summary>
  ''' Processes the exception.
  ''' </summary>
  ''' <param name="ao_exception">The exception.</param>
  ''' <param name="ao_owner">The owner.</param>
  Public Shared Function ProcessException(ao_exception As System.Exception, ao_owner As IWin32Window) As ErrorObject
   App.SharedInstance.GetLogger().WriteLine("Processing Exception", LOG_SECTION)
   ' This is the stack at the point ProcessException was called, not the exception's own trace.
   App.SharedInstance.GetLogger().WriteLine("Exception Caught", My.Application.Info.StackTrace, LOG_SECTION)

   App.SharedInstance.GetLogger().WriteLine("Exception Stack Trace", If(ao_exception Is Nothing, "NULL EXCEPTION", ao_exception.StackTrace), LOG_SECTION)

   Dim o_errorObject As ErrorObject = Nothing
   ' Kept after handling and overwritten by each call.
   so_lastException = ao_exception
   ss_lastErrorContent = ao_exception.ToString()
   Dim stackTrace As String = ao_exception.StackTrace

   o_errorObject = New ErrorObject(ao_exception)
   o_errorObject.EvaluateException()

   If LogErrors Then
    ' Ensure that we write the errors to the log
    so_logger.GetLogger().WriteLine(o_errorObject.ToString())
   End If

   Return o_errorObject
  End Function

  ''' <summary>
  ''' Handles the error.
  ''' </summary>
  ''' <param name="ao_exception">The exception.</param>
  Public Shared Function HandleError(ao_exception As System.Exception) As Integer
   Return HandleError(ao_exception, Nothing)
  End Function

  ''' <summary>
  ''' Handles the error.
  ''' </summary>
  ''' <param name="ao_exception">The exception.</param>
  ''' <param name="ao_owner">The owner form.</param>
  Public Shared Function HandleError(ao_exception As System.Exception, ao_owner As IWin32Window) As Integer
   Return HandleError(ao_exception, ao_owner, Nothing)
  End Function


  ''' <summary>
  ''' Handles the error.
  ''' </summary>
  ''' <param name="ao_exception">The exception.</param>
  ''' <param name="ao_owner">The owner.</param>
  ''' <param name="data">Any additional data associated with the exception.</param>
  Public Shared Function HandleError(ao_exception As System.Exception, ao_owner As IWin32Window, data As Dictionary(Of String, String)) As Integer
   Try
    Dim o_errorObject As ErrorObject = Nothing

    o_errorObject = ProcessException(ao_exception, ao_owner)

    If data IsNot Nothing AndAlso data.Count > 0 Then
     For Each kvPair In data
      ' The prefix keeps caller keys apart from the details EvaluateException fills in. A repeated
      ' key replaces the value, so data {"Id":"7"} yields "Additional Data Id" = "7".
      Dim key = "Additional Data " + kvPair.Key
      'We add an indicator that this information is additional data.
      If o_errorObject.ExceptionDetails.ContainsKey(key) Then
       o_errorObject.ExceptionDetails(key) = kvPair.Value
      Else
       o_errorObject.ExceptionDetails.Add(key, kvPair.Value)
      End If
     Next
    End If

    ' This write runs whatever LogErrors says, so with LogErrors on, the error object is written
    ' twice.
    If so_logger IsNot Nothing AndAlso so_logger.GetLogger() IsNot Nothing Then
     so_logger.GetLogger().WriteLine(o_errorObject.ToString())
    End If

    If o_errorObject.Type = ErrorObject.ErrorType.Critical Then
     ' Telemetry is sent only for critical errors, and before the modal dialog so the user cannot
     ' hold it up.
     SendExceptionTelemetry(o_errorObject)
     ShowCritialErrorDialog(o_errorObject)
    Else
     ShowFriendlyErrorDialog(o_errorObject)
    End If

    Return 1
   Catch ex As Exception
    Telemetry.Value.TrackException(ex)
    ' The original exception becomes InnerException, so the caller still receives it alongside the
    ' handling failure.
    Throw New Exception(ex.Message, ao_exception)
   End Try
  End Function

  ''' <summary>
  ''' Sends the exception telemetry to our app insights portal if enabled.
  ''' </summary>
  ''' <param name="errorObj">The error object.</param>
  Private Shared Sub SendExceptionTelemetry(errorObj As ErrorObject)
   Try
    If errorObj Is Nothing OrElse errorObj?.ExceptionObject Is Nothing Then Exit Sub

    Dim properties As Dictionary(Of String, String) = New Dictionary(Of String, String)(errorObj.ExceptionDetails)
    properties("ToString") = errorObj.ExceptionObject.ToString
    Telemetry.Value.TrackException(errorObj.ExceptionObject, properties)
   Catch ex As Exception
    'Log the exception to the log file. And continue.
    GetAppObject().GetLogger().Write(ex.ToString)
    ' Failures while sending are logged and tracked, not rethrown.
    Telemetry.Value.TrackException(ex)
   End Try
  End Sub

  ''' <summary>
  ''' Sends the exception telemetry to our app insights portal if enabled.
  ''' </summary>
  ''' <param name="ao_exception">The exception to send.</param>
  Private Shared Sub SendExceptionTelemetry(ao_exception As Exception)
   Try
    Dim properties As Dictionary(Of String, String) = New Dictionary(Of String, String)
    properties.Add("ToString", ao_exception.ToString)
    Telemetry.Value.TrackException(ao_exception, properties)
   Catch ex As Exception
    'Log the exception to the log file. And continue.
    GetAppObject().GetLogger().Write(ex.ToString)
    Telemetry.Value.TrackException(ex)
   End Try
  End Sub

  ''' <summary>
  ''' Report text uses HTML bold, underline and BR markup. Any failure in NotifyError is swallowed,
  ''' so that step never throws to the caller.
  ''' </summary>
  Public Shared Sub ReportError(ao_errorObject As ErrorObject)
   ' Report the error
   Dim sb As New StringBuilder
   If ao_errorObject Is Nothing = False AndAlso ao_errorObject.ExceptionDetails Is Nothing = False Then
    For Each pair In ao_errorObject.ExceptionDetails
     sb.Append(String.Format("<B><U>{0}:</U></B> <BR/>{1}<BR/><BR/>", pair.Key, pair.Value))
    Next
   End If

   ' Milliseconds are kept here, whereas NotifyError sends whole seconds.
   sb.Append(String.Format("<B><U>Time of Error:</U></B><BR/>{0}", ao_errorObject.CurrentTime.ToString("yyyy-MM-dd HH:mm:ss.fff")))

   If ao_errorObject.Comments Is Nothing = False AndAlso ao_errorObject.Comments.Trim() <> "" Then
    sb.Append(String.Format("<B><U>User Comments:</U></B><BR/>{0}", ao_errorObject.Comments))
   End If

   ' Nothing when the entry point is unmanaged. The version, location and full name are then left
   ' out.
   Dim ao_version As Assembly = Assembly.GetEntryAssembly()
   If ao_version Is Nothing = False Then
    sb.Append(String.Format("<BR/><B><U>Version:</U></B><BR/>{0}", ao_version.GetName().Version.ToString(4)))
    sb.Append(String.Format("<BR/><B><U>Location:</U></B><BR/>{0}", ao_version.Location))
    sb.Append(String.Format("<BR/><B><U>Full Name:</U></B><BR/>{0}", ao_version.FullName))
   End If

   Try
    NotifyError(ao_errorObject)
   Catch ex As Exception
   End Try

   If SendErrorReports Then
    SendError(sb.ToString())
   End If

  End Sub

  Private Shared Sub NotifyError(ao_errorObject As ErrorObject)
   ' Get the current version
   Dim ao_version As Assembly = Assembly.GetEntryAssembly()
   ' Late-bound COM objects created by ProgID. CreateObject throws when the component is not
   ' registered.
   Dim appCtrl = CreateObject("EvtaRo.Notify")
   Dim details = CreateObject("EvtaRo.ErrorDetails")

   details.additem("errortype", ao_errorObject.ExceptionObject.GetType().ToString())
   details.additem("userid", so_app.GetUserID())
   details.additem("errortime", ao_errorObject.CurrentTime.ToString("yyyy-MM-dd HH:mm:ss"))
   ' ToList copies the pairs before any are passed to the COM object.
   For Each keyVal As KeyValuePair(Of String, String) In ao_errorObject.ExceptionDetails.ToList()
    details.additem(keyVal.Key, keyVal.Value)
   Next

   appCtrl.NotifyCrmError(details, ss_applicationName)
  End Sub

  ''' <summary>
  ''' Threaded by default, and the result returns as soon as the thread starts, not once the message
  ''' is sent.
  ''' </summary>
  Public Shared Function SendError(as_content As String) As Object
   Return SendError(as_content, True)
  End Function

  ''' <summary>
  ''' Emails the error contents to support email address
  ''' </summary>
  ''' <param name="as_content">The error content.</param>
  ''' <param name="ab_threaded">Whether to send the message on a separate thread.</param>
  Public Shared Function SendError(as_content As String, ab_threaded As Boolean) As Long
   Dim report As New ErrorReport(as_content, GetDefaultErrorEmailAddress(), ss_applicationName)
   If ab_threaded Then
    ' Add a thread
    Dim st As New ThreadStart(Sub() report.SendMessage())
    ' IsBackground is left False, so the process does not exit until this send finishes.
    Dim send As New Thread(st)
    send.Name = "Exception Manager - Send Message"
    send.Start()
    Return 1
   Else
    Return report.SendMessage()
   End If
  End Function

  ''' <summary>
  ''' error email address is where crash report is supposed to be sent
  ''' </summary>
  Private Shared Property ErrorEmailAddress() As String
   Get
    ' In VB, = "" is also True for Nothing, so an unset address is loaded once from the system
    ' option.
    If ss_errorEmailAddress = "" Then
     ss_errorEmailAddress = GetDefaultErrorEmailAddress()
    End If

    Return ss_errorEmailAddress
   End Get
   Set
    ss_errorEmailAddress = Value
   End Set
  End Property

  Private Shared Function GetDefaultErrorEmailAddress() As String
   Return so_app.GetPsSystem().GetSystemOption("support email address")
  End Function

  ''' <summary>
  ''' Exposes BaseObject's file logger. No internal object is created.
  ''' </summary>
  Private Class LoggerClass
   Inherits BaseObject

   Public Sub New(appObject As App)
    MyBase.New(appObject)
   End Sub

   Public Shadows Function GetLogger() As Configuration.FileLogger
    Return MyBase.GetLogger()
   End Function

   Protected Overrides Function GetNewInternalObject() As Object
    Return Nothing
   End Function
  End Class

  Private Class ErrorReport
   Private is_comments As String
   Private is_address As String
   Private is_subject As String
   Private is_content As String

   Public Sub New(as_content As String, as_address As String, as_subject As String)
    is_address = as_address
    is_subject = as_subject
    is_content = as_content
   End Sub


   ''' <summary>
   ''' Returns 1 once SendItem returns, whatever it returned, and -1 on any failure, which is
   ''' written only to the console.
   ''' </summary>
   Public Function SendMessage() As Long

    Try
     Dim ao_ole As Object

     ao_ole = CreateObject("PSCRMOItem.Integration")

     ao_ole.CreateItem(0)
     ao_ole.AddRecipient(is_address)
     ao_ole.SetBodyFormat(1)

     ao_ole.SetSubject(is_subject)
     ' Appending "" turns Nothing into an empty string.
     ao_ole.SetBody(2, is_content & "")
     Dim ll_sent As Long = ao_ole.SendItem()

     Return 1
    Catch ex As Exception
     Console.WriteLine(ex.ToString())
     Return -1
    End Try

   End Function
  End Class
 End Class
End Namespace
