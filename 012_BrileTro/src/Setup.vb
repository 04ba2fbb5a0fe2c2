' Starts the framework for a COM caller. InitialiseFramework seeds the random generator, stores
' the library list in Shared state and in the installation settings, then initialises Config. Each
' method returns 1 on success, or otherwise the value from HelperErrorHandler.HandleError. A
' CacheManager is kept in a Shared field through a get/set pair that is separate from
' initialisation.
Imports WeldaVan.Configuration
Imports WeldaVan.App
Imports WeldaVan.UI

<ComClass(Setup.ClassId, Setup.InterfaceId, Setup.EventsId)>
Public Class Setup

#Region "COM GUIDs"
    Public Const ClassId As String = "c8d3ee71-6a1f-43fc-93bb-7d0c81074551"
    Public Const InterfaceId As String = "9ee451a1-13b7-47a1-b92b-c2709c48ddc5"
    Public Const EventsId As String = "86648a14-c64a-4cbf-99c8-6d191de0ac84"
#End Region

    ''' <summary>
    ''' Library list with semicolon separators, shared by all instances and set by SetLibraryList.
    ''' </summary>
    Friend Shared LIBRARYLIST As String
    Private Shared _sharedCacheManager As CacheManager

    Public Sub New()
        MyBase.New()
    End Sub

    Public Shared Function GetSharedCacheManager() As CacheManager
        Return _sharedCacheManager
    End Function

    Public Shared Sub SetSharedCacheManager(ByVal cacheManager As CacheManager)
        _sharedCacheManager = cacheManager
    End Sub

    Public Function InitialiseFramework(ByVal as_libraryList As String) As Integer
        Try
            Randomize()

            Dim li_result As Integer = SetLibraryList(as_libraryList)
            ' A failed library list stops initialisation before Config.Initialise runs.
            If li_result <> 1 Then Return li_result
            Config.Initialise("Prospect 365")

            Return 1
        Catch e As Exception
            Return HelperErrorHandler.HandleError(e)
        End Try
    End Function

    Public Function SetLibraryList(ByVal as_libraryList As String) As Integer
        Try
            ' Commas become semicolons, so "a,b" becomes "a;b". A Nothing list throws here and is
            ' handled as an error.
            LIBRARYLIST = as_libraryList.Replace(",", ";")
            Dim instance = New WeldaVan.Configuration.Installation(SharedInstance)
            instance.SetCrmLibraryList(LIBRARYLIST)
            Return 1
        Catch e As Exception
            Return HelperErrorHandler.HandleError(e)
        End Try
    End Function

    ''' <summary>
    ''' Does no cleanup and returns 1.
    ''' </summary>
    Public Function CloseFramework() As Integer
        Try
            Return 1
        Catch e As Exception
            Return HelperErrorHandler.HandleError(e)
        End Try
    End Function

End Class
