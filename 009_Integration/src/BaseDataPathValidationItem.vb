' Checks that the machine-wide BaseDataPath registry value names an existing folder and, if it
' doesn't, reports one validation error offering two fixes. Both fixes end in SetBaseDataPath.
' That method blocks and closes the app's connections, copies the current user's profile folder
' under a progress dialog, and then records the new path. The copy routine gets its source and
' target through two fields, because the progress form's action is handed only a Nothing argument.
Imports Microsoft.Win32
Imports WeldaVan.Integration.Validation
Imports WeldaVan
Imports WeldaVan.Integration
Imports System.IO

Public Class BaseDataPathValidationItem

    Inherits WeldaVan.Integration.Validation.ValidationItem

    ''' <summary>
    ''' Source folder for MoveProfiles; it only holds a meaningful value after SetBaseDataPath has
    ''' set it.
    ''' </summary>
    Private is_tempProfilesFolder As String
    ''' <summary>
    ''' Destination for MoveProfiles: the chosen path plus "\WeldaVan", so "D:\Data" gives
    ''' "D:\Data\WeldaVan".
    ''' </summary>
    Private is_tempNewFolder As String

    Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Sub Start()

        Dim ao_regKey As RegistryKey

        'Retrieve the base data path from the registry.
        Dim ao_softwareKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", False)
        ' Both keys are opened read-only; closing the Software key doesn't close this subkey's own
        ' handle, which stays open until it is closed below.
        ao_regKey = ao_softwareKey.OpenSubKey("WeldaVan", False)
        ao_softwareKey.Close()

        Dim as_basedatapath As String = ""
        Dim ao_valObj As Object

        ' A missing WeldaVan key and a missing BaseDataPath value both leave the path empty, and
        ' an empty path is reported as "not configured".
        If Not ao_regKey Is Nothing Then

            ao_valObj = ao_regKey.GetValue("BaseDataPath")

            If Not ao_valObj Is Nothing Then
                ' ToString accepts whatever value kind is stored under the name.
                as_basedatapath = ao_valObj.ToString
            End If

            ao_regKey.Close()

        End If

        Dim ao_errorItem As ValidationErrorItem = Nothing

        ' Trim makes a path of only spaces count as not configured, so such a path never reaches
        ' Directory.Exists.
        If Trim(as_basedatapath) = "" Then

            Dim as_description As String = "WeldaVan settings are stored against the local user however the Automation Service will not have access to this folder."

            ao_errorItem = New ValidationErrorItem("Service unable to access CRM settings", as_description)

            Dim ao_solutionItem As SolutionItem = New SolutionItem(AppObject, _
                                                            "Move settings to the default server location", _
                                                            "This will change the settings path to the default (e.g. C:\WeldaVan\User Settings).", _
                                                            AddressOf MoveBaseDataPathDefault)
            ' The default-location fix gets priority 1 here but 2 in the missing-folder case
            ' below; the folder-picker fix never gets a priority.
            ao_solutionItem.AutoApplyPriority = 1
            ao_errorItem.AvailableSolutions.Add(ao_solutionItem)

            ao_solutionItem = New SolutionItem(AppObject, _
                                                    "Move settings to an different folder", _
                                                    "Select the path where the WeldaVan CRM settings will be stored.", _
                                                    AddressOf MoveBaseDataPath)

            ao_errorItem.AvailableSolutions.Add(ao_solutionItem)

        Else

            ' Directory.Exists also returns False for a folder the process can't access, so that
            ' case gets the same "doesn't exist" error.
            If Not Directory.Exists(as_basedatapath) Then

                Dim as_description As String = "The specified settings folder doesn't exist."

                ao_errorItem = New ValidationErrorItem("Invalid base data path", as_description)

                Dim ao_solutionItem As SolutionItem = New SolutionItem(AppObject, _
                                                                "Move settings to the default server location", _
                                                                "This will change the settings path to the default (e.g. C:\WeldaVan\User Settings).", _
                                                                AddressOf MoveBaseDataPathDefault)
                ao_solutionItem.AutoApplyPriority = 2
                ao_errorItem.AvailableSolutions.Add(ao_solutionItem)

                ao_solutionItem = New SolutionItem(AppObject, _
                                                        "Move settings to an different folder", _
                                                        "Select the path where the WeldaVan CRM settings will be stored.", _
                                                        AddressOf MoveBaseDataPath)

                ao_errorItem.AvailableSolutions.Add(ao_solutionItem)

            End If

        End If

        ' Each branch builds at most one error item, so a run adds either nothing or exactly one
        ' entry.
        If Not ao_errorItem Is Nothing Then
            ErrorList.Add(ao_errorItem)
        End If

    End Sub

    Private Sub MoveBaseDataPathDefault()

        ' If ServerInstallationDrive is "C:", this gives "C:\WeldaVan\User Settings". The drive
        ' value is joined with no separator of its own.
        SetBaseDataPath(AutomationSettings.ServerInstallationDrive & "\WeldaVan\User Settings")

    End Sub

    Private Sub MoveBaseDataPath()

        Dim ao_dialog As FolderBrowserDialog = New FolderBrowserDialog

        ao_dialog.RootFolder = Environment.SpecialFolder.Desktop
        ao_dialog.ShowNewFolderButton = True

        ' Any result but OK, such as Cancel, throws SolutionFailedException before SetBaseDataPath
        ' is reached, so the registry and profiles are left as they were.
        If ao_dialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            SetBaseDataPath(ao_dialog.SelectedPath)

        Else
            Throw New SolutionFailedException("User cancelled folder selection.")
        End If

    End Sub

    Private Sub SetBaseDataPath(ByVal as_path As String)

        Dim as_oldFolder As String

        ' The profiles are copied from the current user's LocalApplicationData\WeldaVan folder.
        as_oldFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        as_oldFolder &= "\WeldaVan"

        Try
            ' New connections are blocked before the open ones are closed, so nothing reconnects
            ' while profile files are copied; Finally lifts the block on every outcome.
            AppObject.GetConnectionFactory.DisableNewConnections()
            AppObject.GetConnectionFactory.CloseAllConnections()

            is_tempProfilesFolder = as_oldFolder
            is_tempNewFolder = as_path & "\WeldaVan"

            ' The registry value is written only after MoveItems has returned.
            MoveItems(AddressOf MoveProfiles)

            ' The registry holds the chosen folder, while the profiles go into its WeldaVan
            ' subfolder. ExpandString lets %VAR% references in the path be expanded when Start
            ' reads it back.
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", _
                    as_path, RegistryValueKind.ExpandString)

        Catch ao_ex As Exception
            ' Any failure, including one from the registry write, is reported first and then
            ' rethrown as SolutionFailedException carrying the original message.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ao_ex)
            Throw New SolutionFailedException(ao_ex.Message)
        Finally
            AppObject.GetConnectionFactory.EnableNewConnections()
        End Try

    End Sub

    Private Sub MoveProfiles(ByVal args As Object)
        ' CopyDirectory creates the target if needed and, with overwrite True, replaces files of
        ' the same name; the source folder stays in place.
        FileIO.FileSystem.CopyDirectory(is_tempProfilesFolder, is_tempNewFolder, True)
    End Sub

    Private Sub MoveItems(ByVal ao_sub As Action(Of Object))
        Dim ao_form As WeldaVan.UI.Forms.ProgressForm = New WeldaVan.UI.Forms.ProgressForm

        ao_form.SetAction(ao_sub, "Moving CRM Profiles...", Nothing)
        ' ShowDialog is modal, so MoveItems returns only after the progress form has closed.
        ao_form.ShowDialog()
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CRM Settings & Profiles"
        End Get
    End Property

End Class
