' Lets a user choose which log section codes are enabled in FileLogger.SystemEnabledLogSections,
' shown as checkable rows in lvMain with code, description and what each relates to. Loading lists
' the built-in sections, then each integration extension's sections, then any enabled code not yet
' shown, ticking those already enabled. Add inserts further custom codes. Save writes the codes of
' the ticked rows back and closes the form.
Imports WeldaVan.Integration

Public Class SystemDefinedLogSectionsForm

    'App object
    Private _appObject As WeldaVan.App = New WeldaVan.App(True)

    ''' <summary>
    ''' Holds the code of every row added, ticked or not; LoadLogSections checks it so an enabled
    ''' code already listed isn't added again as custom.
    ''' </summary>
    Private io_selectedLogSections As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Copy of the enabled codes, filled on the first read of LogSections.
    ''' </summary>
    Private io_logSections As IEnumerable(Of String)

    Private Sub AddItemToGroup(ByVal as_code As String, ByVal as_description As String, ByVal as_relatesTo As String, ByVal ab_checked As Boolean)
        AddItemToGroup(New LogSection(as_code, as_description), as_relatesTo, ab_checked)
    End Sub

    Private Sub AddItemToGroup(ByVal as_code As String, ByVal as_description As String, ByVal as_relatesTo As String)
        ' The row is ticked only when the code exactly matches one of the currently enabled
        ' sections; the match is case-sensitive.
        AddItemToGroup(New LogSection(as_code, as_description), as_relatesTo, LogSections.Contains(as_code))
    End Sub

    Private Sub AddItemToGroup(ByVal ao_logSection As LogSection, ByVal as_relatesTo As String, ByVal ab_checked As Boolean)
        Dim ao_item As ListViewItem = New ListViewItem(ao_logSection.SectionCode)

        ' The code goes in the first column and the description and relates-to text in the next
        ' two; Save reads the code back from the item's Text.
        lvMain.Items.Add(ao_item)
        ao_item.SubItems.Add(ao_logSection.Description)
        ao_item.SubItems.Add(as_relatesTo)
        ao_item.Checked = ab_checked
        SelectedLogSections.Add(ao_logSection.SectionCode)
    End Sub

    Private Sub SystemDefinedLogSectionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadLogSections()
        Catch ao_ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ao_ex)
        End Try
    End Sub

    'Load core log sections
    Private Sub LoadLogSections()
        lvMain.Items.Clear()

        'RELATES TO GLOBAL
        'Schedule item
        AddItemToGroup("scheduleitem", "Automation Schedules", "Global")

        'RELATES TO AUTOMATION SERVICE
        'Automation Service
        AddItemToGroup("zalbeza", "Automation Service initialisation", "Automation Service")
        AddItemToGroup("robustnessservice", "Monitoring Service", "Automation Service")

        'Integration plugin extensions
        Dim PluginExtension As IntegrationExtension
        ' DirectCast throws if an extension isn't an IntegrationExtension; the Load handler then
        ' reports the error and the rows added so far remain.
        For Each ao_ext As KeyValuePair(Of String, WeldaVan.Extensibility.BaseExtension) In GlobalSettings.IntegrationExtensionFactory.Extensions
            PluginExtension = DirectCast(ao_ext.Value, IntegrationExtension)

            'Add each related log section.
            For Each ao_logSection As LogSection In PluginExtension.GetLogSections
                AddItemToGroup(ao_logSection.SectionCode, ao_logSection.Description, _
                               PluginExtension.GetPluginName)
            Next
        Next

        ' Example: with enabled codes "scheduleitem" and "mycode", the first already has a row, so
        ' only "mycode" is added, ticked, as "Custom section 'mycode'"; blank codes are skipped.
        For Each as_item As String In LogSections
            If Not SelectedLogSections.Contains(as_item) Then

                If Trim(as_item) <> "" Then
                    'Custom log section
                    AddItemToGroup(as_item, "Custom section '" & as_item & "'", "Custom", True)
                End If

            End If
        Next
    End Sub

    Private Property SelectedLogSections As List(Of String)
        Get
            Return io_selectedLogSections
        End Get
        Set(value As List(Of String))
            io_selectedLogSections = value
        End Set
    End Property

    Public ReadOnly Property LogSections As IEnumerable(Of String)
        Get
            ' Read once per form instance; later calls return the same collection even after Save
            ' writes new codes.
            If io_logSections Is Nothing Then
                io_logSections = WeldaVan.Configuration.FileLogger.SystemEnabledLogSections
            End If

            Return io_logSections
        End Get
    End Property

    Private Sub cbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAdd.Click
        ' InputBox returns an empty string on Cancel, which the blank check below ignores; codes
        ' are stored lowercased.
        Dim as_input As String = InputBox("Please enter the section code.", "Add new section code").ToLower

        If as_input.Trim <> "" Then
            AddItemToGroup(as_input, "Custom section '" & as_input & "'", "Custom", True)
        End If
    End Sub

    Private Sub cbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSave.Click
        Try
            Dim ao_list As List(Of String) = New List(Of String)

            ' Only ticked rows are saved, so unticking a row, custom or not, drops its code from
            ' the enabled list.
            For Each ao_item As ListViewItem In lvMain.Items
                If ao_item.Checked Then
                    ao_list.Add(ao_item.Text)
                End If
            Next

            WeldaVan.Configuration.FileLogger.SystemEnabledLogSections = ao_list
            ' The form closes only after the setting is written; on failure it stays open and the
            ' error is reported.
            Me.Close()
        Catch ao_ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ao_ex)
        End Try
    End Sub

    Private Sub cbClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbClose.Click
        Try
            Me.Close()
        Catch ao_ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ao_ex)
        End Try
    End Sub


End Class
