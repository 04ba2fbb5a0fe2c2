' Declares a WCF contract through which the client reports activity events to a remote tracking
' service, either for a contact alone or for a contact and a company. Each event has a blocking
' method and a Task-returning twin with the same Action, so both send the same message.
Imports System.ServiceModel

Namespace BraberexTrackingService

    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="BraberexTrackingService.ITrackingController")>
    Public Interface ITrackingController

        ''' <summary>
        ''' Not marked IsOneWay, so even this Sub waits for the service's reply; contNo and
        ''' profileId are strings here, whereas the profile contract takes an integer contract
        ''' number.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/ITrackingController/TrackActivity", ReplyAction:="http://tempuri.org/ITrackingController/TrackActivityResponse")>
        Sub TrackActivity(eventName As String, contNo As String, profileId As String, fullName As String, email As String, newSession As Boolean, metadata As String)

        <OperationContract(Action:="http://tempuri.org/ITrackingController/TrackActivity", ReplyAction:="http://tempuri.org/ITrackingController/TrackActivityResponse")>
        Function TrackActivityAsync(eventName As String, contNo As String, profileId As String, fullName As String, email As String, newSession As Boolean, metadata As String) As Task

        ''' <summary>
        ''' Adds compNo between contNo and profileId; otherwise the parameters and the request-reply
        ''' behaviour match TrackActivity.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/ITrackingController/TrackActivityByCompany", ReplyAction:="http://tempuri.org/ITrackingController/TrackActivityByCompanyResponse")>
        Sub TrackActivityByCompany(eventName As String, contNo As String, compNo As String, profileId As String, fullName As String, email As String, newSession As Boolean, metadata As String)

        <OperationContract(Action:="http://tempuri.org/ITrackingController/TrackActivityByCompany", ReplyAction:="http://tempuri.org/ITrackingController/TrackActivityByCompanyResponse")>
        Function TrackActivityByCompanyAsync(eventName As String, contNo As String, compNo As String, profileId As String, fullName As String, email As String, newSession As Boolean, metadata As String) As Task
    End Interface

End Namespace
