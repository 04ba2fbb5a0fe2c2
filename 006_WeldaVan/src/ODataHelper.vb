' Wraps an OData REST API for the app: it builds entity-key URLs, sends GET, POST and PATCH
' requests carrying a bearer token from the App object, and turns the JSON replies into typed
' objects with Newtonsoft.Json. Key-based overloads turn a single key or a key dictionary into an
' "Entity(k=v,...)" segment through SanitizeODataValue. They then hand that path to the string
' overload that makes the network call. All requests except GetWhoAmIAsync take their base address
' from GetBaseUrl, and GetWhoAmIAsync honours the same registry override. The GET paths retry up
' to ten times with growing waits, while POST and PATCH try once; HTTP errors that carry a
' response become an ODataRequestException that includes the response body.
Imports System.Net
Imports Newtonsoft.Json
Imports WeldaVan.Models
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Threading

Public Class ODataHelper
    Inherits BaseObject

    ''' <summary>
    ''' Host prefix only; GetBaseUrl appends a dot, the installation's 365 domain and a trailing
    ''' slash to it.
    ''' </summary>
    Private Const BASE_API_URL As String = "https://api-batch-v1"
    Private Const LOG_SECTION As String = "odatahelper"

    ''' <summary>
    ''' This is used to double encode data as it will be PARSED by the 
    ''' </summary>
    Private DoubleEncodeList As Dictionary(Of String, String)
    ''' <summary>
    ''' Subset of the DoubleEncodeList keys whose escape gets an extra "25", so "#" is written as
    ''' "%2523" rather than "%23" before the final URI escaping adds another layer.
    ''' </summary>
    Private TripleEncodeList() As String

    ''' <summary>
    ''' The encode tables must be filled before SanitizeODataValue runs, which is why they are built
    ''' here. The SecurityProtocol assignment below is process-wide and leaves only TLS 1.2 enabled
    ''' for every HttpWebRequest and WebClient in the process, not just this helper's.
    ''' </summary>
    Public Sub New(appObject As App)
        MyBase.New(appObject)
        ' Maps each special character to its ASCII code in hex, e.g. "/" to "2F" and "#" to "23";
        ' SanitizeODataValue prefixes these with "%".
        DoubleEncodeList = {"#", ".", "?", "\", "/"}.ToDictionary(Function(k) k,
                                                                  Function(v)
                                                                      Return Hex(Asc(v))
                                                                  End Function)

        ' These characters need to be triple encoded
        TripleEncodeList = {"#", "?"}

        ' Allow TLS Protocol Client for this client
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Calls the GetSystemOption function with three string keys, e.g. GetSystemOption("X")
    ''' requests "SystemOptions/GetSystemOption(option='X',operatingCompany='',userCode='')"; an
    ''' empty string sanitizes to ''.
    ''' </summary>
    Public Function GetSystemOption(optionName As String, Optional operatingCompany As String = "", Optional userCode As String = "") As String
        Dim params As New Dictionary(Of String, Object)
        params.Add("option", optionName)
        params.Add("operatingCompany", operatingCompany)
        params.Add("userCode", userCode)

        ' Returns only the Value property of the deserialized envelope.
        Return GetRequestValue(Of String)("SystemOptions/GetSystemOption", params).Value
    End Function

    Public Function GetRequestValue(Of T)(entity As String, keys As Dictionary(Of String, Object)) As ODataResponseValue(Of T)
        Return GetRequestValue(Of T)(entity, keys, "")
    End Function


    ''' <summary>
    ''' Key segments follow the dictionary's enumeration order, each value quoted or left bare by
    ''' SanitizeODataValue with double encoding on.
    ''' </summary>
    Public Function GetRequestValue(Of T)(entity As String, keys As Dictionary(Of String, Object), query As String) As ODataResponseValue(Of T)
        Dim entityRequestString As String = entity & "("

        For Each k As KeyValuePair(Of String, Object) In keys
            entityRequestString &= k.Key & "=" & SanitizeODataValue(k.Value, True, False)
            entityRequestString &= ","
        Next

        ' Drops the trailing comma; keys should hold at least one entry, since with none this
        ' removes the opening parenthesis instead and the path ends as "entity)".
        entityRequestString = entityRequestString.Substring(0, entityRequestString.Length - 1)
        entityRequestString &= ")"

        ' The query is appended directly after ")", so it must carry its own leading "?" or "/".
        Return GetRequestValue(Of T)(entityRequestString & query)
    End Function

    Public Function GetRequestValue(Of T)(entity As String, key As Object, query As String) As ODataResponseValue(Of T)
        Dim entityRequest As String = entity & "(" & SanitizeODataValue(key, True, False) & ")"
        Return GetRequestValue(Of T)(entityRequest & query)
    End Function

    ''' <summary>
    ''' Throws ODataRequestException with the URL, status and response body when the exception
    ''' carries an HTTP response. It returns False only when there is none, and callers then rethrow
    ''' the original exception.
    ''' </summary>
    Public Function HandleResponseException(ex As WebException)
        ' Move on if not a request exception
        Dim httpRes As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
        ' Failures such as timeouts or name resolution errors have no HttpWebResponse attached.
        If httpRes Is Nothing Then
            Return False
        End If

        ' Try to get the body
        Dim body As String = ""
        Try
            Using data = httpRes.GetResponseStream()
                Using reader = New IO.StreamReader(data)
                    body = reader.ReadToEnd()
                End Using
            End Using
        Catch ex2 As Exception
            ' A failed body read is reported as text so the original HTTP error is still raised
            ' with its URL and status.
            body = "Error reading body: " & ex2.ToString()
        End Try

        ' Throw the request exception
        Throw New ODataRequestException("HTTP Error" & vbCrLf & "URL:" & httpRes.ResponseUri.ToString() & "Status: " & httpRes.StatusCode & vbCrLf & "Body: " & body, ex)
    End Function

    ''' <summary>
    ''' Only WebException is inspected; any other exception type yields False.
    ''' </summary>
    Public Function HandleResponseException(ex As Exception)
        If TypeOf ex Is WebException Then
            Return HandleResponseException(CType(ex, WebException))
        End If

        Return False
    End Function

    Public Function GetRequestValue(Of T)(queryString As String) As ODataResponseValue(Of T)
        ' Each attempt rebuilds the request and reads the token and base URL again. Any exception,
        ' including a JSON deserialization error, counts as a failed attempt.
        For attempt As Integer = 1 To 10
            Try
                Dim baseUrl As String = GetBaseUrl()
                Dim http_client As New WebClient()
                Dim request As HttpWebRequest = WebRequest.Create(baseUrl & queryString)
                request.Headers.Add("Authorization", "Bearer " & AppObject.ODataToken)
                request.Method = WebRequestMethods.Http.Get

                ' GET request returns a string
                Dim responseText As String = String.Empty

                ' process the JSON response
                Using response As HttpWebResponse = request.GetResponse()
                    Dim dataStream As IO.Stream = response.GetResponseStream()
                    Dim reader As New IO.StreamReader(dataStream)
                    responseText = reader.ReadToEnd()
                    reader.Close()
                    dataStream.Close()
                End Using

                ' Serialize the JSON into object of type T
                Dim result As ODataResponseValue(Of T) = JsonConvert.DeserializeObject(Of ODataResponseValue(Of T))(responseText)

                ' return the result
                Return result
            Catch ex As Exception
                ' Every failed attempt is logged under the "odatahelper" section before waiting or
                ' giving up.
                _appObject.GetLogger().WriteLine("Attempt " & attempt & "resulted in the following exception" & vbCrLf & ex.ToString(), LOG_SECTION)

                ' Delay with linear backoff
                If attempt < 10 Then
                    ' Waits 10 seconds times the attempt number: 10 s after attempt 1 and 90 s
                    ' after attempt 9, about 450 s in total across the nine waits before the last
                    ' try.
                    Thread.Sleep(1000 * attempt * 10)
                End If

                ' On the tenth failure, HTTP errors are rethrown with their body through
                ' HandleResponseException, and all others are rethrown unchanged.
                If attempt = 10 Then
                    If HandleResponseException(ex) Then
                        Throw New ODataRequestException("Response exception handled", ex)
                    Else
                        Throw
                    End If
                End If
            End Try
        Next

        ' Should never be reached
        Throw New InvalidOperationException("GetRequestValue failed 10 times")
    End Function

    ''' <summary>The installation setting ODataApiAddress: another host for the API (this machine's stand-in), or "".</summary>
    Private Shared Function ConfiguredAddress() As String
        ' Registry.GetValue returns the "" default when the value is missing and Nothing when the
        ' key is missing; callers test the result with IsNullOrEmpty, which covers both.
        Return CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ODataApiAddress", ""))
    End Function

    Private Function GetBaseUrl() As String
        Dim address As String = ConfiguredAddress()
        ' A configured address is used unchanged and query paths are appended straight to it, so
        ' it needs its own trailing slash.
        If Not String.IsNullOrEmpty(address) Then Return address
        Return String.Format("{0}.{1}/", BASE_API_URL, Configuration.InstallationShared.Get365Domain())
    End Function

    ''' <summary>
    ''' Serializes bodyContent to JSON, POSTs it once without retry and deserializes the reply as T.
    ''' Only WebException goes through HandleResponseException; serialization errors propagate as
    ''' they are.
    ''' </summary>
    Public Function PostRequest(Of T)(entity As String, bodyContent As Object) As T
        Try
            Dim baseUrl As String = GetBaseUrl()
            Dim http_client As New WebClient()
            Dim request As HttpWebRequest = WebRequest.Create(baseUrl & entity)
            request.Accept = "application/json"
            request.ContentType = "application/json; charset=utf-8"
            request.Headers.Add("Authorization", "Bearer " & AppObject.ODataToken)
            request.Method = WebRequestMethods.Http.Post

            ' Write the stream
            Dim body As String = JsonConvert.SerializeObject(bodyContent)
            ' The bytes are UTF-8 to match the charset declared in ContentType.
            Dim byteData() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(body)
            ' The body must be written and the stream closed before GetResponse sends the request.
            Dim postReqStream As IO.Stream = request.GetRequestStream()
            postReqStream.Write(byteData, 0, byteData.Length)
            postReqStream.Close()

            ' GET request returns a string
            Dim responseText As String = String.Empty

            ' process the JSON response
            Using response As HttpWebResponse = request.GetResponse()
                Dim dataStream As IO.Stream = response.GetResponseStream()
                Dim reader As New IO.StreamReader(dataStream)
                responseText = reader.ReadToEnd()
                reader.Close()
                dataStream.Close()
            End Using

            ' Serialize the JSON into object of type T
            Dim result As T = JsonConvert.DeserializeObject(Of T)(responseText)

            ' return the result
            Return result
        Catch ex As WebException
            ' A WebException with a response throws ODataRequestException inside
            ' HandleResponseException; one without a response is rethrown here.
            If HandleResponseException(ex) Then
                Throw New ODataRequestException("Response exception handled", ex)
            Else
                Throw
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the same "Entity(k=v,...)" key segment as GetRequestValue, with the same
    ''' empty-dictionary behaviour, then sends the body as a PATCH.
    ''' </summary>
    Public Function PatchRequest(Of T)(entity As String, keys As Dictionary(Of String, Object), bodyContent As Object) As T
        Dim entityModificationRequestString As String = entity & "("
        For Each k As KeyValuePair(Of String, Object) In keys
            entityModificationRequestString &= k.Key & "=" & SanitizeODataValue(k.Value, True, False)
            entityModificationRequestString &= ","
        Next

        entityModificationRequestString = entityModificationRequestString.Substring(0, entityModificationRequestString.Length - 1)
        entityModificationRequestString &= ")"
        Return Me.PatchRequest(Of T)(entityModificationRequestString, bodyContent)
    End Function

    ''' <summary>
    ''' Single-key form, e.g. key 5 gives "Entity(5)" and key "A1" gives "Entity('A1')".
    ''' </summary>
    Public Function PatchRequest(Of T)(entity As String, key As Object, bodyContent As Object) As T
        Dim entityModificationRequestString As String = entity & "(" & SanitizeODataValue(key, True, False) & ")"
        Return Me.PatchRequest(Of T)(entityModificationRequestString, bodyContent)
    End Function

    ''' <summary>
    ''' Like PostRequest but with the PATCH verb, also a single attempt and the same error routing.
    ''' </summary>
    Public Function PatchRequest(Of T)(query As String, bodyContent As Object) As T
        Try
            Dim baseUrl As String = GetBaseUrl()
            Dim http_client As New WebClient()
            Dim request As HttpWebRequest = WebRequest.Create(baseUrl & query)
            request.Accept = "application/json"
            request.ContentType = "application/json; charset=utf-8"
            request.Headers.Add("Authorization", "Bearer " & AppObject.ODataToken)
            ' Set as a literal string because WebRequestMethods.Http has no PATCH constant.
            request.Method = "PATCH"

            ' Write the stream
            Dim body As String = JsonConvert.SerializeObject(bodyContent)
            Dim byteData() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(body)
            Dim postReqStream As IO.Stream = request.GetRequestStream()
            postReqStream.Write(byteData, 0, byteData.Length)
            postReqStream.Close()

            ' Write the result
            Dim responseText As String = String.Empty

            ' process the JSON response
            Using response As HttpWebResponse = request.GetResponse()
                Dim dataStream As IO.Stream = response.GetResponseStream()
                Dim reader As New IO.StreamReader(dataStream)
                responseText = reader.ReadToEnd()
                reader.Close()
                dataStream.Close()
            End Using

            ' Serialize the JSON into object of type T
            Dim result As T = JsonConvert.DeserializeObject(Of T)(responseText)

            ' return the result
            Return result
        Catch ex As WebException
            If HandleResponseException(ex) Then
                Throw New ODataRequestException("Response exception handled", ex)
            Else
                Throw
            End If
        End Try
    End Function


    Public Function GetRequest(Of T)(entity As String, keys As Dictionary(Of String, Object)) As ODataResponse(Of T)
        Return GetRequest(Of T)(entity, keys, "")
    End Function

    ''' <summary>
    ''' Same key-segment building as GetRequestValue, but the reply is read as ODataResponse(Of T)
    ''' rather than ODataResponseValue(Of T).
    ''' </summary>
    Public Function GetRequest(Of T)(entity As String, keys As Dictionary(Of String, Object), query As String) As ODataResponse(Of T)
        Dim entityRequestString As String = entity & "("
        For Each k As KeyValuePair(Of String, Object) In keys
            entityRequestString &= k.Key & "=" & SanitizeODataValue(k.Value, True, False)
            entityRequestString &= ","
        Next

        entityRequestString = entityRequestString.Substring(0, entityRequestString.Length - 1)
        entityRequestString &= ")"

        Return GetRequest(Of T)(entityRequestString & query)
    End Function

    Public Function GetRequest(Of T)(entity As String, key As Object, query As String) As ODataResponse(Of T)
        Dim entityRequest As String = entity & "(" & SanitizeODataValue(key, True, False) & ")"
        Return GetRequest(Of T)(entityRequest & query)
    End Function

    ''' <summary>
    ''' Returns a value that is safe to use in an OData query
    ''' </summary>
    ''' <param name="doDoubleEncode">Certain characters will cause WCF to fail before
    ''' the value gets to the RESTLayer. So we simply double encode these characters as
    ''' the WCF layer will decode them before continuing. If EntryDotDom is attempting to
    ''' save a string like this, it should double encode it</param> 
    ''' <param name="ignoreDelimeters"></param>
    ''' <returns></returns>
    Public Function SanitizeODataValue(key As Object, doDoubleEncode As Boolean, ignoreDelimeters As Boolean) As String
        ' A Nothing key becomes the OData literal null without quotes.
        If key Is Nothing Then
            Return "null"
        End If

        Dim result As String

        ' Returns non-string values without quotes
        If TypeOf key Is Integer Or TypeOf key Is Boolean Or TypeOf key Is Decimal Then
            ' Integer, Boolean and Decimal are written bare in invariant culture, so 1.5D gives
            ' "1.5" and True gives "True". Other types, Long, Double, Date and Guid included, take
            ' the quoted string path below.
            result = Convert.ToString(key, Globalization.CultureInfo.InvariantCulture)
        Else
            result = key.ToString()

            ' Double encode DOM elements
            If doDoubleEncode Then
                ' The replacements contain only "%" and hex digits, none of which are keys, so the
                ' order of replacement cannot re-encode an earlier result.
                For Each ch As KeyValuePair(Of String, String) In DoubleEncodeList
                    ' "#" and "?" become "%2523" and "%253F"; ".", "\" and "/" become "%2E", "%5C"
                    ' and "%2F".
                    Dim extraEncode As String = "%" & If(TripleEncodeList.Contains(ch.Key), "25", "")
                    result = result.Replace(ch.Key, extraEncode & ch.Value)
                Next
            End If

            ' When the caller passes a value already wrapped in single quotes, only the inner
            ' quotes are doubled; the outer pair is kept and the value is still wrapped again
            ' below.
            If ignoreDelimeters AndAlso result.StartsWith("'") AndAlso result.EndsWith("'") Then
                result = "'" & result.Substring(1, result.Length - 2).Replace("'", "''") & "'"
            Else
                ' OData escapes a single quote inside a string literal by doubling it, so
                ' "O'Brien" becomes "O''Brien".
                result = result.Replace("'", "''")
            End If

            ' Escaping turns each "%" from double encoding into "%25", so "a/b" ends as "a%252Fb".
            ' Commas are turned back from "%2C" so "A,B" stays "A,B".
            result = Uri.EscapeDataString(result).Replace("%2C", ",")
            result = "'" & result & "'"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same ten-attempt loop and waits as GetRequestValue, but after the last failure it rethrows
    ''' the exception directly without adding the response body.
    ''' </summary>
    Public Function GetRequest(Of T)(queryString As String) As ODataResponse(Of T)
        For attempt As Integer = 1 To 10
            Try
                ' The base URL is used as a format string; with no "{0}" placeholder in it, Format
                ' returns it unchanged.
                Dim baseUrl As String = String.Format(GetBaseUrl(), Configuration.InstallationShared.Get365Domain())
                Dim http_client As New WebClient()
                Dim request As HttpWebRequest = WebRequest.Create(baseUrl & queryString)
                request.Headers.Add("Authorization", "Bearer " & AppObject.ODataToken)
                request.Method = WebRequestMethods.Http.Get

                ' GET request returns a string
                Dim responseText As String = String.Empty

                ' process the JSON response
                Using response As HttpWebResponse = request.GetResponse()
                    Dim dataStream As IO.Stream = response.GetResponseStream()
                    Dim reader As New IO.StreamReader(dataStream)
                    responseText = reader.ReadToEnd()
                    reader.Close()
                    dataStream.Close()
                End Using

                ' Serialize the JSON into object of type T
                Dim result As ODataResponse(Of T) = JsonConvert.DeserializeObject(Of ODataResponse(Of T))(responseText)

                ' return the result
                Return result
            Catch ex As Exception
                _appObject.GetLogger().WriteLine("Attempt " & attempt & "resulted in the following exception" & vbCrLf & ex.ToString(), LOG_SECTION)

                ' Delay with linear backoff
                If attempt < 10 Then
                    ' Waits grow 10 s, 20 s, and so on up to 90 s, the same schedule as the
                    ' synchronous GetRequestValue.
                    Thread.Sleep(1000 * attempt * 10)
                End If

                If attempt = 10 Then
                    Throw
                End If
            End Try
        Next

        ' Should never be reached
        Throw New InvalidOperationException("GetRequest failed 10 times")
    End Function

    ''' <summary>
    ''' Async counterparts of GetRequest that build the same key segments and end in the string
    ''' overload.
    ''' </summary>
    Async Function GetRequestAsync(Of T)(entity As String, keys As Dictionary(Of String, Object)) As Task(Of ODataResponse(Of T))
        Dim result As ODataResponse(Of T) = Await GetRequestAsync(Of T)(entity, keys, "")
        Return result
    End Function

    Async Function GetRequestAsync(Of T)(entity As String, keys As Dictionary(Of String, Object), query As String) As Task(Of ODataResponse(Of T))
        Dim entityRequestString As String = entity & "("
        For Each k As KeyValuePair(Of String, Object) In keys
            entityRequestString &= k.Key & "=" & SanitizeODataValue(k.Value, True, False)
            entityRequestString &= ","
        Next

        entityRequestString = entityRequestString.Substring(0, entityRequestString.Length - 1)
        entityRequestString &= ")"

        Dim result As ODataResponse(Of T) = Await GetRequestAsync(Of T)(entityRequestString & query)
        Return result
    End Function

    Async Function GetRequestAsync(Of T)(entity As String, key As Object, query As String) As Task(Of ODataResponse(Of T))
        Dim entityRequest As String = entity & "(" & SanitizeODataValue(key, True, False) & ")"
        Dim result As ODataResponse(Of T) = Await GetRequestAsync(Of T)(entityRequest & query)
        Return result
    End Function

    ''' <summary>
    ''' Uses a fresh HttpClient per attempt with the bearer token as the Authorization header.
    ''' Unlike HttpWebRequest, a non-success status does not throw by itself, so it is checked
    ''' explicitly.
    ''' </summary>
    Async Function GetRequestAsync(Of T)(queryString As String) As Task(Of ODataResponse(Of T))
        For attempt As Integer = 1 To 10
            Try
                Dim baseUrl As String = GetBaseUrl()
                Using httpClient As New HttpClient()
                    httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AppObject.ODataToken)
                    Dim response As HttpResponseMessage = Await httpClient.GetAsync(baseUrl & queryString)

                    ' GET request returns a string
                    If response.IsSuccessStatusCode Then
                        Dim responseText As String = Await response.Content.ReadAsStringAsync()

                        ' Serialize the JSON into object of type T
                        Dim result As ODataResponse(Of T) = JsonConvert.DeserializeObject(Of ODataResponse(Of T))(responseText)

                        ' return the result
                        Return result
                    Else
                        ' This exception carries neither status nor body, and it is not a
                        ' WebException, so after the tenth attempt HandleResponseException returns
                        ' False and this exception is rethrown.
                        Throw New InvalidOperationException("OData Failed")
                    End If
                End Using
            Catch ex As Exception
                ' On attempts 1 to 9 control leaves the Catch and reaches the Task.Delay below,
                ' waiting 10 s times the attempt number; the tenth attempt always throws before
                ' that wait.
                _appObject.GetLogger().WriteLine("Attempt " & attempt & "resulted in the following exception" & vbCrLf & ex.ToString(), LOG_SECTION)

                If attempt = 10 Then
                    If HandleResponseException(ex) Then
                        Throw New ODataRequestException("Response exception handled", ex)
                    Else
                        Throw
                    End If
                End If
            End Try

            ' Delay with linear backoff (VB allows no Await in a Catch)
            Await Task.Delay(1000 * attempt * 10)
        Next

        ' Should never be reached
        Throw New InvalidOperationException("GetRequestAsync failed 10 times")
    End Function

    ''' <summary>
    ''' Fetches the current identity from the WhoAmI function of the system service in a single
    ''' attempt without retry. Its default base is fixed here rather than taken from GetBaseUrl.
    ''' </summary>
    Async Function GetWhoAmIAsync() As Task(Of WhoAmI)
        Dim baseUrl As String = "https://tenant.example/sites/api-batch-v1"
        ' The installation setting ODataApiAddress points it at another host, as GetBaseUrl does.
        Dim address As String = ConfiguredAddress()
        ' The trailing slash is trimmed because the path appended below starts with "/".
        If Not String.IsNullOrEmpty(address) Then baseUrl = address.TrimEnd("/"c)
        Using httpClient As New HttpClient()
        httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", AppObject.ODataToken)
        Using response As HttpResponseMessage = Await httpClient.GetAsync(baseUrl & "/_odata/gp_SystemService.svc/WhoAmI")

        ' A non-success status is reported only as "OData Failed", without status or body.
        If response.IsSuccessStatusCode Then
            Dim responseText As String = Await response.Content.ReadAsStringAsync()

            ' Serialize the JSON into object of type T
            Dim result As WhoAmI = JsonConvert.DeserializeObject(Of WhoAmI)(responseText)

            ' return the result
            Return result
        Else
            Throw New InvalidOperationException("OData Failed")
        End If
        End Using
        End Using

    End Function


End Class
