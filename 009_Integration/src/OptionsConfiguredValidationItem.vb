' Checks three automation settings for blank values and, for each blank one, records an error that
' offers actions able to fill it in. Start only appends to the base ErrorList. The fixes run later
' as Action delegates wrapped in SolutionItem, and each either writes a setting or throws
' SolutionFailedException when the user dismisses its dialog. The log-location error offers two
' fixes, a default path with an auto-apply priority set and a folder picker, and both write
' through SetLogFileLocation.
Imports WeldaVan.Integration.Validation
Imports System.Windows.Forms

Public Class OptionsConfiguredValidationItem
    Inherits WeldaVan.Integration.Validation.ValidationItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Sub Start()

        ' The checks run independently and in order, so one run adds zero to three errors. The
        ' same locals can be reused because each item is added to ErrorList before they are
        ' reassigned. Trim treats a Nothing setting as empty, so unset and whitespace-only values
        ' both fail.
        Dim error_item As ValidationErrorItem = Nothing
        Dim solution_item As SolutionItem
        Dim errorMessage As String

        'Check is utility is specified 
        If Trim(AutomationSettings.InstallUtilLocation) = "" Then

            errorMessage = "The utility for configuring windows services cannot be found."
            error_item = New ValidationErrorItem("Windows Service Installer not found", errorMessage)

            solution_item = New SolutionItem(AppObject, "Manually locate InstallUtil", "Browse to and select the InstallUtil application.", New Action(AddressOf SelectInstallUtil))
            error_item.AvailableSolutions.Add(solution_item)

            MyBase.ErrorList.Add(error_item)
        End If

        'Check that log file location has been set to non-default
        If Trim(AutomationSettings.LogFileLocation) = "" Then

            errorMessage = "No folder has been specified for the Automation Manager and Services to output logs to."
            error_item = New ValidationErrorItem("Log files are not configured", errorMessage)

            solution_item = New SolutionItem(AppObject, "Use default server log location", "This will configure the logs files to be created in the default location (e.g. C:\WeldaVan\Automation\Logs).", New Action(AddressOf UseDefaultLogLocation))
            ' This is the only solution given a priority here; the others keep whatever
            ' SolutionItem assigns by default.
            solution_item.AutoApplyPriority = 1 'High improority as they are selecting default is likely correct by default
            error_item.AvailableSolutions.Add(solution_item)

            solution_item = New SolutionItem(AppObject, "Select log file location", "Select where to output logs to.", New Action(AddressOf SelectLogFileLocation))
            error_item.AvailableSolutions.Add(solution_item)

            MyBase.ErrorList.Add(error_item)
        End If

        'Check that the Automation Service Application
        If Trim(AutomationSettings.ServiceLocation) = "" Then

            errorMessage = "The Automation Manager has been unable to locate the Automation Service application."
            error_item = New ValidationErrorItem("The Automation Service cannot be found", errorMessage)

            solution_item = New SolutionItem(AppObject, "Manually locate the Automation Service", "Browse to and select the Automation Service application.", New Action(AddressOf SelectAutomationService))
            error_item.AvailableSolutions.Add(solution_item)

            MyBase.ErrorList.Add(error_item)
        End If

    End Sub

    Private Sub SelectInstallUtil()
        Dim ofd As New OpenFileDialog
        ofd.Filter = "Install Util|*.exe"
        ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
        ofd.Multiselect = False
        ofd.Title = "Select Windows Service Installer"

        ' Cancelling throws, so the solution is reported as failed rather than leaving the setting
        ' blank without notice.
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then

            AutomationSettings.InstallUtilLocation = ofd.FileName

        Else
            Throw New SolutionFailedException("User cancelled the windows service installer selection window.")

        End If
    End Sub

    Private Sub UseDefaultLogLocation()

        ' The drive value is joined without a separator. For example, "D:" gives
        ' "D:\WeldaVan\Automation\Logs", so a value ending in a backslash would double it.
        SetLogFileLocation(AutomationSettings.ServerInstallationDrive & "\WeldaVan\Automation\Logs")

    End Sub

    ''' <summary>
    ''' Single write point for the log folder, shared by both log-location solutions.
    ''' </summary>
    Private Sub SetLogFileLocation(ByVal as_path As String)
        AutomationSettings.LogFileLocation = as_path
    End Sub

    Private Sub SelectLogFileLocation()
        Dim ofd As New FolderBrowserDialog

        ofd.RootFolder = Environment.SpecialFolder.Desktop
        ofd.ShowNewFolderButton = True
        ofd.Description = "Select folder for Automation Logs"

        ' Only an OK result stores the path; any other result throws, as the file selectors do.
        If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            SetLogFileLocation(ofd.SelectedPath)

        Else
            Throw New SolutionFailedException("User did not select a folder.")

        End If
    End Sub

    Private Sub SelectAutomationService()
        Dim ofd As New OpenFileDialog

        ' The filter accepts only a file named zalbeza.exe.
        ofd.Filter = "Integration Service|zalbeza.exe"
        ' Browsing starts in the folder of the running application's executable.
        ofd.InitialDirectory = My.Application.Info.DirectoryPath
        ofd.Multiselect = False
        ofd.Title = "Select Automation Service"

        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Stores the full path of the chosen file, not just its folder.
            AutomationSettings.ServiceLocation = ofd.FileName

        Else
            Throw New SolutionFailedException("User cancelled the automation service selection window.")

        End If
    End Sub

    ''' <summary>
    ''' Fixed display name for this group of checks.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Options & Settings"
        End Get
    End Property

End Class
