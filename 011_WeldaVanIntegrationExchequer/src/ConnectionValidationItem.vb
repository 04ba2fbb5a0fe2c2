' Checks each accounts connection by loading the toolkit against its stored data path, and offers
' fixes for the connections that fail. ConnectionValidationItem.Start adds a ValidationErrorItem
' to ErrorList for each failing connection. A path the toolkit rejects as invalid gets an
' InvalidPathSolutionItem; any other failure gets a solution that only tells the user to contact
' support. InvalidPathSolutionItem keeps the connection name it was built for. When its action
' runs, it lets the user browse for a folder, tests that folder with the toolkit and writes it
' back to that connection's row in system_dbconnections.
Imports Enterprise04
Imports WeldaVan.Integration.Validation
Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class ConnectionValidationItem : Inherits ValidationItem


    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Exchequer Connections"
        End Get
    End Property

    ''' <summary>
    ''' A new Toolkit is created for each connection and dropped at the end of that pass. Only
    ''' connections whose setup does not return 1 add an entry to ErrorList.
    ''' </summary>
    Protected Overrides Sub Start()
        ' Check connection strings are available
        Dim integration As New ExchequerIntegrationExtension(AppObject)

        Dim ls_error As ValidationErrorItem
        Dim solutionItem As SolutionItem

        ' Loop round connection  names
        For Each as_connName As String In integration.GetConnectionNames
            ' Check the connection string path
            Dim as_path As String = AppObject.GetPsSystem.GetConnectionParameters(as_connName)
            Dim ex_toolkit As New Toolkit
            Dim re As Long = ExchequerImportItem.SetupToolkit(ex_toolkit, as_path, AppObject)
            ' SetupToolkit's result picks the outcome. -4 is treated as a bad path the user can
            ' correct, 1 as success, and every other code as a fault needing outside help, with
            ' the code, name and path put into the message.
            Select Case re
                Case -4
                    ' Invalid path??
                    ls_error = New ValidationErrorItem("Invalid Exchequer Data Path", "The toolkit believes the connection path of '" + as_path + "' is invalid.")
                    ' The solution is bound to this connection name, so applying it changes only
                    ' this connection's stored path.
                    ls_error.AvailableSolutions.Add(New InvalidPathSolutionItem(as_connName, AppObject))
                    ErrorList.Add(ls_error)

                Case 1
                    ' Fine, close the toolkit
                    ex_toolkit.CloseToolkit()

                Case Else
                    ' If -2, wrong version error.  Ask to download from Iris
                    ls_error = New ValidationErrorItem("Unable to connect to Exchequer toolkit", "The toolkit returned a code of '" + CStr(re) + "' when connecting to '" + as_connName + "' (" + as_path + ") is not valid.")
                    ' The action is ContactSupport, which does nothing, so this solution only
                    ' gives the user instructions.
                    solutionItem = New SolutionItem(AppObject, "Contact WeldaVan support", "Please contact your WeldaVan support team to assist.  It will most likely get raised to Iris to resolve an issue with your Exchequer installation.", AddressOf ContactSupport)
                    ls_error.AvailableSolutions.Add(solutionItem)
                    ErrorList.Add(ls_error)

            End Select

            ex_toolkit = Nothing

        Next as_connName

    End Sub

    Private Sub ContactSupport()
        ' Nothing to do here, but allows us to know whether to remove the error at the end
        Return
    End Sub

End Class

''' <summary>
''' Solution that replaces one connection's stored data path with a folder the user picks.
''' </summary>
Public Class InvalidPathSolutionItem : Inherits SolutionItem

    Private _connectionName As String

    Public Sub New(ByVal as_connName As String, ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        _connectionName = as_connName
        Title = "Select a valid Exchequer path"
        ShortDescription = "Browse to and select a valid Exchequer data path"
        SolutionAction = AddressOf SelectExchPath
    End Sub

    Property ConnectionName As String
        Get
            Return _connectionName
        End Get
        Set(ByVal value As String)
            _connectionName = value
        End Set
    End Property

    ''' <summary>
    ''' Shows a folder browser rooted at the desktop, tries the toolkit against the chosen folder,
    ''' then saves that folder as the connection's parameters. Cancelling, or a connection with no
    ''' row, raises SolutionFailedException. A toolkit failure only shows a message box; the path is
    ''' still saved afterwards.
    ''' </summary>
    Private Sub SelectExchPath()
        Dim myDialog As New FolderBrowserDialog()
        Dim ex_toolkit As New Toolkit
        myDialog.RootFolder = Environment.SpecialFolder.Desktop
        myDialog.ShowNewFolderButton = True
        myDialog.Description = "Select folder for Automation Logs"
        If myDialog.ShowDialog() = DialogResult.OK Then
            Dim as_path As String = myDialog.SelectedPath
            Dim re As Long = ExchequerImportItem.SetupToolkit(ex_toolkit, as_path, AppObject)
            If re <> 1 Then
                ex_toolkit = Nothing
                MessageBox.Show("The Exchequer Toolkit failed to load with the selected path. The error code is " + CStr(re), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ex_toolkit.CloseToolkit()
                ex_toolkit = Nothing
            End If

            Using installation As New Installation(AppObject)
                Using as_dbconnections As New DataStore("d_admin_connections_parameters", installation.GetCrmLibraryList, AppObject)
                    ' Single quotes in the name are doubled before the name goes into the criteria
                    ' text, e.g. a'b becomes a''b.
                    as_dbconnections.AddSelectCriteria("system_dbconnections.connection_name = '" + Replace(ConnectionName, "'", "''") + "'")
                    as_dbconnections.Retrieve()

                    If as_dbconnections.RowCount < 1 Then
                        Throw New SolutionFailedException("The connection '" + ConnectionName + "' doesn't exist in the system_dbconnections table.")
                    End If

                    ' Row 1 is the first retrieved row for the connection, and only its parameters
                    ' value is changed before saving.
                    as_dbconnections.SetItem(1, "parameters", myDialog.SelectedPath)
                    as_dbconnections.Save()
                End Using
            End Using

        Else
            Throw New SolutionFailedException("User did not select a folder.")
        End If

    End Sub

End Class
