Imports System.ServiceModel
Imports WeldaVan
Imports WeldaVan.Models
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.BraberexClientService

Class ManageProfiles
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves _app and _loginHandler Nothing, so Add fails without
    ''' this one.
    ''' </summary>
    Public Sub New(app As WeldaVan.App, loginHandler As LoginHandler)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _app = app
        _loginHandler = loginHandler

    End Sub

    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private _loginHandler As LoginHandler
    Private _app As WeldaVan.App
    Private Shared _client As IProfileHandler
    Public Shared ReadOnly Property ClientService As IProfileHandler
        Get
            ' One channel is created on first use and shared by every dialog; a faulted one is replaced.
            Dim channel As ICommunicationObject = TryCast(_client, ICommunicationObject)
            If channel IsNot Nothing AndAlso (channel.State = CommunicationState.Faulted OrElse channel.State = CommunicationState.Closed) Then
                channel.Abort()
                _client = Nothing
            End If
            If _client Is Nothing Then _client = CreateProfileClient()
            Return _client
        End Get

    End Property

    Public Shared Function CreateProfileClient() As IProfileHandler
        ' Binding and address must match the service's endpoint: the one transport 006 gives the profile service's
        ' clients and host (named pipes do not work on Mono).
        Dim factory As New ChannelFactory(Of IProfileHandler)(WeldaVan.Database.Utility.CreateProfileHandlerBinding(), New EndpointAddress(WeldaVan.Database.Utility.ProfileHandlerAddress))
        Return factory.CreateChannel()
    End Function

    ''' <summary>
    ''' Async Sub cannot be awaited by its caller, so every failure must be caught here or it
    ''' escapes on the UI thread.
    ''' </summary>
    Private Async Sub cbAdd_Click(sender As Object, e As EventArgs) Handles cbAdd.Click
        Try
            Await AddProfile()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)

        End Try

    End Sub

    Private Async Function AddProfile() As Task
        Dim item As New LoginHandler.Profile
        item.Token = txtToken.Text
        _app.ODataToken = item.Token

        Dim whoami As WhoAmI = Await _loginHandler.GetWhoAmI(10)
        ' With no lookup result the profile is still saved, holding only the token.
        If Not whoami Is Nothing Then
            item.Name = whoami.ProfileName
            item.Id = whoami.ProfileId
        End If

        Dim profiles = _loginHandler.LoadProfiles()
        profiles.Profiles.Add(item)
        _loginHandler.SaveProfiles(profiles)

        Dim client As IProfileHandler = ManageProfiles.ClientService
        client.UpdateStunnelConfig()

        DialogResult = DialogResult.OK

    End Function

End Class
