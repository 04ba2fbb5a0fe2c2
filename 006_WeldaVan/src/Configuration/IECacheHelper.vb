Namespace Configuration
''' <summary>
''' Clears the web browser's cached entries for an address, so the sign-in pages load afresh.
''' On Windows these sat in the WinINet (Internet Explorer) cache. Mono's WebBrowser control has no
''' engine and keeps no such cache, so here there is nothing to remove.
''' </summary>
Friend NotInheritable Class IECacheHelper
    Public Shared Sub ClearCache(url As String)
    End Sub
End Class
End Namespace
