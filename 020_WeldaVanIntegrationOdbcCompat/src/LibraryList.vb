Imports WeldaVan.Configuration

''' <summary>
''' The libraries the ODBC import items take their DataWindow objects from (the old framework's
''' LibraryList): the customer's ODBC import reports and the CRM's own libraries.
''' </summary>
Public NotInheritable Class LibraryList
    Public Shared ReadOnly Property ImportReportsViaOdbc As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) & "\WeldaVan Shared\Automation\Accounts Import\odbc.pbd"
        End Get
    End Property

    Public Shared ReadOnly Property CRM As String
        Get
            Return InstallationShared.GetCrmLibraryList()
        End Get
    End Property
End Class
