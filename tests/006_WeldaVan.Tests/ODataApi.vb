Imports WeldaVan.ODataApi

''' <summary>
''' Starts the OData API stand-in (stubs/WeldaVan.ODataApi) once for the test run, on the address
''' the installation setting ODataApiAddress points 006's ODataHelper at.
''' </summary>
Public Module ODataApi
    Private _server As ODataApiServer
    Private ReadOnly _lock As New Object

    Public Sub EnsureStarted()
        SyncLock _lock
            If _server IsNot Nothing Then Return
            Dim address As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ODataApiAddress", ""))
            For attempt As Integer = 1 To 60
                _server = New ODataApiServer(address, ProfileService.ConnectionString)
                Try
                    _server.Start()
                    Exit For
                Catch ex As Exception When attempt < 60
                    _server.Dispose()
                    Threading.Thread.Sleep(1000)
                End Try
            Next
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() _server.Dispose()
        End SyncLock
    End Sub
End Module
