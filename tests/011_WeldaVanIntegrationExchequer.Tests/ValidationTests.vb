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
End Class
