' Exposes COM-visible classes for gathering error details, writing to a log, and posting error
' reports over HTTP. ErrorDetails holds caller-supplied key/value pairs. Notify.NotifyCrmError
' reads those pairs, fills each standard attribute from the caller's value or else from a per-user
' registry value, serializes the result as XML and URL-encodes it into a form field. DoNotify then
' posts that field on a new thread, so the caller never waits on the network and never sees its
' failures. FileLogger forwards each of its log calls to the logger of an App instance, which
' SetApp can replace.
Imports WeldaVan
Imports System.Web
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' The three GUID constants fix the COM class, interface and events identities; changing them
''' breaks clients that were registered against the old values.
''' </summary>
<ComClass(ErrorDetails.ClassId, ErrorDetails.InterfaceId, ErrorDetails.EventsId)> _
Public Class ErrorDetails

    Public Const ClassId As String = "31846523-547f-45df-a536-043a94dc5e5b"
    Public Const InterfaceId As String = "bd2358c9-a0ff-4ce7-bcd2-b8715229c4d6"
    Public Const EventsId As String = "956286f5-f0d2-49bf-94a6-e91a44e087ef"

    ''' <summary>
    ''' Uses the default ordinal comparer, so keys are case-sensitive: "UserId" is stored separately
    ''' from "userid" and will not match the standard keys that NotifyCrmError looks for.
    ''' </summary>
    Private io_errorDetails As New Dictionary(Of String, String)

    ''' <summary>
    ''' Works as an upsert, so an existing key is overwritten rather than raising a duplicate-key
    ''' error. A Nothing key still throws from ContainsKey.
    ''' </summary>
    Public Sub AddItem(ByVal as_key As String, _
                       ByVal as_value As String)

        If io_errorDetails.ContainsKey(as_key) Then
            io_errorDetails(as_key) = as_value
            Return
        End If

        io_errorDetails.Add(as_key, as_value)
    End Sub

    ''' <summary>
    ''' Removing a key that is absent does nothing.
    ''' </summary>
    Public Sub RemoveItem(ByVal as_key As String)

        If io_errorDetails.ContainsKey(as_key) Then
            io_errorDetails.Remove(as_key)
        End If
    End Sub

    ''' <summary>
    ''' Returns the internal dictionary itself, so any change the caller makes to it changes this
    ''' object's contents.
    ''' </summary>
    Public Function GetItems() As Dictionary(Of String, String)

        Return io_errorDetails
    End Function

    Public Function ContainsKey(as_key As String) As Boolean

        Return io_errorDetails.ContainsKey(as_key)
    End Function

    ''' <summary>
    ''' A missing key yields "", which looks the same as a stored empty value; callers that must
    ''' tell the two apart check ContainsKey first, as NotifyCrmError does.
    ''' </summary>
    Public Function GetItem(as_key As String) As String

        If io_errorDetails.ContainsKey(as_key) Then
            Return io_errorDetails(as_key)
        End If

        Return ""
    End Function

End Class

<ComClass(FileLogger.ClassId, FileLogger.InterfaceId, FileLogger.EventsId)> _
Public Class FileLogger

#Region " Public Constants "

    Public Const ClassId As String = "23c074e5-93d3-4f11-afde-bbc11717ed1e"
    Public Const InterfaceId As String = "9698b2b2-33eb-49c1-b046-fb355ab1a8e2"
    Public Const EventsId As String = "c7da3a49-2ac9-4821-a92b-d98aab5035f5"

#End Region

#Region " Variable Declarations "

    Private _app As App

#End Region

#Region " Properties "

    ''' <summary>
    ''' Builds an App with the parameterless constructor only when _app is Nothing, for example
    ''' after SetApp(Nothing). Each logging call goes through here and fetches the logger again.
    ''' </summary>
    Protected ReadOnly Property AppObject As App
        Get
            If _app Is Nothing Then
                _app = New App()
            End If

            Return _app
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Replaces the App that every later call forwards to. Passing Nothing makes the next access
    ''' fall back to a default App.
    ''' </summary>
    Public Sub SetApp(appObject As App)

        _app = appObject
    End Sub

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Starts with App(True), not the parameterless form that AppObject uses as its fallback.
    ''' </summary>
    Public Sub New()
        _app = New App(True)
    End Sub

#End Region

#Region " COM Interface Methods "

    Public Sub SetLogFile(as_filePath As String)

        AppObject.GetLogger.SetLogFile(as_filePath)
    End Sub

    ''' <summary>
    ''' Write-only, so COM clients can switch logging on or off but cannot read the current state
    ''' back.
    ''' </summary>
    Public WriteOnly Property LogEnabled As Boolean
        Set(ByVal Value As Boolean)

            AppObject.GetLogger.SetLogEnabled(Value)
        End Set
    End Property

    ''' <summary>
    ''' This and the other logging members are Overridable, so a subclass can intercept them before
    ''' they reach the logger.
    ''' </summary>
    Public Overridable Sub Write(as_text As String)

        AppObject.GetLogger.Write(as_text)
    End Sub

    Public Overridable Sub Write(as_text As String, as_section As String)

        AppObject.GetLogger.Write(as_text, as_section)
    End Sub

    Public Overridable Sub WriteIf(ab_condition As Boolean, as_text As String)

        AppObject.GetLogger.WriteIf(ab_condition, as_text)
    End Sub

    Public Overridable Sub WriteIf(ab_condition As Boolean, as_text As String, as_section As String)

        AppObject.GetLogger.WriteIf(ab_condition, as_text, as_section)
    End Sub

    Public Overridable Sub WriteLine(as_text As String)

        AppObject.GetLogger.WriteLine(as_text)
    End Sub

    Public Overridable Sub WriteLine(as_text As String, as_section As String)

        AppObject.GetLogger.WriteLine(as_text, as_section)
    End Sub

    Public Overridable Sub WriteLineIf(ab_condition As Boolean, as_text As String)

        AppObject.GetLogger.WriteLineIf(ab_condition, as_text)
    End Sub

    Public Overridable Sub WriteLineIf(ab_condition As Boolean, as_text As String, as_section As String)

        AppObject.GetLogger.WriteLineIf(ab_condition, as_text, as_section)
    End Sub

    Public Overridable Sub Clear()

        AppObject.GetLogger.Clear()
    End Sub
#End Region

End Class

<ComClass(Notify.ClassId, Notify.InterfaceId, Notify.EventsId)> _
Public Class Notify

#Region "  Interface GUIDs "

    Public Const ClassId As String = "d8d9b7a5-daed-412f-b458-198b5c4c51d9"

    Public Const InterfaceId As String = "c6c035b7-e7d3-4018-9669-1ca5ea7ce5cc"

    Public Const EventsId As String = "e9513c2e-ac23-46eb-99b7-99308af7fbf6"

#End Region

#Region " Constructor "
    Public Sub New()

    End Sub
#End Region

#Region " Class Declarations "
    ''' <summary>
    ''' Bundles the URL and body into one object because Thread.Start passes a single argument to
    ''' the thread method.
    ''' </summary>
    Private Class NotifyDetails
        Public Sub New(ByVal as_url As String, ByVal as_text As String)
            url = as_url
            text = as_text
        End Sub

        Public url As String

        Public text As String
    End Class

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Sends the text as a UTF-8 form body and returns the HTTP status. ContentLength is the
    ''' encoded byte count, not the character count: "é" is one character but two bytes. The request
    ''' stream must be written and closed before GetResponse is called. For HTTP requests, error
    ''' statuses make GetResponse throw a WebException, so in practice only successful codes are
    ''' returned.
    ''' </summary>
    Private Function PostTextToURL(ByVal ao_details As NotifyDetails) As HttpStatusCode
        ' Create a new WebRequest object to the mentioned URL.
        Dim lo_webRequest As WebRequest = WebRequest.Create(ao_details.url)

        ' Set the Method property of the request to POST.
        lo_webRequest.Method = "POST"

        ' Create POST data and convert it to a byte array.
        Dim lui_byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(ao_details.text)

        ' Set the ContentType property of the WebRequest.
        lo_webRequest.ContentType = "application/x-www-form-urlencoded"

        ' Set the ContentLength property of the WebRequest.
        lo_webRequest.ContentLength = lui_byteArray.Length

        ' Get the request stream.
        Dim lo_dataStream As Stream = lo_webRequest.GetRequestStream()
        Try
            ' Write the data to the request stream.
            lo_dataStream.Write(lui_byteArray, 0, lui_byteArray.Length)
        Finally
            ' Close the Stream object.
            lo_dataStream.Close()
        End Try

        ' Get the response.
        Dim lo_webResponse As WebResponse = lo_webRequest.GetResponse()
        Try
            Dim lo_httpResponse As HttpWebResponse = DirectCast(lo_webResponse, HttpWebResponse)

            PostTextToURL = lo_httpResponse.StatusCode
        Finally
            lo_dataStream.Close()
            lo_webResponse.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. Every exception is caught here because an unhandled exception on
    ''' that thread would end the whole process. The name-resolution case is matched on the English
    ''' message text, but the general catch below also ends other failures quietly. The returned
    ''' status is ignored.
    ''' </summary>
    Private Sub _DoNotify(ByVal ao_details As NotifyDetails)
        Try
            PostTextToURL(ao_details)
        Catch io_webException As WebException When (io_webException.Message.Contains("The remote name could not be resolved"))
            Return
            'Nothing that can be done
        Catch lo_exception As Exception
        End Try

    End Sub

#End Region

#Region " COM Interface Methods "

    ''' <summary>
    ''' Returns as soon as the thread starts. The thread is a foreground thread by default, so the
    ''' process waits for a pending post to finish before it exits. Posts from separate calls run in
    ''' no guaranteed order. This catch sees only failures that occur while creating or starting the
    ''' thread.
    ''' </summary>
    Public Sub DoNotify(as_url As String, as_text As String)
        Try
            Dim ao_thread As New Thread(AddressOf _DoNotify)
            ao_thread.Start(New NotifyDetails(as_url, as_text))
        Catch ioe_exception As Exception
            ' No need to catch or throw the exception - was just becuase the server couldn't be connected to to notify
        End Try

    End Sub

    ''' <summary>
    ''' Builds an Error element whose children follow a fixed order. The Long parameters are
    ''' converted to text implicitly. The element is never attached to the document, but OuterXml
    ''' still serializes it.
    ''' </summary>
    Public Sub DoNotifyCRMError(CustomerID As Long, Application As String, Source As String, ErrorNumber As Long, Description As String, LineNumber As Long, [Object] As String, [Function] As String, [Version] As String, StackTrace As String, [Type] As String, SQLDBCode As String, FullDetails As String)

        Dim ao_xmlDoc As New XmlDocument()

        Dim ao_mainElement As XmlElement = ao_xmlDoc.CreateElement("Error")

        Dim ao_element As XmlNode = ao_xmlDoc.CreateElement("CustomerID")
        ao_element.InnerText = CustomerID
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Application")
        ao_element.InnerText = Application
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Source")
        ao_element.InnerText = Source
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("ErrorNumber")
        ao_element.InnerText = ErrorNumber
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("SQLDBCode")
        ao_element.InnerText = SQLDBCode
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Description")
        ao_element.InnerText = Description
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("LineNumber")
        ao_element.InnerText = LineNumber
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Object")
        ao_element.InnerText = [Object]
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Function")
        ao_element.InnerText = [Function]
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("StackTrace")
        ' The stack trace goes in a CDATA section, so its text appears in the output as written
        ' instead of with characters escaped.
        ao_element.AppendChild(ao_xmlDoc.CreateCDataSection(StackTrace))
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Version")
        ao_element.InnerText = [Version]
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("Type")
        ao_element.InnerText = [Type]
        ao_mainElement.AppendChild(ao_element)

        ao_element = ao_xmlDoc.CreateElement("FullDetails")
        ao_element.InnerText = FullDetails
        ao_mainElement.AppendChild(ao_element)
        ' URL-encoding keeps characters in the XML from being read as form separators. For
        ' example, "<Error>" is sent as "%3cError%3e" inside the eventdetails field.
        Me.DoNotify("http://notify.crm.example/NotifyCRMError.aspx", "eventdetails=" & HttpUtility.UrlEncode(ao_mainElement.OuterXml))
    End Sub

#End Region

#Region " Private Method "

    ''' <summary>
    ''' Uses the key as the element name. CreateElement throws an XmlException for a name that is
    ''' not a valid XML name, so callers must pass names without spaces or other invalid characters.
    ''' </summary>
    Private Sub AddNewDetail(ByRef ao_xmlDoc As XmlDocument, ByRef ao_errorElement As XmlElement, as_name As String, as_value As String)
        Dim ao_element As XmlNode = ao_xmlDoc.CreateElement(as_name)
        ao_element.InnerText = as_value
        ao_errorElement.AppendChild(ao_element)
    End Sub

#End Region

#Region " Public Method "

    ''' <summary>
    ''' Each standard attribute uses the caller's value whenever the key is present, even if that
    ''' value is empty, and falls back to the registry only when the key is absent. The productname
    ''' attribute always comes from as_applicationName.
    ''' </summary>
    Public Sub NotifyCrmError(ao_errorDetails As ErrorDetails, as_applicationName As String)

        Dim ao_xmlDoc As New XmlDocument()

        Dim ao_mainElement As XmlElement = ao_xmlDoc.CreateElement("Error")

        Dim ls_value As String

        ' Example: if the details contain version_major = "5" and no version_minor, the element
        ' gets version_major="5" and takes version_minor from the registry, or "" if nothing is
        ' stored there.
        If ao_errorDetails.ContainsKey("version_major") Then
            ls_value = ao_errorDetails.GetItem("version_major")
        Else
            ls_value = GetStandardSystemDetail("version_major")
        End If

        ao_mainElement.SetAttribute("version_major", ls_value)

        If ao_errorDetails.ContainsKey("version_minor") Then
            ls_value = ao_errorDetails.GetItem("version_minor")
        Else
            ls_value = GetStandardSystemDetail("version_minor")
        End If

        ao_mainElement.SetAttribute("version_minor", ls_value)

        If ao_errorDetails.ContainsKey("version_patch") Then
            ls_value = ao_errorDetails.GetItem("version_patch")
        Else
            ls_value = GetStandardSystemDetail("version_patch")
        End If

        ao_mainElement.SetAttribute("version_patch", ls_value)

        If ao_errorDetails.ContainsKey("version_ebf") Then
            ls_value = ao_errorDetails.GetItem("version_ebf")
        Else
            ls_value = GetStandardSystemDetail("version_ebf")
        End If

        ao_mainElement.SetAttribute("version_ebf", ls_value)

        If ao_errorDetails.ContainsKey("profile") Then
            ls_value = ao_errorDetails.GetItem("profile")
        Else
            ls_value = GetStandardSystemDetail("profile")
        End If

        ao_mainElement.SetAttribute("profile", ls_value)

        If ao_errorDetails.ContainsKey("userid") Then
            ls_value = ao_errorDetails.GetItem("userid")
        Else
            ls_value = GetStandardSystemDetail("userid")
        End If

        ao_mainElement.SetAttribute("userid", ls_value)

        If ao_errorDetails.ContainsKey("customerid") Then
            ls_value = ao_errorDetails.GetItem("customerid")
        Else
            ls_value = GetStandardSystemDetail("customerid")
        End If

        ao_mainElement.SetAttribute("customerid", ls_value)

        ls_value = as_applicationName

        ao_mainElement.SetAttribute("productname", ls_value)

        If ao_errorDetails.ContainsKey("errortime") Then
            ls_value = ao_errorDetails.GetItem("errortime")
        Else
            ls_value = GetStandardSystemDetail("errortime")
        End If

        ao_mainElement.SetAttribute("errortime", ls_value)

        If ao_errorDetails.ContainsKey("errortype") Then
            ls_value = ao_errorDetails.GetItem("errortype")
        Else
            ls_value = GetStandardSystemDetail("errortype")
        End If

        ao_mainElement.SetAttribute("errortype", ls_value)

        ' Every other key becomes a child element, in dictionary enumeration order. A
        ' "productname" key in the details is skipped entirely, so the caller's value never
        ' appears.
        For Each ao_keyValue As KeyValuePair(Of String, String) In ao_errorDetails.GetItems()
            Select Case ao_keyValue.Key
                Case "version_major", "version_minor", "version_patch", "version_ebf", "profile", "userid", "customerid", "productname", "errortime", "errortype"
                    ' Don't need to add these as they've already been added
                Case Else
                    ' Spaces are removed so that keys such as "error message" become the valid
                    ' element name "errormessage".
                    AddNewDetail(ao_xmlDoc, ao_mainElement, ao_keyValue.Key.Replace(" ", ""), ao_keyValue.Value)
            End Select
        Next

        ' Posts to a different endpoint and form field than DoNotifyCRMError, with the same
        ' fire-and-forget behaviour.
        Me.DoNotify("http://notify.crm.example/NotifyError.aspx", "errordetails=" & HttpUtility.UrlEncode(ao_mainElement.OuterXml))

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Reads a value under a per-user registry key. A missing value returns the "" default, and any
    ''' non-string value is converted with CStr.
    ''' </summary>
    Private Function GetStandardSystemDetail(as_keyName As String) As String

        Return CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\WeldaVanCRM\AppRunning", as_keyName, ""))

    End Function

#End Region

End Class
