' Builds the list of CRM plug-ins from the database, then validates, version-checks and starts
' each one through the host form's EventManager. GetPlugins yields one Plugin per database row and
' then two fixed entries. Initialise consumes that sequence, marks each Plugin's IsValid and
' CurrentVersion, and stores every yielded Plugin in the shared _Plugins for the Plugins property.
' Plug-ins that fail or are new and optional are gathered for PluginListDialog, and the user's
' choice there decides which extra plug-ins are started and whether the event manager is flagged
' as initialised.
Imports WeldaVan.UI.Config
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.CrmCore.Integration
Imports WeldaVan.CrmCore.UI

Namespace CrmCore.Application
    ''' <summary>
    ''' ComClass exposes PluginManager to COM clients under the three identifiers below, with its
    ''' public members forming the COM interface.
    ''' </summary>
    <ComClass(PluginManager.ClassId, PluginManager.InterfaceId, PluginManager.EventsId)> _
    Public Class PluginManager

#Region "COM GUIDs"
        ''' <summary>
        ''' These GUIDs identify the class, interface and events to COM, so changing any of them
        ''' changes the identity that registered COM clients look up.
        ''' </summary>
        Public Const ClassId As String = "604c855e-e295-4db4-a65d-0180f35b1b51"
        Public Const InterfaceId As String = "c4e0cc4f-c613-4151-bd40-e0aab8e236d2"
        Public Const EventsId As String = "2976e057-6a4e-4e82-92da-0973e1337017"
#End Region

        ''' <summary>
        ''' COM creation needs a public parameterless constructor, so this stays even though it adds
        ''' nothing to the base call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Holds Nothing until Initialise has run the licensed path; after that it has every Plugin
        ''' GetPlugins yielded, valid or not.
        ''' </summary>
        Friend Shared ReadOnly Property Plugins() As IEnumerable(Of Plugin)
            Get
                Return _Plugins
            End Get
        End Property

        ''' <summary>
        ''' GetPlugins fills the descriptive fields, and Initialise later rewrites IsValid and
        ''' CurrentVersion as each check passes or fails.
        ''' </summary>
        <Serializable()> _
        Public Class Plugin
            Public Enum InitialisationType
                COM = 0
                NET = 1
            End Enum

            Public Property PluginId As String
            Public Property DeveloperId As String
            Public Property Name As String
            Public Property Description As String
            ''' <summary>
            ''' Version the plug-in must report; GetPlugins copies LatestVersion in when the
            ''' database gives an empty value.
            ''' </summary>
            Public Property TargetVersion As String
            ''' <summary>
            ''' Set by Initialise to the trimmed version the plug-in reported, or "-1" when it
            ''' failed before the version check.
            ''' </summary>
            Public Property CurrentVersion As String
            Public Property IsRequired As Boolean
            Public Property RequiredType As LoadPluginType
            ''' <summary>
            ''' True when the current user has no row in system_crmpluginchoice for this plug-in, so
            ''' the user has not yet chosen whether to install it.
            ''' </summary>
            Public Property IsNew As Boolean
            Public Property InitialisationObject As String
            Public Property InitilisationType As InitialisationType
            Public Property InstallerArgs As String
            ''' <summary>
            ''' Starts True in GetPlugins; Initialise only ever sets it to False.
            ''' </summary>
            Public Property IsValid As Boolean
            ''' <summary>
            ''' Read from the user's choice row and defaulting to True when there is none; together
            ''' with IsRequired it decides whether Initialise touches the plug-in at all.
            ''' </summary>
            Public Property RunOptional As Boolean
            Public Property LatestVersion As String
        End Class

        ''' <summary>
        ''' Backing store for Plugins, replaced wholesale on each licensed call to Initialise.
        ''' </summary>
        Private Shared _Plugins As IEnumerable(Of Plugin)

        ''' <summary>
        ''' Each character of value is paired with the key character at the same index, and its code
        ''' has the key code subtracted, then is shifted by 80 until it lies in 42..122. For example
        ''' 'A' (65) with key 'a' (97) gives -32, below 42, so 80 is added once to reach 48, the
        ''' character '0'.
        ''' </summary>
        Private Shared Function Decrypt(value As String, key As String) As String
            Dim outString As String = ""
            dim asc as integer 
            Dim ascKey, i As Integer
            Dim ch, chKey As Char
            For i = 0 To value.Length - 1
                ch = value(i)
                chKey = key(i)
                asc = Convert.ToInt32(ch)
                ascKey = Convert.ToInt32(chKey)
                asc = asc - ascKey
                ' The window 42..122 spans 81 codes but each step is 80, so only one of the two
                ' loops can run for a given character.
                While asc < 42
                    asc = asc + 80
                End While
                While asc > 122
                    asc = asc - 80
                End While
                outString += Convert.ToChar(asc)
            Next
            Return outString
        End Function

        ''' <summary>
        ''' Decodes a stored plug-in id with Decrypt so it can be compared with the id held in the
        ''' database.
        ''' </summary>
        Friend Shared Function GetPluginId(privateId As String) As String
            Return Decrypt(privateId, "")
        End Function

        ''' <summary>
        ''' True if the id the plug-in reports equals the fixed literal, or if decoding it gives the
        ''' developer id from the database.
        ''' </summary>
        private Function IsValidDeveloperId(encryptedDevId As String, devId As String) As Boolean
            Return encryptedDevId = "adhe432yx3&hre^w" OrElse 
                Decrypt(encryptedDevId, "") = devId
        End Function

        ''' <summary>
        ''' Same check as IsValidDeveloperId for plug-in ids, with its own fixed literal and
        ''' decoding through GetPluginId.
        ''' </summary>
        private Function IsValidPluginId(encryptedPluginId As String, pluginId As String) As Boolean
            Return encryptedPluginId = "Ajsey37shs@s&fH" OrElse 
                GetPluginId(encryptedPluginId) = pluginId
        End Function

        ''' <summary>
        ''' DBNull becomes Nothing so CStr yields Nothing rather than failing; any other value
        ''' passes through unchanged.
        ''' </summary>
        Private Shared Function ConvertDbNull(val As Object) As Object
            If IsDBNull(val) Then
                Return Nothing
            End If
            Return val
        End Function

        ''' <summary>
        ''' Returns the dialog result the user chose, OK when no dialog was needed, or Cancel when
        ''' any exception escapes the per-plug-in handlers.
        ''' </summary>
        Public Function Initialise() As DialogResult
            Try
                Dim pluginMapping As New Dictionary(Of String, String)

                Dim pluginView As New List(Of Plugin)
                Dim PluginList As New List(Of Plugin)
                Dim events As EventManager = CrmHostForm.Instance.GetEventManager()
                ' Stays OK when the module is unlicensed or no dialog is shown, so the event
                ' manager is still marked initialised in those cases.
                Dim result As DialogResult = DialogResult.OK

                ' Without the xml_api licence no plug-ins are read and _Plugins is left as it was.
                If App.SharedInstance.GetPsSystem().IsModuleLicensed("xml_api") Then

                    For Each pluginItem As Plugin In GetPlugins()
                        pluginView.Add(pluginItem)
                        ' DoNotLoad plug-ins are recorded in pluginView but are neither registered
                        ' nor started.
                        If pluginItem.RequiredType <> LoadPluginType.DoNotLoad Then

                            ' Register interface supported
                            events.RegisterPlugin(pluginItem.InitialisationObject, Nothing, pluginItem.Description, Nothing, pluginItem.Name)

                            ' Only required plug-ins or ones the user has opted to run go through
                            ' the three stages below; each stage has its own handler, so a failure
                            ' marks the plug-in invalid without stopping the loop.
                            If pluginItem.RunOptional OrElse pluginItem.IsRequired Then

                                Try
                                    ' Stage one: the plug-in must be initialisable,
                                    ' InitialisePlugin must return exactly 1, and both its
                                    ' developer and plug-in ids must match the database values.
                                    If Not events.CanInitialisePlugin(pluginItem) Then
                                        pluginItem.IsValid = False
                                    Else
                                        Dim loadAttempt As Integer = events.InitialisePlugin(pluginItem)

                                        If loadAttempt <> 1 Then
                                            pluginItem.IsValid = False
                                        ElseIf Not IsValidDeveloperId(events.GetDeveloperId(pluginItem.InitialisationObject), pluginItem.DeveloperId) Then
                                            System.Windows.Forms.MessageBox.Show("The developer keys for " & pluginItem.InitialisationObject & " do Not match. This plug-in has Not been loaded.")
                                            pluginItem.IsValid = False
                                        ElseIf Not IsValidPluginId(events.GetPluginId(pluginItem.InitialisationObject), pluginItem.PluginId) Then
                                            System.Windows.Forms.MessageBox.Show("The plug-in keys for " & pluginItem.InitialisationObject & " do Not match. This plug-in has Not been loaded.")
                                            pluginItem.IsValid = False
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Usually this message implies that pre-defined functions were not overriden. This is usually the case when
                                    ' trying to load an NET plugin as a COM plugin. 
                                    ExceptionManager.HandleError(ex)
                                    pluginItem.IsValid = False
                                End Try

                                ' Stage two reads the version only from plug-ins that passed stage
                                ' one; a missing version is raised and caught right here, marking
                                ' the plug-in invalid.
                                Try
                                    If pluginItem.IsValid Then
                                        Dim version As String = events.GetPluginVersion(pluginItem.InitialisationObject)

                                        If version Is Nothing Then
                                            Throw New VersionNotFoundException("No version returned from " + pluginItem.InitialisationObject)
                                        Else
                                            version = version.Trim()
                                        End If

                                        ' The match is exact after trimming, so "2.2" and "2.20"
                                        ' count as different versions.
                                        If version <> pluginItem.TargetVersion Then
                                            pluginItem.IsValid = False
                                        End If

                                        pluginItem.CurrentVersion = version
                                    Else
                                        ' "-1" records that no version was read because an earlier
                                        ' stage failed.
                                        pluginItem.CurrentVersion = "-1"
                                    End If
                                Catch ex As Exception
                                    ' Usually this message implies that pre-defined functions were not overriden. This is usually the case when
                                    ' trying to load an NET plugin as a COM plugin. 
                                    ExceptionManager.HandleError(ex)
                                    pluginItem.IsValid = False
                                End Try

                                ' Stage three: new optional plug-ins wait for the user's decision
                                ' in the dialog, while the rest are started now.
                                Try
                                    If pluginItem.IsValid Then
                                        If pluginItem.IsNew AndAlso Not pluginItem.IsRequired Then
                                            PluginList.Add(pluginItem)
                                        Else
                                            Dim loadAttempt As Integer = events.Initialise(pluginItem.InitialisationObject)

                                            ' A negative result from Initialise counts as a failed
                                            ' start, and zero or above counts as success.
                                            If loadAttempt >= 0 Then
                                                Dim name, description As String
                                                name = events.GetPluginName(pluginItem.InitialisationObject)
                                                description = events.GetPluginDescription((pluginItem.InitialisationObject))

                                                ' Dictionary.Add throws on a repeated name, which
                                                ' the handler below catches, so a second plug-in
                                                ' with the same reported name is not added to
                                                ' PluginList.
                                                pluginMapping.Add(name, description)
                                            Else
                                                pluginItem.IsValid = False
                                            End If
                                        End If
                                    End If

                                    ' Every plug-in that failed any stage is listed for the dialog
                                    ' alongside the new optional ones.
                                    If Not pluginItem.IsValid Then
                                        PluginList.Add(pluginItem)
                                    End If
                                Catch ex As Exception
                                    ' Usually this message implies that pre-defined functions were not overriden. This is usually the case when
                                    ' trying to load an NET plugin as a COM plugin. 
                                    ExceptionManager.HandleError(ex)
                                End Try

                            End If
                        End If
                    Next

                    ' Stored only after the loop, so Plugins reflects the IsValid and
                    ' CurrentVersion values set above.
                    _Plugins = (pluginView)

                    ' The dialog is skipped when every listed plug-in is plain Optional and not
                    ' opted in to run.
                    If PluginList.Any(Function(p) p.RequiredType <> LoadPluginType.Optional OrElse p.RunOptional) Then
                        ' The dialog receives whether the current user holds the Administrator
                        ' role.
                        Dim listDialog As New PluginListDialog(App.SharedInstance.GetCurrentUser().HasRole(XmlApi.User.UserRole.Administrator))

                        listDialog.SetPlugins(PluginList)
                        result = listDialog.ShowDialog(ParentForm)

                        ' Plug-ins the user selected are started here; a negative start result is
                        ' silently ignored rather than marking them invalid.
                        If result = DialogResult.OK AndAlso Not listDialog.Skip Then

                            ' We'll need to load the to-be-installed plugin after here.
                            For Each installPlugin As Plugin In listDialog.PluginsToInstall
                                ' A duplicate name in pluginMapping here is not caught per
                                ' plug-in, so it reaches the outer handler and the method returns
                                ' Cancel.
                                Dim loadAttempt As Integer = events.Initialise(installPlugin.InitialisationObject)

                                If loadAttempt >= 0 Then
                                    Dim name, description As String
                                    name = events.GetPluginName(installPlugin.InitialisationObject)
                                    description = events.GetPluginDescription(installPlugin.InitialisationObject)

                                    pluginMapping.Add(name, description)
                                End If
                            Next
                        End If
                    End If


                End If

                ' Any result other than OK, such as the user cancelling the dialog, leaves the
                ' event manager not initialised.
                If result = DialogResult.OK Then
                    events.SetInitialised(True)
                End If

                Return result

            Catch ex As Exception
                ' Errors here are reported once and turned into Cancel, so SetInitialised is not
                ' called.
                ExceptionManager.HandleError(ex)
                Return DialogResult.Cancel
            End Try

        End Function

        ''' <summary>
        ''' Values match the integers stored in the load column, which GetPlugins casts directly
        ''' into this enum.
        ''' </summary>
        Public Enum LoadPluginType
            ' Do not load the plugin.
            DoNotLoad = 0
            ' Run this plugin (Ask user for uninstall if no longer supported).
            [Optional] = 1
            ' Run this plugin (Ask user for uninstall if no longer supported).
            OptionalDisplayWarning = 2
            ' Create - Delete - Run this plugin.
            Required = 3
        End Enum

        ''' <summary>
        ''' Runs lazily: the user lookup and query happen on the first MoveNext, and the Using block
        ''' disposes the reader when enumeration ends or the enumerator is disposed.
        ''' </summary>
        Friend Shared Iterator Function GetPlugins() As IEnumerable(Of Plugin)
            Dim currentUser As XmlApi.User
            currentUser = App.SharedInstance.GetCurrentUser()

            Dim userid As string
            userid = App.SharedInstance.GetUserID()

            Dim userdictionary As String
            userdictionary = currentUser.GetItem(1, "user_dictionary")

            ' The inner query ranks rows per plugin so a row for the user's own dictionary (order
            ' key 0) beats the 'default' row (order key 1), and uid = 1 keeps only that winner.
            ' The left join to the user's choices makes isnew 1 and run 1 when the user has no
            ' choice row.
            Using rs As IDataReader = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteReader(
	"
SELECT
 pi.pluginid,
 developerid,
 load,
 version,
 installerargs,
 dictionary,
 initialisationobject,
 initialisationtype,
 name,
 description,
 ifnull(userid, 1, 0) isnew,
 isnull(run, 1) run,
 majorversion || '.' || minorversion latestversion
FROM (
    SELECT pluginid, dictionary, load, version,
    ROW_NUMBER() OVER (PARTITION BY pluginid ORDER BY (IF dictionary = 'default' THEN 1 ELSE 0 ENDIF)) AS uid 
    FROM dba.system_crmplugin
    WHERE dictionary = 'default' OR dictionary = ?
    GROUP BY pluginid, dictionary, load, version
) p
JOIN dba.system_crmplugininfo pi 
  ON p.pluginid = pi.pluginid
LEFT OUTER JOIN dba.system_crmpluginchoice ig
  ON p.pluginid = ig.pluginid
  AND userid = ?
WHERE uid = 1
"              ,
userdictionary, userid)
                Dim nextPlugin As Plugin
                While rs.Read()
                    Dim _plugin As New Plugin
                    ' The integer in load is cast without range checking, so a value outside the
                    ' enum passes through as an unnamed LoadPluginType.
                    Dim loadType As LoadPluginType = CType(rs("load"), LoadPluginType)

                    _plugin.TargetVersion = rs("version").ToString()
                    _plugin.PluginId = rs("pluginid").ToString()
                    _plugin.DeveloperId = rs("developerid").ToString()
                    _plugin.IsRequired = loadType = LoadPluginType.Required
                    _plugin.RequiredType = loadType
                    _plugin.Name = rs("name").ToString()
                    _plugin.Description = rs("description").ToString()
                    ' isnew and run are compared as text, so only the exact string "1" counts as
                    ' true.
                    _plugin.IsNew = "1".Equals(rs("isnew").ToString())
                    _plugin.InitialisationObject = rs("initialisationobject").ToString()
                    _plugin.InitilisationType = CType(rs("initialisationtype").ToString(), Plugin.InitialisationType)
                    ' Only installerargs goes through ConvertDbNull; the other columns use
                    ' ToString, which turns DBNull into an empty string.
                    _plugin.InstallerArgs = CStr(ConvertDbNull(rs("installerargs")))
                    _plugin.IsValid = True
                    _plugin.RunOptional = "1".Equals(rs("run").ToString())
                    _plugin.LatestVersion = rs("latestversion").ToString()

                    ' For example a row with an empty version and major 3, minor 1 gets
                    ' TargetVersion "3.1" from latestversion.
                    If String.IsNullOrEmpty(_plugin.TargetVersion) Then
                        _plugin.TargetVersion = _plugin.LatestVersion
                    End If

                    nextPlugin = _plugin
                    Yield nextPlugin
                End While

                ' After the database rows, two fixed required plug-ins are always yielded,
                ' whatever the query returned.
                nextPlugin = New Plugin With {
                    .TargetVersion = "2.2",
                    .PluginId = "BAUS-JZSS-ALIP",
                    .DeveloperId = "RBER-NKAB-AATI",
                    .IsRequired = True,
                    .RequiredType = LoadPluginType.Required,
                    .Name = "Profiling Solution",
                    .Description = "Profiling Solution",
                    .IsNew = False,
                    .InitialisationObject = "JaldaVex.Plugin",
                    .InitilisationType = Plugin.InitialisationType.COM,
                    .InstallerArgs = "",
                    .IsValid = True,
                    .RunOptional = True
                }

                ' Fixed entries have no latestversion column, so their target version doubles as
                ' the latest.
                nextPlugin.LatestVersion = nextPlugin.TargetVersion

                Yield nextPlugin

                nextPlugin = New Plugin With {
                    .TargetVersion = "4.5",
                    .PluginId = "PCLK-EDCP-PMSF",
                    .DeveloperId = "RBER-NKAB-AATI",
                    .IsRequired = True,
                    .RequiredType = LoadPluginType.Required,
                    .Name = "TAPI Telephony",
                    .Description = "TAPI Telephony",
                    .IsNew = False,
                    .InitialisationObject = "JaldaRel.Plugin",
                    .InitilisationType = Plugin.InitialisationType.COM,
                    .InstallerArgs = "",
                    .IsValid = True,
                    .RunOptional = True
                }

                nextPlugin.LatestVersion = nextPlugin.TargetVersion

                Yield nextPlugin
            End Using

        End Function

    End Class
End Namespace
