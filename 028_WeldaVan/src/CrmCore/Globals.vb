Imports WeldaVan.CrmCore.UI
Imports BrileTro

Namespace CrmCore
Friend NotInheritable Class Globals


    Private Sub New()
    End Sub

    ''' <summary>
    ''' Fetched from BrileTro.Setup on every read; nothing is cached here.
    ''' </summary>
    Public Shared ReadOnly Property CacheManager() As CacheManager
        Get
            Return BrileTro.Setup.GetSharedCacheManager()
        End Get
    End Property

End Class
End Namespace
