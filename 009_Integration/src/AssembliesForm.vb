' Lets the user pick a .NET library, either from a list built from the 32-bit GAC folder or as a
' browsed DLL, and registers each schedule and integration extension class in it in the system
' extension table. When the form is shown, the grid is filled from folder names. Clicking a row
' turns its cells into an assembly display name in the text box, while Browse puts a file path
' there. OK runs the registration inside a progress dialog and then has the main form reload its
' extensions and validation wizard. Registration loads the assembly, creates its extension types,
' writes one table row per extension, and for a file-based library copies its folder into the
' extensions folder.
Imports System.IO
Imports WeldaVan
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Integration
Imports WeldaVan.UI
Imports WeldaVan.UI.Forms

Public Class AssembliesForm

#Region "Member Variables"

    ''' <summary>
    ''' Only this 32-bit .NET 4 GAC folder is enumerated, so assemblies held in other GAC folders
    ''' never appear in the grid.
    ''' </summary>
    Const ls_gac32 As String = "C:\Windows\Microsoft.NET\Assembly\GAC_32"

#End Region

#Region "Events"

    ''' <summary>
    ''' Builds one grid row per version subfolder of each GAC assembly folder, reading every value
    ''' from folder names rather than by loading the assemblies.
    ''' </summary>
    Private Sub AssembliesForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Try
            Dim ls_packageName As String
            Dim ls_version As String
            Dim ls_version2 As String
            Dim ls_publicKeyToken As String
            Dim la_splitName() As String


            ' A machine without this folder (Mono keeps its GAC elsewhere) lists nothing; a
            ' library is then chosen with Browse.
            For Each assembly As String In If(Directory.Exists(ls_gac32), Directory.GetDirectories(ls_gac32), New String() {})
                'Get package name
                la_splitName = assembly.Split("\"c)
                ' The last path segment is the assembly folder's name, which is taken as the
                ' assembly name.
                ls_packageName = la_splitName(la_splitName.Count - 1)

                ' An assembly folder can hold several version subfolders, and each one becomes its
                ' own row.
                For Each cultureOrVersion As String In Directory.GetDirectories(assembly)

                    'Get version
                    la_splitName = Split(cultureOrVersion, "\")
                    la_splitName = Split(la_splitName(la_splitName.Count - 1), "_")
                    ' A subfolder of this .NET 4 GAC begins with the runtime, e.g. "v4.0_1.0.0.0__token":
                    ' that part is dropped, so the three parts below fill the Version, Culture and
                    ' Public Key Token columns.
                    If la_splitName.Count = 4 Then la_splitName = la_splitName.Skip(1).ToArray()
                    ls_version = la_splitName(la_splitName.Count - 1)
                    If la_splitName.Count = 3 Then
                        ls_version2 = la_splitName(1)
                    Else
                        ls_version2 = ""
                    End If

                    'Get publicKeyToken
                    la_splitName = la_splitName(0).Split("\"c)
                    ls_publicKeyToken = la_splitName(la_splitName.Count - 1)

                    ' The values are added by position in the order name, first part, middle part,
                    ' last part, so the grid's column order decides which cell SelectRow reads as
                    ' Version and which as PublicKeyToken.
                    dgvMain.Rows.Add(ls_packageName, ls_publicKeyToken, ls_version2, ls_version)
                Next
            Next

            ' Rows are sorted by name because folder enumeration order is not guaranteed.
            dgvMain.Sort(dgvMain.Columns("AssemblyName"), System.ComponentModel.ListSortDirection.Ascending)
        Catch ex As Exception
            ' Any failure while reading the GAC is reported and the form closes instead of showing
            ' a partial list.
            ErrorHandler.ExceptionManager.HandleError(ex)
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' RegisterExtensions catches its own errors, so the main form reloads its extensions and this
    ''' form closes even when registration failed.
    ''' </summary>
    Private Sub cbOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOK.Click

        Try
            ' Trim catches a box that holds only spaces as well as an empty one.
            If Trim(txtAssembly.Text) = "" Then
                MessageBox.Show("Please select an assembly first.", "No assembly selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim lo_progressForm As New ProgressForm
            ' The work runs through the progress dialog, which is why RegisterExtensions takes an
            ' unused Object argument.
            lo_progressForm.SetAction(AddressOf RegisterExtensions, "Registering Extensions...", Nothing)
            lo_progressForm.ShowDialog(Me)

            GlobalSettings.MainForm.LoadExtensions()
            GlobalSettings.MainForm.LoadValidationWizard()

            Me.Close()
            Return
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads everything from txtAssembly and writes results only to the database, the main form and
    ''' the extensions folder.
    ''' </summary>
    Private Sub RegisterExtensions(ByVal args As Object)

        'Scan extensions folder.  For each extension file found, retrieve scheduleExtensions object and/or standard exension object from
        'it and if found, update any found extension in the system extension registry table for each found schedule extension.

        Dim ls_assemblyPath As String
        Dim ls_location As String
        Dim ls_developerName As String = ""
        Dim lo_assembly As System.Reflection.Assembly
        Dim li_rtn As Long
        Dim lo_scheduleExtensions As New List(Of ScheduleExtension)
        Dim lo_extensions As New List(Of IntegrationExtension)
        Dim ls_extensionsFolder As String
        Dim ls_extensionId As String
        Dim lo_systemExtension As DataStore
        Dim ll_rowNumber As Long
        Dim lb_needDefaults As Boolean
        Dim ls_initobject As String

        Try
            ls_extensionsFolder = WeldaVan.Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation
            If System.IO.Directory.Exists(ls_extensionsFolder) = False Then
                'Before the product has been registered the extensions folder may not have been created yet so create it if necessary.
                System.IO.Directory.CreateDirectory(ls_extensionsFolder)
            End If

            ' This is checked again because CreateDirectory can leave the folder missing, for
            ' example when the location is not valid for the file system.
            If System.IO.Directory.Exists(ls_extensionsFolder) = False Then
                MessageBox.Show("The following extensions folder does not exist:" + vbCrLf + ls_extensionsFolder, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' The text is either a file path from Browse or a display name built by SelectRow.
            ls_assemblyPath = Me.txtAssembly.Text

            ' A browsed file has a rooted path (a drive letter on Windows) and is loaded from
            ' disk. A name built by SelectRow is resolved through the GAC.
            If ls_assemblyPath.Contains(":\") = True OrElse Path.IsPathRooted(ls_assemblyPath) Then
                'Full path
                ls_location = "FILE"
                lo_assembly = System.Reflection.Assembly.LoadFrom(ls_assemblyPath)
            Else
                'GAC
                ls_location = "GAC"
                lo_assembly = System.Reflection.Assembly.Load(ls_assemblyPath)
            End If

            ' GetTypes covers every type in the assembly, not only public ones.
            Dim lo_types As Type() = lo_assembly.GetTypes()

            For Each lo_type As Type In lo_types

                ' IsSubclassOf is false for the base class itself, so only derived types are
                ' created. ScheduleExtension is tested first, so a type matching both bases is
                ' treated as a schedule extension.
                If lo_type.IsSubclassOf(GetType(ScheduleExtension)) = True Then
                    ' Each extension type must have a constructor that takes the shared App
                    ' instance.
                    Dim lo_item As ScheduleExtension = CType(Activator.CreateInstance(lo_type, App.SharedInstance), ScheduleExtension)
                    lo_scheduleExtensions.Add(lo_item)
                ElseIf lo_type.IsSubclassOf(GetType(IntegrationExtension)) = True Then
                    Dim lo_item As IntegrationExtension = CType(Activator.CreateInstance(lo_type, App.SharedInstance), IntegrationExtension)
                    lo_extensions.Add(lo_item)
                End If

            Next

            For Each lo_scheduleExtension As ScheduleExtension In lo_scheduleExtensions
                ' The extension id together with the application name identifies the table row, so
                ' registering the same library again updates its row instead of adding a new one.
                ls_extensionId = lo_scheduleExtension.GetAssemblyName()

                If ls_extensionId = "" Then
                    'Must be an unpackaged solution.

                    ls_extensionId = lo_assembly.GetName.Name
                End If

                ' A fresh DataStore for each extension keeps the select criteria from building up
                ' across iterations.
                lo_systemExtension = New DataStore("d_admin_system_extension", App.SharedInstance)
                lo_systemExtension.AddSelectCriteria("applicationname", "Integration:ScheduleExtension", CriteriaMatchType.Equal)
                lo_systemExtension.AddSelectCriteria("extensionid", ls_extensionId, CriteriaMatchType.Equal)
                ll_rowNumber = lo_systemExtension.Retrieve()

                ' With no existing row, one is inserted, so SetItem on row 1 below targets either
                ' the new row or the first retrieved row.
                If ll_rowNumber < 1 Then
                    lo_systemExtension.InsertRow()
                    lb_needDefaults = True
                End If

                ls_developerName = lo_scheduleExtension.GetDeveloperName()

                ' Only the first word is kept, e.g. "Example Tools" becomes "Example", and it also
                ' names the folder the library is copied into.
                If ls_developerName.Contains(" ") = True Then
                    ls_developerName = Split(ls_developerName, " ")(0)
                End If

                ' For an assembly "MyExt" with class "Scheduler" from "Example", this gives
                ' "Example\MyExt\MyExt.Scheduler", which matches the folder path the library is
                ' copied to below. The type name carries no namespace.
                If ls_location = "FILE" Then
                    ls_initobject = ls_developerName & "\" & lo_assembly.GetName.Name & "\" & lo_assembly.GetName.Name + "." & lo_scheduleExtension.GetType.Name
                ElseIf ls_location = "GAC" Then
                    ' For a GAC library, the stored value is the full display name with the class
                    ' appended after ", Class=".
                    ls_initobject = ls_assemblyPath & ", Class=" & lo_scheduleExtension.GetType.Name
                Else
                    MsgBox("Unknown Type")
                    Return
                End If

                lo_systemExtension.SetItem(1, "applicationname", "Integration:ScheduleExtension")
                lo_systemExtension.SetItem(1, "extensionid", ls_extensionId)
                lo_systemExtension.SetItem(1, "initobject", ls_initobject)
                lo_systemExtension.SetItem(1, "dictionary", "default")
                lo_systemExtension.SetItem(1, "description", lo_scheduleExtension.GetFriendlyName())
                lo_systemExtension.SetItem(1, "sequence", "0")
                lo_systemExtension.SetItem(1, "obsolete", "0")

                ' Default schedules are requested only after the row is saved.
                li_rtn = lo_systemExtension.Save()

                ' The flag is set when a new row was inserted for an extension.
                If lb_needDefaults = True Then
                    lo_scheduleExtension.GetDefaultSchedules()
                End If
            Next

            ' Integration extensions are registered the same way under their own application name,
            ' but no default schedules are created for them.
            For Each lo_integrationextension As IntegrationExtension In lo_extensions
                ls_extensionId = lo_integrationextension.GetAssemblyName()

                If ls_extensionId = "" Then
                    'Must be an unpackaged solution.

                    ls_extensionId = lo_assembly.GetName.Name
                End If

                lo_systemExtension = New DataStore("d_admin_system_extension", App.SharedInstance)
                lo_systemExtension.AddSelectCriteria("applicationname", "Integration:IntegrationExtension", CriteriaMatchType.Equal)
                lo_systemExtension.AddSelectCriteria("extensionid", ls_extensionId, CriteriaMatchType.Equal)
                ll_rowNumber = lo_systemExtension.Retrieve()

                If ll_rowNumber < 1 Then
                    lo_systemExtension.InsertRow()
                End If

                ls_developerName = lo_integrationextension.GetDeveloperName()

                If ls_developerName.Contains(" ") = True Then
                    ls_developerName = Split(ls_developerName, " ")(0)
                End If

                If ls_location = "FILE" Then
                    ls_initobject = ls_developerName & "\" & lo_assembly.GetName.Name & "\" & lo_assembly.GetName.Name + "." & lo_integrationextension.GetType.Name

                ElseIf ls_location = "GAC" Then
                    ls_initobject = ls_assemblyPath & ", Class=" & lo_integrationextension.GetType.Name
                Else
                    MsgBox("Unknown Type")
                    Return
                End If

                lo_systemExtension.SetItem(1, "applicationname", "Integration:IntegrationExtension")
                lo_systemExtension.SetItem(1, "extensionid", ls_extensionId)
                lo_systemExtension.SetItem(1, "initobject", ls_initobject)
                lo_systemExtension.SetItem(1, "dictionary", "default")
                lo_systemExtension.SetItem(1, "description", lo_integrationextension.FriendlyName())
                lo_systemExtension.SetItem(1, "sequence", "0")
                lo_systemExtension.SetItem(1, "obsolete", "0")

                li_rtn = lo_systemExtension.Save()
            Next

            'We want to unload any extensions and reload.
            GlobalSettings.MainForm.UnloadExtension()

            If ls_location = "FILE" Then
                ' ls_developerName holds the value from the last extension processed, and "> """
                ' is true for any non-empty name.
                If lo_extensions.Count > 0 Or (lo_scheduleExtensions.Count > 0 And ls_developerName > "") Then
                    ' Copy to extensions folder.

                    Dim lo_file As New FileInfo(ls_assemblyPath)

                    ' The target folder is extensions folder\developer\assembly, the same path
                    ' that the FILE initobject starts with.
                    Dim ls_newDir As String = Path.Combine(WeldaVan.Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation, ls_developerName, lo_assembly.GetName.Name)
                    Dim lo_dir As New FileInfo(ls_assemblyPath)

                    If System.IO.Directory.Exists(ls_newDir) = False Then
                        'Before the product has been registered the extensions folder may not have been created yet so create it if necessary.
                        System.IO.Directory.CreateDirectory(ls_newDir)
                    End If

                    ' Copying is skipped when the library is already in its target folder, since
                    ' there it would copy files onto themselves.
                    If lo_dir.Directory.FullName <> ls_newDir Then
                        Dim di As New System.IO.DirectoryInfo(lo_dir.Directory.FullName)
                        ' Every file beside the DLL is copied and overwritten, so its dependencies
                        ' come along. Subfolders are not copied.
                        For Each dfile As System.IO.FileInfo In di.GetFiles
                            dfile.CopyTo(Path.Combine(ls_newDir, dfile.Name), True)
                        Next
                    End If

                End If
            End If

        Catch ex As Exception
            ' The error is reported here, and control returns to the progress dialog rather than
            ' reaching the OK handler.
            ErrorHandler.ExceptionManager.HandleError(ex)
            Return
        End Try

    End Sub

    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        Me.Close()
    End Sub

    Private Sub dgvMain_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMain.CellClick

        Try
            ' A header click passes row index -1, and the error that follows is passed to the
            ' handler.
            Me.SelectRow(e.RowIndex)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
            Return
        End Try

    End Sub

    Private Sub cbBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBrowse.Click
        Try

            Dim lo_fileDlg As New OpenFileDialog()

            ' Browsing yields a rooted file path, so RegisterExtensions takes the FILE branch and
            ' loads the library from disk.
            lo_fileDlg.Filter = "Integration Libraries (*.DLL)|*.DLL"
            If lo_fileDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtAssembly.Text = lo_fileDlg.FileName
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region

#Region "Methods"


    Private Sub SelectRow(ByVal ai_rowNumber As Integer)

        Dim ls_assemblyName As String

        ls_assemblyName = dgvMain.Rows(ai_rowNumber).Cells("AssemblyName").Value.ToString
        ls_assemblyName &= (", Version=" & dgvMain.Rows(ai_rowNumber).Cells("Version").Value.ToString)
        ' The culture is always written as neutral, whatever the grid's Culture cell holds.
        ls_assemblyName &= (", Culture=neutral")
        ls_assemblyName &= (", PublicKeyToken=" & dgvMain.Rows(ai_rowNumber).Cells("PublicKeyToken").Value.ToString)

        txtAssembly.Text = ls_assemblyName
    End Sub


#End Region


End Class
