''' <summary>
''' The extension's validation: the Exchequer data paths are checked against the machine's mapped network drives
''' (read through Windows' WMI); where there are none to read, one warning says so and nothing is stored.
''' </summary>
<Collection("Exchequer company")>
Public Class ValidationTests
    Private ReadOnly _app As App = TestApp.Create()

    <Fact>
    Public Sub MappedDrives_WithoutNetworkDrivesGivesOneWarning()
        Dim items = New ExchequerIntegrationExtension(_app).GetValidationItems().ToList()
        Dim item = Assert.IsType(Of MappedDrivesValidationItem)(Assert.Single(items))
        item.Run()
        Dim problem = Assert.Single(item.ErrorList)
        Assert.Equal(Validation.ErrorSeverity.Warning, problem.Severity)
        Assert.Equal("No mapped network drives were found for the current machine", problem.ErrorTitle)
    End Sub

    <Fact>
    Public Sub LocalDataPath_ChecksTheCompanysDataFolder()
        EnsureCompany(_app.GetConnectionFactory().GetConnectionManager())
        Dim item As New LocalDataValidationItem(_app)
        item.Run()
        ' The company's data folder is local, so only the unregistered toolkit is reported.
        Assert.Equal("The COM toolkit is not registered", Assert.Single(item.ErrorList).ErrorTitle)
    End Sub
End Class
