#Region "Imports"

Imports WeldaVan
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.XmlApi

#End Region

Partial Friend Class frmLoadProgress
#Region "Variables"
	Dim mb_shouldInit As Boolean 'Used to indicate if form should initialise (True)- closes (False) on activation
	Dim mo_tapiListener As TAPIListener				'Holds the TAPI Listener
#End Region
    ''' <summary>
    ''' Returns Nothing until Activated has reached the point where the listener is created.
    ''' </summary>
    Public Function getTAPIListener() As TAPIListener
        getTAPIListener = mo_tapiListener
    End Function

#Region "Form Initialising"
	''' <summary>
	''' Activated can fire more than once, for example when the message box in loadSystemOptions
	''' closes, so the work runs only while mb_shouldInit is set.
	''' </summary>
	Private Sub frmLoadProgress_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Try
            Dim ps_app As New WeldaVan.App
            Dim ps_appProfile As String
            Dim eventMessage As New EventMessage
            If mb_shouldInit = True Then
                ' The flag is cleared before any DoEvents or dialog so that a repeat activation
                ' during start-up does not run the sequence again.
                mb_shouldInit = False

                Application.DoEvents()			'Update the display

                'Update the progress bar
                lblStatus.Text = "Configuring Error Reporting"
                pbProgress.Value = pbProgress.Value + 1
                Application.DoEvents() 'Update the display

                'Update the progress bar
                lblStatus.Text = "Configuring Registry Access"
                pbProgress.Value = pbProgress.Value + 1
                Application.DoEvents() 'Update the display

                'Set our application's profile
                ps_appProfile = "_" & LCase(ps_app.GetProfile())
                gs_fullRegAppName = "JaldaRel" & ps_appProfile

                'Update the progress bar
                lblStatus.Text = "Configuring Automated Logging"
                pbProgress.Value = pbProgress.Value + 1
                Application.DoEvents() 'Update the display

                'Set up automated logging
                go_logger = ps_app.GetLogger()

                'Update the progress bar
                lblStatus.Text = "Getting Core Application Details"
                pbProgress.Value = pbProgress.Value + 1

                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")


                Application.DoEvents() 'Update the display

                Dim ls_mibelorAppName As String
                ls_mibelorAppName = eventMessage.GetDataValueString("application.name")
                ' An empty name falls back to the default product name.
                If Len(ls_mibelorAppName) = 0 Then
                    ls_mibelorAppName = "WeldaVan CRM"
                End If
                gs_mibelorAppName = ls_mibelorAppName

                'Update the progress bar
                lblStatus.Text = "Creating TAPI Listener"
                pbProgress.Value = pbProgress.Value + 1
                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")
                Application.DoEvents() 'Update the display
                mo_tapiListener = New TAPIListener()

                'Update the progress bar
                lblStatus.Text = "Initialising TAPI Listener"
                pbProgress.Value = pbProgress.Value + 1

                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")
                Application.DoEvents() 'Update the display
                mo_tapiListener.initObject(ps_appProfile)

                'Update the progress bar
                lblStatus.Text = "Checking App Configuration"
                pbProgress.Value = pbProgress.Value + 1

                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")
                Application.DoEvents() 'Update the display
                Dim ls_notifyAction As String
                Dim ls_logMissedCalls As String
                GetSetting(gs_fullRegAppName, "AppConfigured", "ConfigComplete", CONST_REG_KEY_CONFIGCOMPLETE_DEFAULT)

                ls_notifyAction = GetSetting(gs_fullRegAppName, "AppSettings", "NotifyAction", CONST_REG_KEY_NOTIFYACTION_DEFAULT)
                ' Only the exact string "1" turns the action on; a missing key (default 0) or any
                ' other value gives 0.
                If ls_notifyAction = "1" Then
                    gl_notifyAction = CONST_NOTIFYACTION_ANSWERCALL
                Else
                    gl_notifyAction = CONST_NOTIFYACTION_SHOWTAB
                End If

                ' A missing key defaults to 1, so missed calls are logged unless the value is
                ' exactly "0".
                ls_logMissedCalls = GetSetting(gs_fullRegAppName, "CallHistory", "LogMissedCalls", CONST_REG_KEY_LOGMISSEDCALLS_DEFAULT)
                If ls_logMissedCalls = "0" Then
                    gb_logMissedCalls = False
                Else
                    gb_logMissedCalls = True
                End If

                go_logger.WriteLine("Got option to log missed calls: " & gb_logMissedCalls, "crmtapi")

                'Update the progress bar
                lblStatus.Text = "Loading System Options"
                pbProgress.Value = pbProgress.Value + 1

                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")
                Application.DoEvents() 'Update the display

                loadSystemOptions()

                'Update the progress bar
                lblStatus.Text = "Complete."
                pbProgress.Value = pbProgress.Value + 1

                'Log Progress And Update Display
                go_logger.WriteLine("frmLoadProgress: Loading: " & lblStatus.Text & " (" & pbProgress.Value & ")", "crmtapi")
                Application.DoEvents() 'Update the display

                go_logger.WriteLine("frmLoadProgress: About to hide form", "crmtapi")
                'Close the window
                Me.Close()
            End If
        Catch ex As Exception
            ' Any failure skips the remaining steps, so the globals and the listener may stay
            ' unset.
            ExceptionManager.HandleError(ex)
            Me.Close()
        End Try
    End Sub
	
	Private Sub frmLoadProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Try
            ' Load runs before the first Activated, so setting the flag here lets the first
            ' activation do the start-up work.
            mb_shouldInit = True
		Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Utility Functions"
	Private Sub loadSystemOptions()
		Dim lo_report As WeldaVan.XmlApi.Report
		Dim ll_ret As Long
		
		'Load the in_num_report
        lo_report = New WeldaVan.XmlApi.Report
		lo_report.SetReport("sr_tapitel_get_options", "")
		ll_ret = lo_report.Retrieve
		' Only a result of exactly one row is used; anything else means no formatting report.
		If ll_ret = 1 Then
			gs_inNumReport = Trim(lo_report.GetItem(1, "tapi_in_num_report"))
		Else
			gs_inNumReport = ""
		End If
		go_logger.WriteLine("gs_inNumReport = " & gs_inNumReport, "crmtapi")
		
		'Check that the incoming number formatting report is valid :)
		If Len(gs_inNumReport) > 0 Then
			ll_ret = go_inNumReportObject.SetReport(gs_inNumReport, "")
			If ll_ret <> 1 Then
				' Clearing the ID stops later code from using a report that failed to load.
				gs_inNumReport = ""
				MsgBox("Your WeldaVan CRM system has the 'Report to format incoming TAPI numbers' system option set.  However the report ID specified in this option is not valid." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "No formatting of incoming numbers will take place.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Invalid Report ID")
			End If
		End If
		
	End Sub

#End Region
End Class
