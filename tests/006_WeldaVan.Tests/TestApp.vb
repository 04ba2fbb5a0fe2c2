''' <summary>
''' The shared App, logged in to profile 1 as dba, whose connection strings come from the test
''' profile service. Shared, as the program uses it: parts of 006 (CacheManager's DataStoreLite
''' reports) always work through App.SharedInstance.
''' </summary>
Public Module TestApp
    Public Function Create() As App
        ProfileService.EnsureStarted()
        Dim app As App = App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        Return app
    End Function
End Module
