''' <summary>
''' Carries login request data: credentials, system time, redirect targets, contact display flag,
''' search campaign, optional start date and client id.
''' </summary>
Public Class LoginModel

    Public Property SystemTime As DateTime

    Public Property UserName As String

    Public Property Password As String


    Public Property ReturnUrl As String

    Public Property ErrorRedirect As String

    Public Property DisplayContacts As Boolean

    Public Property SearchCampaign As String

    Public Property StartDate As DateTime?

    Public Property ClientId As String

End Class
