' Implements a COM-visible plugin: the host queries it for identity details and a list of event
' names, then calls processevent with each event ID it raises. processevent reads and writes the
' event's data through an EventMessage and routes on the ID. A list click or a memberships-button
' click on a record's detail window goes to a per-record-type Check...Click method, which reads
' the record's primary key from the window's detail XML and passes it to CheckReportClick; that
' opens the category-selection dialog and then refreshes the window. Menu events open the category
' and profile managers, and IDs containing the select patterns open them in selection mode and
' write the chosen ID back into the event data. Double-clicking a memberships row reuses the
' per-type path with that row's category preselected.
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Base
Imports System.Linq
Imports WeldaVan.XmlApi
Imports System.Xml

''' <summary>
''' ComClass takes its class, interface and events GUIDs from the constants below, so those three
''' values fix the plugin's COM identity.
''' </summary>
<ComClass(Plugin.ClassId, Plugin.InterfaceId, Plugin.EventsId)> _
Public Class Plugin

#Region "Constants"

    ''' <summary>
    ''' These GUIDs are what COM registration records for the class, so changing any of them makes
    ''' existing registrations point at a class that no longer exists.
    ''' </summary>
    Public Const ClassId As String = "d3c20b61-ba7c-4438-a493-62b4d37dce7f"
    Public Const InterfaceId As String = "c03bf744-306a-4e8a-82a8-8409ef80a76a"
    Public Const EventsId As String = "b5cf7805-b0bf-4494-baad-04d78cc4ddc5"

#End Region

    ''' <summary>
    ''' COM can only create the class through a public parameterless constructor, so this must stay
    ''' even though it adds nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function getpluginversion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(2)
    End Function

    Public Function getpluginname() As String
        Return "Profiling Solution"
    End Function

    Public Function getplugindescription() As String
        Return "Profiling Solution"
    End Function

    Public Function getdeveloperid() As String
        Return "cgHC62?Wf_wxk]"
    End Function

    Public Function getdevelopername() As String
        Return "Example Software Ltd"
    End Function

    Public Function getdeveloperweb() As String
        Return "www.software.example"
    End Function

    Public Function getdeveloperemail() As String
        Return "support@software.example"
    End Function

    Public Function getdeveloperphone() As String
        Return "01632 960000"
    End Function

    ''' <summary>
    ''' The host asks for events by index from 1 to geteventlistcount, and any index outside that
    ''' range yields an empty string. Entries 2 to 17 come in pairs for each record window: its
    ''' extra-tab list click, then its memberships cb_detail click.
    ''' </summary>
    Public Function geteventlist(ByVal eventno As Integer) As String
        Select Case eventno
            Case 1
                Return "application.login.after"
            Case 2
                Return "w_sheet_detail_company.tab_summary.u_tabpg_xtra_company.dw_list.clicked.before"
            Case 3
                Return "w_sheet_detail_company.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 4
                Return "w_sheet_detail_division.tab_summary.u_tabpg_xtra_division.dw_list.clicked.before"
            Case 5
                Return "w_sheet_detail_division.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 6
                Return "w_sheet_detail_contact.tab_summary.u_tabpg_xtra_contact.dw_list.clicked.before"
            Case 7
                Return "w_sheet_detail_contact.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 8
                Return "w_sheet_detail_lead.tab_summary.u_tabpg_xtra_lead.dw_list.clicked.before"
            Case 9
                Return "w_sheet_detail_lead.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 10
                Return "w_sheet_detail_problem.tab_summary.u_tabpg_xtra_problem.dw_list.clicked.before"
            Case 11
                Return "w_sheet_detail_problem.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 12
                Return "w_sheet_detail_campaign.tab_summary.u_tabpg_xtra_campaign.dw_list.clicked.before"
            Case 13
                Return "w_sheet_detail_campaign.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 14
                Return "w_sheet_detail_campaignactivity.tab_summary.u_tabpg_xtra_campaignactivity.dw_list.clicked.before"
            Case 15
                Return "w_sheet_detail_campaignactivity.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 16
                Return "w_sheet_detail_contactb2c.tab_summary.u_tabpg_xtra_contact.dw_list.clicked.before"
            Case 17
                Return "w_sheet_detail_contactb2c.tab_summary.tabpage_memberships.cb_detail.clicked.before"
            Case 18
                Return "m_master.m_managecategories.clicked.before"
            Case 19
                Return "m_master.m_manageprofiles.clicked.before"
            Case 20
                ' Entries 20 to 22 contain % as wildcards, so processevent can't match them as
                ' exact Case strings and checks them in its Case Else by substring or suffix.
                Return "%xmlevent.prof_select_cat_%"
            Case 21
                Return "%xmlevent.prof_select_pro_%"
            Case 22
                Return "%tab_summary.tabpage_memberships.dw_list.doubleclicked.before"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' This count must equal the number of non-empty cases in geteventlist (22 now), or the host
    ''' will skip or over-read entries.
    ''' </summary>
    Public Function geteventlistcount() As Integer
        Return 22
    End Function

    Public Function getpluginid() As String
        Return "SUpVqmQmjH[hmE"
    End Function

    Public Function initialise() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Shared by every Check...Click method. It builds the category-selection form for the record
    ''' ai_objno of type ls_objTypeId, optionally restricted to the categories named in a report
    ''' button and optionally preselecting one category. If the user confirms with OK, it asks the
    ''' host to refresh the record's detail window, and it disposes the form in either case.
    ''' </summary>
    Private Sub CheckReportClick(ByVal ab_isSpecificButton As Boolean, _
                                 ByVal as_objectClickedOn As String, _
                                 ByVal ai_objno As Integer, _
                                 ByVal ao_event As EventMessage, _
                                 ByVal ls_objTypeId As String, _
                                 ByVal ai_catidToView As Integer, _
                                 Optional ByVal ab_b2c As Boolean = False)

        Dim lo_frm As frmSelectCategories

        If ab_isSpecificButton Then
            Dim ls_profiles As String()
            ' Substring(8) strips the eight-character "btn_pcp_" prefix, which the caller has
            ' matched case-insensitively, and the rest is split on underscores; for example,
            ' "btn_pcp_12_5_12" gives "12", "5", "12".
            ls_profiles = as_objectClickedOn.Substring(8).Split("_")

            'put the categories that need checking into an array
            Dim ao_profiles As New List(Of Integer)
            ' Non-numeric parts are skipped and repeated numbers are added once, so the example
            ' above becomes the list 12, 5, passed to the form in order of first appearance.
            For lint_j As Integer = 0 To ls_profiles.Length - 1
                If IsNumeric(ls_profiles(lint_j)) Then
                    If Not ao_profiles.Contains(Integer.Parse(ls_profiles(lint_j))) Then
                        ao_profiles.Add(Integer.Parse(ls_profiles(lint_j)))
                    End If
                End If
            Next
            'use this array in the constructor
            lo_frm = New frmSelectCategories(New Member(ai_objno.ToString(), ls_objTypeId), ao_profiles.ToArray)
        Else
            lo_frm = New frmSelectCategories(New Member(ai_objno.ToString(), ls_objTypeId))
        End If

        ' Callers pass -1 when there is nothing to preselect, so only a value of zero or more
        ' triggers FindAndSelectCategoryOnLoad.
        If ai_catidToView >= 0 Then
            lo_frm.FindAndSelectCategoryOnLoad(ai_catidToView)
        End If

        ' The refresh is only requested after OK; cancelling the dialog leaves the detail window
        ' untouched.
        If lo_frm.ShowDialog() = DialogResult.OK Then

            Dim lo_Action As New WindowAction
            ' The suffix is added only after the form has been built, so the Member still uses
            ' "CONTACT" while the refresh targets the B2C window; for example, "CONTACT" becomes
            ' "w_sheet_detail_contactb2c" below.
            If ab_b2c Then
                ls_objTypeId += "B2C"
            End If
            Try
                ' The window handle is read from the event data under "<window>.handle" and
                ' converted to Int32. Any failure here or in DoAction is caught and ignored, so
                ' execution still reaches the Dispose call.
                lo_Action.SetWindowHandle(Convert.ToInt32(ao_event.GetDataValueString("w_sheet_detail_" & ls_objTypeId.ToLower & ".handle")))
                lo_Action.SetAction("w_sheet_detail_" & ls_objTypeId.ToLower & ".uo_titlebar.p_refresh.click")
                lo_Action.DoAction()
            Catch ex As Exception
            End Try
        End If

        ' Dispose runs whether or not the dialog returned OK, because the form was shown modally
        ' rather than through a Using block.
        lo_frm.Dispose()


    End Sub
    ''' <summary>
    ''' Handles company clicks. A click counts as a modify click when the caller says so or the
    ''' clicked object is btn_manage_memberships; otherwise it counts as a report click when the
    ''' name starts with btn_pcp_. Anything else is ignored. The other Check...Click methods repeat
    ''' this pattern with their own window name and type string.
    ''' </summary>
    Private Sub CheckCompanyClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                  ByVal as_objectClickedOn As String, _
                                  ByVal ao_event As EventMessage, _
                                  Optional ByVal ai_catidToView As Integer = -1)

        ' Both sides are lower-cased, so "BTN_Manage_Memberships" also counts as a modify click.
        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            ' The report-button test is only made when the click isn't already a modify click, so
            ' lb_reportButtonClick is never True together with lb_modifyClick.
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_company.dw_detail.xml")
            ' The company number comes from the XML held by the window's dw_detail, and it is what
            ' CheckReportClick turns into the Member for the dialog.
            Dim li_companyNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.Company, ls_dwDetailXml)

            ' lb_reportButtonClick is passed as ab_isSpecificButton, so a modify click opens the
            ' unrestricted form and a btn_pcp_ click opens it restricted to the button's category
            ' numbers.
            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_companyNo, ao_event, "COMPANY", ai_catidToView)

        End If

    End Sub
    ''' <summary>
    ''' Same decision and key lookup as CheckCompanyClick, using the division detail window and type
    ''' "DIVISION".
    ''' </summary>
    Private Sub CheckDivisionClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                   ByVal as_objectClickedOn As String, _
                                   ByVal ao_event As EventMessage, _
                                   Optional ByVal ai_catidToView As Integer = -1)


        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_division.dw_detail.xml")
            Dim li_divisionNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.Division, ls_dwDetailXml)

            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_divisionNo, ao_event, "DIVISION", ai_catidToView)

        End If

    End Sub
    ''' <summary>
    ''' ab_b2b chooses between the B2B contact window and the B2C contact window. Both read the key
    ''' as SourceType.Contact and pass "CONTACT" as the type.
    ''' </summary>
    Private Sub CheckContactClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                  ByVal as_objectClickedOn As String, _
                                  ByVal ao_event As EventMessage, _
                                  ByVal ab_b2b As Boolean, _
                                  Optional ByVal ai_catidToView As Integer = -1)

        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then


            Dim ls_dwDetailXml As String
            Dim li_contactNo As Integer
            If ab_b2b Then
                ls_dwDetailXml = ao_event.GetDataValueString("w_sheet_detail_contact.dw_detail.xml")
                li_contactNo = SourceReader.GetPrimaryKey(SourceReader.SourceType.Contact, ls_dwDetailXml)
                CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_contactNo, ao_event, "CONTACT", ai_catidToView)
            Else
                ' In this branch ab_b2b is False, so Not ab_b2b passes True as ab_b2c and
                ' CheckReportClick refreshes w_sheet_detail_contactb2c instead of
                ' w_sheet_detail_contact.
                ls_dwDetailXml = ao_event.GetDataValueString("w_sheet_detail_contactb2c.dw_detail.xml")
                li_contactNo = SourceReader.GetPrimaryKey(SourceReader.SourceType.Contact, ls_dwDetailXml)
                CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_contactNo, ao_event, "CONTACT", ai_catidToView, Not ab_b2b)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Same decision and key lookup as CheckCompanyClick, using the lead detail window and type
    ''' "LEAD".
    ''' </summary>
    Private Sub CheckLeadClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                               ByVal as_objectClickedOn As String, _
                               ByVal ao_event As EventMessage, _
                               Optional ByVal ai_catidToView As Integer = -1)


        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_lead.dw_detail.xml")
            Dim li_leadNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.Lead, ls_dwDetailXml)

            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_leadNo, ao_event, "LEAD", ai_catidToView)

        End If

    End Sub
    ''' <summary>
    ''' Same decision and key lookup as CheckCompanyClick, using the problem detail window and type
    ''' "PROBLEM".
    ''' </summary>
    Private Sub CheckProblemClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                  ByVal as_objectClickedOn As String, _
                                  ByVal ao_event As EventMessage, _
                                  Optional ByVal ai_catidToView As Integer = -1)


        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_problem.dw_detail.xml")
            Dim li_problemNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.Problem, ls_dwDetailXml)

            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_problemNo, ao_event, "PROBLEM", ai_catidToView)

        End If

    End Sub

    ''' <summary>
    ''' Same decision and key lookup as CheckCompanyClick, using the campaign detail window and type
    ''' "CAMPAIGN".
    ''' </summary>
    Private Sub CheckCampaignClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                   ByVal as_objectClickedOn As String, _
                                   ByVal ao_event As EventMessage, _
                                   Optional ByVal ai_catidToView As Integer = -1)


        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_campaign.dw_detail.xml")
            Dim li_campaignNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.Campaign, ls_dwDetailXml)

            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_campaignNo, ao_event, "CAMPAIGN", ai_catidToView)

        End If

    End Sub
    ''' <summary>
    ''' Same decision and key lookup as CheckCompanyClick, using the campaignactivity detail window
    ''' and type "CAMPAIGNACTIVITY".
    ''' </summary>
    Private Sub CheckCampaignActivityClick(ByVal ab_ModifyButtonClickedOn As Boolean, _
                                           ByVal as_objectClickedOn As String, _
                                           ByVal ao_event As EventMessage, _
                                           Optional ByVal ai_catidToView As Integer = -1)


        Dim lb_modifyClick As Boolean = as_objectClickedOn.ToLower = "btn_manage_memberships".ToLower OrElse ab_ModifyButtonClickedOn
        Dim lb_reportButtonClick As Boolean = False
        If Not lb_modifyClick Then
            lb_reportButtonClick = as_objectClickedOn.ToLower.StartsWith("btn_pcp_")
        End If

        If lb_modifyClick OrElse lb_reportButtonClick Then

            Dim ls_dwDetailXml As String = ao_event.GetDataValueString("w_sheet_detail_campaignactivity.dw_detail.xml")
            Dim li_caNo As Integer = SourceReader.GetPrimaryKey(SourceReader.SourceType.CampaignActivity, ls_dwDetailXml)

            CheckReportClick(lb_reportButtonClick, as_objectClickedOn, li_caNo, ao_event, "CAMPAIGNACTIVITY", ai_catidToView)

        End If

    End Sub

    ''' <summary>
    ''' Entry point the host calls for each event named in geteventlist. Exact IDs are matched
    ''' first; wildcard events fall to Case Else. li_return is never assigned, so the function
    ''' returns 0 whichever branch runs.
    ''' </summary>
    Public Function processevent(ByVal eventid As String) As Integer

        Dim li_return As Integer
        ' This single EventMessage serves as the source of the event's data values and the target
        ' for values written back (cancel flags, return strings), and it is passed down to every
        ' handler.
        Dim lo_EventArg As New EventMessage()

        Try
            Select Case eventid

                ' The login event is registered but has no handling here.
                Case "application.login.after"

                Case "w_sheet_detail_company.tab_summary.u_tabpg_xtra_company.dw_list.clicked.before"
                    Dim as_objectClickedOn As String

                    ' With "company" as {0}, the key becomes
                    ' "w_sheet_detail_company.tab_summary.u_tabpg_xtra_company.dw_list.object",
                    ' the name of the object clicked in the list. Passing False lets that name
                    ' alone decide whether the click is a modify or a report click.
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "company"))

                    CheckCompanyClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_division.tab_summary.u_tabpg_xtra_division.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "division"))

                    CheckDivisionClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_contact.tab_summary.u_tabpg_xtra_contact.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "contact"))

                    CheckContactClick(False, as_objectClickedOn, lo_EventArg, True)

                Case "w_sheet_detail_lead.tab_summary.u_tabpg_xtra_lead.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "lead"))

                    CheckLeadClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_problem.tab_summary.u_tabpg_xtra_problem.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "problem"))

                    CheckProblemClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_campaign.tab_summary.u_tabpg_xtra_campaign.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "campaign"))

                    CheckCampaignClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_campaignactivity.tab_summary.u_tabpg_xtra_campaignactivity.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_{0}.tab_summary.u_tabpg_xtra_{0}.dw_list.object", "campaignactivity"))

                    CheckCampaignActivityClick(False, as_objectClickedOn, lo_EventArg)

                Case "w_sheet_detail_contactb2c.tab_summary.u_tabpg_xtra_contact.dw_list.clicked.before"

                    Dim as_objectClickedOn As String
                    ' The format string has no {0}, so the key is used literally; its tab page is
                    ' u_tabpg_xtra_contact, matching the B2C event name registered in
                    ' geteventlist.
                    as_objectClickedOn = lo_EventArg.GetDataValueString(String.Format("w_sheet_detail_contactb2c.tab_summary.u_tabpg_xtra_contact.dw_list.object", "contactb2c"))

                    CheckContactClick(False, as_objectClickedOn, lo_EventArg, False)

                Case "m_master.m_managecategories.clicked.before"

                    ' False with Nothing opens the manager in plain management mode, whereas
                    ' SelectCategory passes True with an index to use it for picking.
                    Using lfrm_ManageCategory As New frmCategoriesManager(False, Nothing)

                        lfrm_ManageCategory.ShowDialog()
                    End Using

                Case "m_master.m_manageprofiles.clicked.before"

                    Using lfrm_ManageProfiles As New frmProfilesManager(False, "")
                        lfrm_ManageProfiles.ShowDialog()
                    End Using

                ' Memberships-button cases pass True and an empty object name, so they always open
                ' the unrestricted category form for the current record.
                Case "w_sheet_detail_company.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckCompanyClick(True, "", lo_EventArg)
                    ' Once the dialog has closed, "1" is written to the button's cancel data value
                    ' in the event data that came with this "before" event. The same follows every
                    ' cb_detail case.
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "company"), "1")

                Case "w_sheet_detail_division.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckDivisionClick(True, "", lo_EventArg)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "division"), "1")

                Case "w_sheet_detail_contact.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckContactClick(True, "", lo_EventArg, True)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "contact"), "1")

                Case "w_sheet_detail_contactb2c.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckContactClick(True, "", lo_EventArg, False)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "contactb2c"), "1")

                Case "w_sheet_detail_problem.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckProblemClick(True, "", lo_EventArg)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "problem"), "1")

                Case "w_sheet_detail_lead.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckLeadClick(True, "", lo_EventArg)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "lead"), "1")

                Case "w_sheet_detail_campaign.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckCampaignClick(True, "", lo_EventArg)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "campaign"), "1")

                Case "w_sheet_detail_campaignactivity.tab_summary.tabpage_memberships.cb_detail.clicked.before"

                    CheckCampaignActivityClick(True, "", lo_EventArg)
                    lo_EventArg.SetDataString(String.Format("w_sheet_detail_{0}.tab_summary.tabpage_memberships.cb_detail.cancel", "campaignactivity"), "1")

                Case Else

                    ' Replace strips "_%", so this tests for "xmlevent.prof_select_cat" anywhere
                    ' in the ID, such as "w_x.dw_y.xmlevent.prof_select_cat_abc". The checks here
                    ' are independent Ifs, so one ID could trigger more than one handler.
                    If eventid.Contains("xmlevent.prof_select_cat_%".Replace("_%", "")) Then
                        SelectCategory(lo_EventArg)

                    End If

                    If eventid.Contains("xmlevent.prof_select_pro_%".Replace("_%", "")) Then
                        SelectProfile(lo_EventArg)
                    End If

                    ' Any window's memberships-list double-click matches this suffix;
                    ' MembershipsTabDrillDown then works out the record type from the window name.
                    If eventid.EndsWith("tab_summary.tabpage_memberships.dw_list.doubleclicked.before") Then
                        MembershipsTabDrillDown(lo_EventArg)
                    End If
            End Select

        Catch ex As Exception
            ' Any exception from the handlers is passed to ExceptionManager.HandleError rather
            ' than back to the host.
            ExceptionManager.HandleError(ex)
        End Try

        Return li_return
    End Function
    ''' <summary>
    ''' Opens the profiles manager in selection mode and, when the user confirms a profile with an
    ''' ID above zero, writes that ID into the event data as the return string for the object that
    ''' raised the event.
    ''' </summary>
    Private Sub SelectProfile(ByVal ao_event As EventMessage)

        Dim ls_pro_ndx As String
        ' The text after the last underscore, upper-cased and trimmed, is passed to the form; for
        ' example, "...xmlevent.prof_select_pro_abc " gives "ABC".
        ls_pro_ndx = ao_event.GetEventID.Split("_").Last.ToUpper.Trim

        Dim lfrm_myProfiles As New frmProfilesManager(True, ls_pro_ndx)

        Try
            If lfrm_myProfiles.ShowDialog() = DialogResult.OK Then
                ' An ID of zero or less is treated as nothing selected, so no return string is
                ' written even after OK.
                If lfrm_myProfiles.SelectedProfileID > 0 Then

                    Dim ls_proid_xml As String
                    ' The key is everything before the first ".xmlevent" plus ".returnstring"; for
                    ' example, "w_a.dw_b.xmlevent.prof_select_pro_x" gives
                    ' "w_a.dw_b.returnstring". This requires ".xmlevent" to be present in the ID.
                    ls_proid_xml = ao_event.GetEventID.Substring(0, ao_event.GetEventID.IndexOf(".xmlevent")) & ".returnstring"

                    ao_event.SetDataString(ls_proid_xml, lfrm_myProfiles.SelectedProfileID)
                End If
            End If
        Finally
            ' The Finally block disposes the form even if ShowDialog or SetDataString throws.
            If lfrm_myProfiles IsNot Nothing Then
                lfrm_myProfiles.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors SelectProfile with the categories manager, writing the selected category ID to the
    ''' same "&lt;prefix&gt;.returnstring" key.
    ''' </summary>
    Private Sub SelectCategory(ByVal ao_event As EventMessage)

        Dim ls_cat_ndx As String
        ' As in SelectProfile, the part after the last underscore is upper-cased and trimmed
        ' before being given to the form.
        ls_cat_ndx = ao_event.GetEventID.Split("_").Last.ToUpper.Trim

        Dim lfrm_myCategories As New frmCategoriesManager(True, ls_cat_ndx)
        Try
            If lfrm_myCategories.ShowDialog() = DialogResult.OK Then

                If lfrm_myCategories.SelectedCategoryID > 0 Then

                    Dim ls_catid_xml As String
                    ls_catid_xml = ao_event.GetEventID.Substring(0, ao_event.GetEventID.IndexOf(".xmlevent")) & ".returnstring"

                    ao_event.SetDataString(ls_catid_xml, lfrm_myCategories.SelectedCategoryID)
                End If

            End If

        Finally
            If lfrm_myCategories IsNot Nothing Then
                lfrm_myCategories.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Turns a double-click on a memberships-list row into the same flow as that window's cb_detail
    ''' button, with the clicked row's category preselected in the dialog.
    ''' </summary>
    Private Sub MembershipsTabDrillDown(ByVal ao_event As EventMessage)

        Dim lo_xdc As New XmlDocument
        Dim ls_window As String
        Dim ls_objTypeId As String
        Dim li_catNumber As Integer = -1
        Dim li_rowno As Integer = 0

        ' The window is the first dot-separated part of the event ID, and the type is its last
        ' underscore-separated part; for example, "w_sheet_detail_contactb2c.tab_summary..." gives
        ' window "w_sheet_detail_contactb2c" and type "CONTACTB2C".
        ls_window = ao_event.GetEventID.Split(".").First
        ls_objTypeId = ls_window.Split("_").Last.ToUpper

        ' If the row value is missing or not an integer, TryParse leaves 0, so nothing happens.
        ' The row is treated as 1-based.
        Integer.TryParse(ao_event.GetDataValueString(ls_window & ".tab_summary.tabpage_memberships.dw_list.row"), li_rowno)
        If li_rowno > 0 Then

            ' The list's XML is loaded only when a row was clicked, and its catid elements are
            ' read in document order.
            lo_xdc.LoadXml(ao_event.GetDataValueString(ls_window & ".tab_summary.tabpage_memberships.dw_list.xml"))
            Dim lo_nodes As XmlNodeList = lo_xdc.GetElementsByTagName("catid")


            ' If there are fewer catid elements than the row number, li_catNumber stays -1 and the
            ' dialog opens with nothing preselected; for example, row 3 maps to lo_nodes(2).
            If lo_nodes.Count >= li_rowno Then
                ' When the catid text isn't an integer, TryParse sets li_catNumber to 0 rather
                ' than leaving -1, and since 0 passes the >= 0 test in CheckReportClick, category
                ' 0 is then looked up on load.
                Integer.TryParse(lo_nodes(li_rowno - 1).InnerText.Trim, li_catNumber)
            End If


            ' Only the eight types listed here are handled. A window of any other type matched by
            ' the suffix falls through without opening a dialog.
            Select Case ls_objTypeId

                Case "COMPANY"
                    CheckCompanyClick(True, "", ao_event, li_catNumber)
                Case "DIVISION"
                    CheckDivisionClick(True, "", ao_event, li_catNumber)
                Case "CONTACT"
                    CheckContactClick(True, "", ao_event, True, li_catNumber)
                Case "CONTACTB2C"
                    CheckContactClick(True, "", ao_event, False, li_catNumber)
                Case "LEAD"
                    CheckLeadClick(True, "", ao_event, li_catNumber)
                Case "PROBLEM"
                    CheckProblemClick(True, "", ao_event, li_catNumber)
                Case "CAMPAIGN"
                    CheckCampaignClick(True, "", ao_event, li_catNumber)
                Case "CAMPAIGNACTIVITY"
                    CheckCampaignActivityClick(True, "", ao_event, li_catNumber)

            End Select

        End If

    End Sub

End Class
