Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>The add-in puts the CRM toolbar into Outlook's windows when they come to the front.</summary>
Public Class ToolbarTests

    <Fact>
    Public Sub Toolbar_ExplorerGetsSaveAndInspectorGetsSaveAndContactLookup()
        Using dialogs As New DialogDriver()
            Dim explorer = OutlookHost.OpenExplorer()
            Dim inspector = OutlookHost.OpenInspector(OutlookHost.IncomingMail("Toolbar", "ann@example.com", "Hello"))
            ' A second activation finds the bar and its buttons and adds no more.
            CType(explorer, Outlook._Explorer).Activate()

            Assert.True(CType(explorer.CommandBars("WeldaVan CRM"), Microsoft.Office.Core.CommandBar).Visible)
            Assert.Equal({"Save to CRM"}, OutlookHost.Captions(explorer))
            Assert.Equal({"CRM Contact Lookup", "Save to CRM"}, OutlookHost.Captions(inspector))
            Assert.Empty(dialogs.Errors)
        End Using
    End Sub
End Class
