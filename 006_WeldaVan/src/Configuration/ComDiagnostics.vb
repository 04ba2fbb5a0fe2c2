Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.Extensibility
Imports Microsoft.ApplicationInsights.Channel

Namespace Configuration
''' <summary>
''' ClassInterfaceType.None suppresses the automatic class interface. (ComClass, which clashes
''' with Guid and ClassInterface in the compiler, is left off.)
''' </summary>
<ClassInterface(ClassInterfaceType.None)> _
<Guid("f334cbef-4a95-4c99-89ea-ec056b0094c0")> _
Public Class ComDiagnostics

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f334cbef-4a95-4c99-89ea-ec056b0094c0"
    Public Const InterfaceId As String = "abbcab27-aaf1-441b-9259-42e40a71b43f"
    Public Const EventsId As String = "7fe8f5bd-e116-4aad-8deb-6517862214e6"
#End Region

#Region "Com Interface Methods"
    ''' <summary>
    ''' Initialises the diagnostics component with the specified CRM environment specific settings
    ''' </summary>
    Public Function InitialiseTelemetry(appName As String, compno As Integer, contno As Integer, email As String, profile As Integer, publisher As String, userId As String, version As String) As Integer
        ' Returns 1 on success and -1 on any failure, so the COM caller gets a status code instead
        ' of an exception.
        Try
            Diagnostics.InitTelemetry(appName, compno, contno, email, profile, publisher, userId, version)


            ' Tracked only after initialisation, so the event passes through the initializer and
            ' static properties registered there.
            Diagnostics.Telemetry.Value.TrackEvent("CRM Opened")
            Return 1
        Catch ex As Exception
            ' Written to the local log first, so a record remains even if the TrackException call
            ' below throws; such a throw is not caught and reaches the COM caller.
            App.SharedInstance.GetLogger().WriteLine(ex.ToString())
            Diagnostics.Telemetry.Value.TrackException(ex)
            Return -1
        End Try
    End Function
#End Region

#Region "Trace errors through the diagnostics infrastructure"
    ''' <summary>
    ''' Carries the client's error fields as strings; the exception message holds the error details
    ''' text.
    ''' </summary>
    Public Class PBException
        Inherits ApplicationException


        Public Property ErrorNumber As String
        Public Property ErrorText As String
        Public Property ErrorObject As String
        Public Property ErrorFunction As String
        Public Property ErrorLine As String
        Public Property ErrorTime As String

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
    ''' <summary>
    ''' Called by client to trace exception
    ''' </summary>
    Public Sub PBTraceException(errorNumber As String, errorText As String, errorObject As String, errorFunction As String, errorLine As String, errorDetails As String, errorTime As String)
        Try
            Dim ex As New PBException(errorDetails)
            ex.ErrorFunction = errorFunction
            ex.ErrorLine = errorLine
            ex.ErrorNumber = errorNumber
            ex.ErrorObject = errorObject
            ex.ErrorText = errorText
            ex.Source = "CRM PowerBuilder Code"
            ex.ErrorTime = errorTime

            ' The exception is never thrown, so it has no stack trace; its ToString text is
            ' attached as a property.
            Diagnostics.Telemetry.Value.TrackException(ex, New Dictionary(Of String, String) From {{"ToString", ex.ToString()}})
        Catch ex As Exception
            ' A failure while building or sending the report is tracked as its own exception.
            Diagnostics.Telemetry.Value.TrackException(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
