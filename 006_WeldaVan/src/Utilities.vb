Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.ServiceModel
Imports WeldaVan.ErrorHandler

''' <summary>
''' Helpers shared by the API: late-bound calls into the version-specific runtime objects,
''' version text, App initialisation and blob compression.
''' </summary>
Public Module Utilities

    Private Const INVOKE_FLAGS As BindingFlags = BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase

    ''' <summary>
    ''' Calls a method of a runtime object by name (matched ignoring case) with positional arguments.
    ''' </summary>
    Public Function InvokeMethod(obj As Object, methodName As String, ParamArray args() As Object) As Object
        Return obj.GetType().InvokeMember(methodName, INVOKE_FLAGS, Nothing, obj, args)
    End Function

    ''' <summary>
    ''' Calls a method with one argument whose declared type is T, so that Nothing still selects
    ''' the overload taking T.
    ''' </summary>
    Public Function InvokeMethod(Of T)(obj As Object, methodName As String, arg As T) As Object
        Dim method As MethodInfo = obj.GetType().GetMethod(methodName, INVOKE_FLAGS, Nothing, {GetType(T)}, Nothing)
        If method Is Nothing Then Return InvokeMethod(obj, methodName, New Object() {arg})
        Return method.Invoke(obj, New Object() {arg})
    End Function

    ''' <summary>
    ''' Calls a method with two arguments. The second is passed by reference and receives what the
    ''' method writes to it.
    ''' </summary>
    Public Function InvokeMethod(Of T1, T2)(obj As Object, methodName As String, arg1 As T1, ByRef arg2 As T2) As Object
        Dim args() As Object = {arg1, arg2}
        Dim result As Object = obj.GetType().InvokeMember(methodName, INVOKE_FLAGS, Nothing, obj, args)
        arg2 = CType(args(1), T2)
        Return result
    End Function

    ''' <summary>
    ''' Turns a version number in the App.GetVersionFromApp layout (major, two-digit minor, three-digit
    ''' patch and EBF, e.g. "702015003") into dotted text ("7.2.15.3"). Anything else is returned as it is.
    ''' </summary>
    Public Function FormatVersionNumber(version As String) As String
        Dim v As String = Trim(version)
        If v.Length < 9 OrElse Not v.All(AddressOf Char.IsDigit) Then Return version

        Dim major As String = v.Substring(0, v.Length - 8)
        Return String.Join(".", CInt(major), CInt(v.Substring(v.Length - 8, 2)), CInt(v.Substring(v.Length - 6, 3)), CInt(v.Substring(v.Length - 3, 3)))
    End Function

    ''' <summary>
    ''' Initialises the App and throws an InitialisationException when it fails.
    ''' </summary>
    Public Function InitialiseApp(app As App) As Integer
        Dim result As Integer = app.Initialise()
        HandleAppInitialiseReturn(result, app)
        Return result
    End Function

    ''' <summary>
    ''' Throws an InitialisationException with the message for a failed App.Initialise result.
    ''' Success and AlreadyConnected return without doing anything.
    ''' </summary>
    Public Sub HandleAppInitialiseReturn(code As Integer, Optional app As App = Nothing)
        If code >= 0 Then Return

        Dim message As String
        Select Case code
            Case Enumerations.InitialiseResponses.LoginScreenWasCancelled
                message = "The login was cancelled."
            Case Enumerations.InitialiseResponses.InvalidProfile
                message = "The profile is not valid."
            Case Enumerations.InitialiseResponses.InvalidKeys
                message = "The developer or application ID is not valid."
            Case Enumerations.InitialiseResponses.IntegratedLoginFailed
                message = "The integrated login failed."
            Case Enumerations.InitialiseResponses.InvalidPBDs
                message = "The CRM libraries could not be loaded."
            Case Enumerations.InitialiseResponses.ConnectionStringBlank
                message = "No connection string was found for the profile."
            Case Enumerations.InitialiseResponses.MissingVersionSpecific
                message = "The version-specific API for this database could not be loaded."
            Case Else
                message = "Unable to initialise the API (code " & code & ")."
        End Select

        If app IsNot Nothing AndAlso app.GetLastException IsNot Nothing Then
            message &= vbNewLine & app.GetLastException.Message
        End If

        Throw New InitialisationException(code, 0, message)
    End Sub

    ''' <summary>
    ''' Creates a channel to the hosted usage tracking service.
    ''' </summary>
    Public Function CreateHostedTrackingService() As BraberexTrackingService.ITrackingController
        Dim channelFactory As New ChannelFactory(Of BraberexTrackingService.ITrackingController)(New BasicHttpsBinding(), New EndpointAddress("https://ws." + Configuration.InstallationShared.Get365Domain() + "/BraberexTrackingService.Controller.svc"))
        Dim channel As BraberexTrackingService.ITrackingController = channelFactory.CreateChannel()
        AddHandler DirectCast(channel, ICommunicationObject).Closed, Sub(sender, e) channelFactory.Abort()
        Return channel
    End Function

    ''' <summary>
    ''' Compresses and uncompresses blobs (documents, document types, mail merges, cached files)
    ''' stored in the database. The data is kept in the gzip format. Both methods return 1 on
    ''' success and -1 on failure.
    ''' </summary>
    Public Class Compression
        Implements IDisposable

        Private ReadOnly _app As App

        Public Sub New(app As App)
            _app = app
        End Sub

        Public Function Compress(key As String, data As Byte(), ByRef compressed As Byte()) As Integer
            Try
                Using output As New MemoryStream()
                    Using zip As New GZipStream(output, CompressionMode.Compress)
                        zip.Write(data, 0, data.Length)
                    End Using
                    compressed = output.ToArray()
                End Using
                Return 1
            Catch ex As Exception
                _app?.GetLogger().WriteLine("Compress failed: " & ex.Message)
                Return -1
            End Try
        End Function

        Public Function Uncompress(key As String, data As Byte(), ByRef uncompressed As Byte()) As Integer
            Try
                Using input As New MemoryStream(data), zip As New GZipStream(input, CompressionMode.Decompress), output As New MemoryStream()
                    zip.CopyTo(output)
                    uncompressed = output.ToArray()
                End Using
                Return 1
            Catch ex As Exception
                _app?.GetLogger().WriteLine("Uncompress failed: " & ex.Message)
                Return -1
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Module
