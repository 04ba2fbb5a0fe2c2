Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The add-in's start. Outlook (the host) creates it with the runtime's factory and its Application and calls
''' OnStartup: from then on every explorer and inspector window gets a handler, whose Activate puts the CRM toolbar
''' into that window through the shared active explorer and inspector handlers. The mail open in the active inspector
''' is shared as io_ActiveMailItem.
''' </summary>
Public NotInheritable Class ThisAddIn

    Public Shared outlookApp As Outlook.Application
    Public Shared io_ActiveMailItem As New MailItem
    Public Shared io_ActiveExplorerHandler As New ActiveExplorer
    Public Shared io_ActiveInspectorHandler As New ActiveInspector

    Private WithEvents io_explorers As Outlook.Explorers
    Private WithEvents io_inspectors As Outlook.Inspectors
    Private ReadOnly io_explorerHandlers As New List(Of ExplorerHandler)
    Private ReadOnly io_inspectorHandlers As New List(Of InspectorHandler)

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal application As Outlook.Application)
        Globals.Factory = factory
        Globals.ThisAddIn = Me
        outlookApp = application
    End Sub

    ''' <summary>Called by the host once the add-in is loaded: handles the windows open now and every new one.</summary>
    Public Sub OnStartup()
        io_explorers = outlookApp.Explorers
        io_inspectors = outlookApp.Inspectors
        For Each explorer As Outlook.Explorer In io_explorers
            io_explorers_NewExplorer(explorer)
        Next
        For Each inspector As Outlook.Inspector In io_inspectors
            io_inspectors_NewInspector(inspector)
        Next
    End Sub

    Private Sub io_explorers_NewExplorer(ByVal Explorer As Outlook.Explorer) Handles io_explorers.NewExplorer
        io_explorerHandlers.Add(New ExplorerHandler With {.io_explorer = Explorer})
    End Sub

    Private Sub io_inspectors_NewInspector(ByVal Inspector As Outlook.Inspector) Handles io_inspectors.NewInspector
        io_inspectorHandlers.Add(New InspectorHandler With {.io_inspector = Inspector})
    End Sub

    ''' <summary>The add-in's form regions: it declares none.</summary>
    Friend Function GetFormRegions() As IList(Of Microsoft.Office.Tools.Outlook.IFormRegion)
        Return New List(Of Microsoft.Office.Tools.Outlook.IFormRegion)
    End Function

    ''' <summary>The form regions shown in one window, as a collection of the given type.</summary>
    Friend Function GetFormRegions(ByVal window As Object, ByVal collectionType As Type) As Object
        Return Activator.CreateInstance(collectionType, GetFormRegions())
    End Function

End Class

Partial Friend NotInheritable Class Globals
    Private Shared _ThisAddIn As ThisAddIn
End Class
