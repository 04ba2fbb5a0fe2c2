Imports WeldaVan.Models
Imports Newtonsoft.Json
Imports System.Text
Imports WeldaVan.Configuration
Imports System.Security.Cryptography
Imports System.IO
Imports System.Security.Principal

Class LoginHandler
    Private _app As WeldaVan.App
    ''' <summary>
    ''' Performs login actions
    ''' </summary>
    ''' <param name="app">The application used to interact with this login handler</param>
    Public Sub New(ByVal app As WeldaVan.App)
        Me._app = app
    End Sub

    ''' <summary>
    ''' Login handler of the process's shared application object (the profile service 029 uses this form).
    ''' </summary>
    Public Sub New()
        Me.New(WeldaVan.App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Gets the working directory for use
    ''' </summary>
    Private Function GetCachePath() As String
        ' The directory is not created here. If it is missing, Directory.GetFiles in
        ' GetCacheFileName throws DirectoryNotFoundException.
        Return IO.Path.Combine(InstallationShared.GetBaseDataPath(), "WeldaVan\WeldaVan CRM 7\Profiles\Cache")
    End Function

    Public Function GetNewFileName() As String
        Return Path.Combine(GetCachePath(), Guid.NewGuid().ToString() & ".automationmanager")
    End Function

    Public Function GetCacheFileName() As String
        Dim fileName As String
        ' Only the first match is used, and GetFiles returns no guaranteed order. With several
        ' cache files, which one is chosen is unspecified.
        Dim foundFiles As String() = Directory.GetFiles(GetCachePath(), "*.automationmanager")
        If foundFiles.Count < 1 Then
            fileName = GetNewFileName()
            ' An empty file makes LoadProfiles return an empty list instead of trying to decrypt
            ' zero bytes.
            File.WriteAllText(fileName, "")
        Else
            fileName = foundFiles(0)
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' Contains the profiles list
    ''' </summary>
    Friend Class ProfilesList
        Public Sub New()
            Profiles = New List(Of Profile)
        End Sub

        Public Property Profiles As List(Of Profile)
    End Class

    ''' <summary>
    ''' Contains the profile
    ''' </summary>
    Friend Class Profile

        Public Property Id() As Integer

        Public Property Name() As String

        Public Property Token() As String


        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Stores the provided information for profile management
    ''' </summary>
    Friend Sub SaveProfiles(ByVal profiles As ProfilesList)
        Dim text As String = JsonConvert.SerializeObject(profiles)
        ' CurrentUser scope means only the same Windows account can decrypt the file. The whole
        ' file is overwritten each time, and loading must decode with the same Unicode encoding.
        File.WriteAllBytes(GetCacheFileName(), ProtectedData.Protect(Encoding.Unicode.GetBytes(text), Nothing, DataProtectionScope.CurrentUser))
    End Sub

    ''' <summary>
    ''' Loads the stored profiles for the current user
    ''' </summary>
    Friend Function LoadProfiles() As ProfilesList
        Dim bytes As Byte() = File.ReadAllBytes(GetCacheFileName())
        ' A non-empty file that is damaged or was written by another account makes Unprotect throw
        ' CryptographicException.
        If bytes.Count > 0 Then
            Return JsonConvert.DeserializeObject(Of ProfilesList)(Encoding.Unicode.GetString(ProtectedData.Unprotect(bytes, Nothing, DataProtectionScope.CurrentUser)))
        Else
            Return New ProfilesList
        End If
    End Function

    ''' <summary>
    ''' Asks the API who the token's user is, up to the given number of attempts (the last failure is thrown).
    ''' </summary>
    Public Async Function GetWhoAmI(Optional attempts As Integer = 1) As Task(Of WhoAmI)
        For attempt As Integer = 1 To attempts - 1
            Try
                Return Await _app.ODataHelper.GetWhoAmIAsync()
            Catch ex As Exception
            End Try
        Next
        Return Await _app.ODataHelper.GetWhoAmIAsync()
    End Function

End Class
