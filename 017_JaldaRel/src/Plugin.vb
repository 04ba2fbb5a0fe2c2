Option Explicit On

Imports System
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports WeldaVan.XmlApi
Imports WeldaVan.DataWindow
Imports WeldaVan.CoreUI
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler

''' <summary>
''' The ClassId, InterfaceId and EventsId values must match the uuid entries in Plugin.clsidl. The
''' DispId noted beside each exported member matches its id there, so new members must not shift the
''' order of existing ones.
''' </summary>
<ComClass(Plugin.ClassId, Plugin.InterfaceId, Plugin.EventsId)> Public Class Plugin

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "16d7a564-8526-4abb-af7d-b0de2dfed475"
	Public Const InterfaceId As String = "f3cf5088-3fa9-4639-b868-4323bc9c1679"
	Public Const EventsId As String = "5eac472f-8732-4073-a86a-075a51f682d6"
#End Region

    WithEvents _tapiListener As TAPIListener
    ''' <summary>
    ''' Set by a numbers-list double click and consumed by the next dialingnumber event.
    ''' </summary>
    Dim _number As PhoneNumber
    ''' <summary>
    ''' The pending incoming call for the missed-call log. It is set when a search runs, and cleared
    ''' on answer or on idle.
    ''' </summary>
    Dim _lastIncomingNumber As PhoneNumber
    Dim _currentIncommingNumber As String
    Dim _events As Collection
    Dim _missedCallHelper As New MissedCallHelper

    ''' <summary>
    ''' The history record for the call in progress. It is created by onCallerID, onOffering or
    ''' onRingback; logged and cleared on busy, disconnect or idle; and discarded on dial tone.
    ''' </summary>
    Public CurrentCall As ActiveCall

    Enum CallHistoryType
        None = 0
        Incoming = 1
        Outgoing = 2
        Missed = 3
        MissedOutgoing = 4
        Busy = 5
    End Enum

    Public Class ActiveCall
        Public Property TelephoneNumber As String
        Public Property CallType As CallHistoryType
        Public Property StartTime As Date
        Public Property EndTime As Date

    End Class

	Public Function getpluginversion() As String    ' DispId 1
		getpluginversion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(2)
	End Function

	Public Function getpluginname() As String       ' DispId 2
		getpluginname = "WeldaVan CRM TAPI Telephony"
	End Function

	Public Function getplugindescription() As String        ' DispId 3
		getplugindescription = "WeldaVan CRM TAPI Telephony Integration"
	End Function

	Public Function getdeveloperid() As String      ' DispId 4
		getdeveloperid = "cgHC62?Wf_wxk]"
	End Function

	Public Function getdevelopername() As String    ' DispId 5
		getdevelopername = "WeldaVan"
	End Function

	Public Function getdeveloperweb() As String     ' DispId 6
		getdeveloperweb = "http://www.crm-vendor.example/"
	End Function

	Public Function getdeveloperemail() As String   ' DispId 7
		getdeveloperemail = "support@crm-vendor.example"
	End Function

	Public Function getdeveloperphone() As String   ' DispId 8
		getdeveloperphone = "+44 (0)1632 960000"
	End Function

	Public Function getpluginid() As String         ' DispId 9
		getpluginid = "aWgNqh;]gHjiw;"
	End Function

	''' <summary>
	''' The list is built lazily on the first call. geteventlist reads _events directly, so the host
	''' must call this method first.
	''' </summary>
	Public Function geteventlistcount() As Short    ' DispId 10
		If _events Is Nothing Then
			_events = New Collection
			_events.Add("application.login.after")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.dialingnumber.before")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.cb_configure.clicked.after")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.dw_numberstocall.doubleclicked.before")
            _events.Add("systemtray.menuitem.clicked.after")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.cb_answer.clicked.before")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.cb_hangup.clicked.before")
            _events.Add("w_tele2_frame.tab_summary.tabpage_phone.cb_callhistory.clicked.before")
        End If
		geteventlistcount = _events.Count()
	End Function

	''' <summary>
	''' Collection indexes are 1-based, so eventno runs from 1 to the value of geteventlistcount.
	''' </summary>
	Public Function geteventlist(ByRef eventno As Short) As String  ' DispId 11
        geteventlist = _events.Item(eventno)
	End Function

    ''' <summary>
    ''' No path assigns the return value, so the host always receives 0. Event ids without a Case
    ''' below are accepted and ignored.
    ''' </summary>
    Public Function processevent(ByRef eventid As String) As Short ' DispId 12
        Try
            If go_logger IsNot Nothing Then
                go_logger.WriteLine("In processevent, eventid: " & eventid, "crmtapi")
            End If

            ' The licence is checked on every event. Setting the WithEvents field to Nothing
            ' unhooks all TAPI event handlers in this class.
            If Not isTelephonyModuleLicensed() Then
                If go_logger IsNot Nothing Then
                    go_logger.WriteLine("Error: Telephony Module Not Licensed!", "crmtapi")
                End If
                _tapiListener = Nothing
                Exit Function
            End If

            Select Case eventid
                Case "application.login.after"
                    handleApplicationLoginAfter()
                Case "w_tele2_frame.tab_summary.tabpage_phone.cb_configure.clicked.after"
                    handleTelephonyConfigureClicked()
                Case "w_tele2_frame.tab_summary.tabpage_phone.dialingnumber.before"
                    handleDialingNumber()
                Case "w_tele2_frame.tab_summary.tabpage_phone.dw_numberstocall.doubleclicked.before"
                    handleNumbersDoubleClick()
                Case "systemtray.menuitem.clicked.after"
                    handleSysTrayMenuClick()
                Case "w_tele2_frame.tab_summary.tabpage_phone.cb_answer.clicked.before"
                    handleCallAnswerClick()
                Case "w_tele2_frame.tab_summary.tabpage_phone.cb_hangup.clicked.before"
                    handleCallHangupClick()
            End Select
        Catch ex As Exception
            ' Every handler failure ends here rather than propagating back through the COM call
            ' into the host.
            ExceptionManager.HandleError(ex)
        End Try
    End Function

#Region "Event Handlers"
    Private Sub handleApplicationLoginAfter()
        ' Show the Loading... dialog which checks for TAPI devices to use.
        ' Only one TAPI device is supported, select that automatically, if more than
        '   one is available, the user must select one using the Configure Telephony tab
        Dim lo_loadProgress As New frmLoadProgress
        ' ShowDialog blocks until the progress form closes, so the listener is fetched only after
        ' device detection has finished.
        lo_loadProgress.ShowDialog()
        go_logger.WriteLine("Application.login.after - Progress form completed", "crmtapi")

        ' Integrate the TAPIListener with the application, assign the listener locally,
        '   so that we can intercept error codes and apply different logic with link to
        '   the UI
        _tapiListener = lo_loadProgress.getTAPIListener()
        go_logger.WriteLine("Got TAPI Listener Object", "crmtapi")
    End Sub

    Private Sub handleTelephonyConfigureClicked()
        Dim lo_event As EventMessage
        Dim lo_response As EventMessage

        go_logger.WriteLine("Handling: cb_configure.clicked", "crmtapi")

        ' Prompt the user to select the dialling number
        ' Setup the response message.
        ' If user clicked OK, re-populate the telephony tab
        ' If the user clicked CANCEL, exit the function because the
        '   dialing process should not continue
        lo_response = New EventMessage
        lo_response.SetDataString("w_response_configuretelephony.cancel", "1")

        go_logger.WriteLine("showing config form", "crmtapi")
        _tapiListener.showConfigForm()
    End Sub

    Private Sub handleDialingNumber()
        Dim ls_number As String
        Dim lo_event As EventMessage
        Dim lo_response As EventMessage

        go_logger.WriteLine("Handling: dialing number", "crmtapi")

        ' Get the number, check if it is null, populate it if it is
        lo_event = New EventMessage
        ls_number = lo_event.GetDataValueString("w_tele2_frame.tab_summary.tabpage_phone.number")
        go_logger.WriteLine("About to dial: " & ls_number, "crmtapi")

        ' Check to see if we should use a the number from the list
        '   or create a new one from the number text
        Dim lo_number As PhoneNumber
        ' A number picked from the list takes priority over the typed number and is used once
        ' only. Clearing it stops a later typed number being replaced by a stale selection.
        If _number Is Nothing Then
            ' Create a new number object, type 2 = "outgoing"
            lo_number = New PhoneNumber
            lo_number.Number = ls_number
            lo_number.RecentNumberType = PhoneNumber.NumberType.ntOutgoing
            lo_number.DateAndTime_Renamed = Now
            go_logger.WriteLine("New number object created", "crmtapi")
        Else
            ' Use the number set by list_dbclick
            lo_number = _number
            ' Clear the number object, future numbers to dial
            '   must come from the list or typed
            _number = Nothing
            go_logger.WriteLine("using module level number object", "crmtapi")
        End If

        ' Dial the number and show the record on the screen (if any)
        go_logger.WriteLine("about to dial", "crmtapi")
        ' Passing False means dialling from this event never opens the matching record.
        dial(lo_number, False)
    End Sub

    Private Sub handleNumbersDoubleClick()
        Dim lo_event As EventMessage
        Dim lo_response As EventMessage
        Dim lx_numbers As XmlDocument
        Dim ls_numberObjectId As String
        Dim ls_numberType As String
        Dim ls_addPhoneDisp As String
        Dim ll_row As Integer
        Dim lo_node As XmlNode

        go_logger.WriteLine("Handling: Numbers list double clicked", "crmtapi")

        ' Get the XML list of numbers
        lo_event = New EventMessage
        go_logger.WriteLine("about to parse with DOM", "crmtapi")
        lx_numbers = New XmlDocument
        lx_numbers.LoadXml(lo_event.GetDataValueString("w_tele2_frame.tab_summary.tabpage_phone.dw_numberstocall.xml"))
        go_logger.WriteLine("Got xml for numbers list", "crmtapi")

        ' Get the row that was selected by the user and get the values
        '   of the used fields from the xml into local variables
        ll_row = lo_event.GetDataValueString("w_tele2_frame.tab_summary.tabpage_phone.dw_numberstocall.selectedrow")
        go_logger.WriteLine("Creating new number object", "crmtapi")

        ' Build a new number object for the number that was selected 
        '   by the user, and set it as 'the device that was used'
        _number = New PhoneNumber
        lo_node = lx_numbers.SelectSingleNode("/d_list_phonenumbers_tocall/d_list_phonenumbers_tocall_row[" & ll_row & "]/objectid")
        If lo_node IsNot Nothing Then
            ' Node exists, get the value
            _number.ObjectID = lo_node.InnerText
            go_logger.WriteLine("got object id: " & _number.ObjectID, "crmtapi")

            lo_node = lx_numbers.SelectSingleNode("/d_list_phonenumbers_tocall/d_list_phonenumbers_tocall_row[" & ll_row & "]/objecttype")
            ' A row that has an objectid is assumed to also have objecttype and addphonedesc. If
            ' either node is missing, lo_node is Nothing and InnerText throws.
            _number.ObjectType = lo_node.InnerText
            go_logger.WriteLine("got object type: " & _number.ObjectType, "crmtapi")

            lo_node = lx_numbers.SelectSingleNode("/d_list_phonenumbers_tocall/d_list_phonenumbers_tocall_row[" & ll_row & "]/addphonedesc")
            _number.AddPhoneDesc = lo_node.InnerText
            go_logger.WriteLine("got add phone desc: " & _number.AddPhoneDesc, "crmtapi")

            _number.RecentNumberType = PhoneNumber.NumberType.ntOutgoing
            _number.DateAndTime_Renamed = Now()
            go_logger.WriteLine("Phone number object configured")
        Else
            ' Number not found in xml, drop the empty _number object
            '   so the next dial uses the typed number
            _number = Nothing
        End If
    End Sub

    Private Sub handleIncomingCallRetrieveAfter(ByVal report As DataStore)
        Dim ldw_numbers As DataStore
        Dim lo_call As EventMessage
        Dim lo_response As EventMessage
        Dim ls_title As String
        Dim ls_text As String
        Dim li_rows As Integer
        Dim ls_addPhoneDesc As String
        Dim ls_desc1 As String
        Dim ls_desc2 As String
        Dim ls_idDisplay As String
        Dim ls_percentMatch As String
        Dim ls_matchDisplay As String
        Dim ls_statusFlag As String
        Dim ls_phoneNumber As String
        Dim ls_recordStatus As String

        go_logger.WriteLine("Handling: Incomming call list retrieved", "crmtapi")

        ' Setup some variables to use for the popup messge
        ' Get the incomming call information that were sent from the phone file
        lo_call = New EventMessage

        ' Get a string representing the actibuttons available for this call notification
        go_logger.WriteLine("Creating notify message", "crmtapi")

        ' Set default values
        ls_title = "Incoming Call"
        ls_text = ""
        li_rows = report.RowCount()

        ' Create an object that we'll use to log the call in history later
        Me._lastIncomingNumber = New PhoneNumber
        Me._lastIncomingNumber.DateAndTime_Renamed = Now

        ' Retrieve the number from the
        '    CLID but open nothing - only a message

        If li_rows = 0 Then
            _lastObjectType = ""
            _lastObjectID = ""
            ' Len returns 0 for Nothing as well as for "", so both count as no caller ID.
            If Len(_currentIncommingNumber) = 0 Then
                ' No CallerID recieved from the switchboard
                ls_text = "Unknown or withheld number"

                ' Save the last incoming number object
                Me._lastIncomingNumber.Number = ""
            Else
                ls_text = "Number: " & _currentIncommingNumber & vbCrLf & vbCrLf
                ls_text = ls_text & "No matching records found"
                Me._lastIncomingNumber.Number = _currentIncommingNumber
            End If
        Else
            ' Store the values that will be used to open the record
            '   on answer click if the record is not found in some go
            '   by the user
            _lastObjectType = report.GetItem(1, "objecttype")
            _lastObjectID = report.GetItem(1, "objectid")

            ' Store the values that will be used to display the info
            '   in the call notification dialog
            ls_desc1 = report.GetItem(1, "description1")
            ls_desc2 = report.GetItem(1, "description2")
            ls_idDisplay = report.GetItem(1, "objectidformattedstring")
            ls_percentMatch = report.GetItem(1, "percentmatch")
            ls_statusFlag = report.GetItem(1, "statusflag")
            ls_phoneNumber = report.GetItem(1, "phonenumber")

            ' Display the description for the record that matched the object
            ' Also show the formatted ID
            ls_text = ls_text & ls_desc1 & vbCrLf & ls_desc2 & " " & ls_idDisplay & vbCrLf

            ' Show the phone number that matched the object
            ls_text = ls_text & ls_phoneNumber & " "

            ' Add the % match to the message text
            ls_matchDisplay = ""
            If IsNumeric(ls_percentMatch) Then
                ' percentmatch is a fraction. For example, "0.75" becomes "75%". IsNumeric and
                ' CDbl both parse using the current culture.
                ls_matchDisplay = CStr(CDbl(ls_percentMatch) * 100) & "%"
                ls_text = ls_text & "(" & ls_matchDisplay & ")"
            End If

            ' This is an exact string comparison, so a value such as "1" or "1.0" is treated as a
            ' partial match. Only an exact match copies the object id and type into the history
            ' object.
            If ls_percentMatch = "1.00" Then
                ' Fill the last number object for history logging later
                Me._lastIncomingNumber.ObjectID = _lastObjectID
                Me._lastIncomingNumber.ObjectType = _lastObjectType
                Me._lastIncomingNumber.Number = _currentIncommingNumber
                Me._lastIncomingNumber.AddPhoneDesc = ls_addPhoneDesc
            Else
                ' Show a note below the text
                '   display that lets the user know this is a partial match
                ls_text = ls_text & vbCrLf & vbCrLf & "* Note: this is a partial match"

                ' Save the last incoming number object
                Me._lastIncomingNumber.Number = _currentIncommingNumber
            End If

            ' See if we can find the status flag on the dw

            If UCase(ls_statusFlag) = "L" Then
                ls_text = ls_text & vbCrLf & vbCrLf & "* Warning: This record is marked as 'left company'."
            End If

            If UCase(ls_statusFlag) = "D" Then
                ls_text = ls_text & vbCrLf & vbCrLf & "* Warning: This record is marked as deleted."
            End If
        End If

        ' Get the action to use for the call notification
        ls_text = ls_text & vbCrLf & vbCrLf

        Dim notifyAction As String
        ' A value of 1 makes a click answer the call. Any other value shows the telephony tab
        ' instead.
        If gl_notifyAction = CONST_NOTIFYACTION_ANSWERCALL Then
            ' Notify
            ' Tell the user that they can answer this call by clicking
            notifyAction = "tapianswercall"
            ls_text = ls_text & "Click to answer call"
        Else
            ' see telephony tab
            ' Tell the user to click and see the telephony tab which has the phone numbers
            notifyAction = "showtelephonytab"
            ls_text = ls_text & "Click to display the Telephony Tab"

        End If
        go_logger.WriteLine("Notify message created", "crmtapi")

        ' Post the notification
        Dim duration As Integer

        ' Choose an indefinite time
        duration = 1
        ShowNotification(ls_title, ls_text, duration, notifyAction)
        go_logger.WriteLine("Notify message displayed", "crmtapi")
    End Sub

    Private Sub handleSysTrayMenuClick()
    End Sub

    Private Sub handleCallAnswerClick()
        go_logger.WriteLine("Handling: call answer button clicked", "crmtapi")
        _tapiListener.answerCall()
        go_logger.WriteLine("call answer function finished", "crmtapi")
    End Sub

    Private Sub handleCallHangupClick()
        go_logger.WriteLine("Handling: call hang-up button clicked", "crmtapi")
        _tapiListener.hangupCall()
        go_logger.WriteLine("call hang-up function finished", "crmtapi")
    End Sub
#End Region

    Private _lastObjectType As String
    Private _lastObjectID As String
    Private _lastSearchedNumber As String
    Private Sub HandleIncomingCallNotification(ByVal number As String)
        ' A blank or whitespace-only number skips the search, so no popup is shown and
        ' _lastIncomingNumber is left as it was.
        If Trim(number) <> "" Then
            ' Retrieve the incoming call datawindow
            ' Get the string that will be displayed in the Incoming Call box
            ' Then, display the box and start the ringing process
            Me._lastSearchedNumber = number
            Using ldw_numbers As New DataStore("d_list_phonenumber_search")
                ' The Using block disposes the DataStore as soon as the handler returns, so
                ' handleIncomingCallRetrieveAfter must not keep a reference to report.
                ldw_numbers.Retrieve(number, 8)
                handleIncomingCallRetrieveAfter(ldw_numbers)
            End Using
        End If
    End Sub

    Public Function initialise() As Short ' DispId 13
        Return 1
    End Function

#Region "TAPI Listener Events"
    ''' <summary>
    ''' Both onCallerID and onOffering run the search and popup, so a call that raises both events
    ''' shows the popup twice.
    ''' </summary>
    Private Sub mo_tapiListener_onCallerID(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef as_number As String, ByRef ab_callIncoming As Boolean) Handles _tapiListener.CallerID
        Try
            Dim lo_action As WindowAction = New WindowAction
            Dim ls_number As String
            Dim ls_action As String

            go_logger.WriteLine("Received onCallerID Event", "crmtapi")

            ls_number = Me.formatIncomingNumber(as_number)

            ' Save the last incomming number that we've got
            Me._currentIncommingNumber = ls_number

            ' _currentIncommingNumber must be set before this call, because
            ' handleIncomingCallRetrieveAfter reads it to build the popup text.
            Me.HandleIncomingCallNotification(ls_number)

            ' Build the action
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.oncallerid"
            lo_action.SetWindowHandle(0)
            lo_action.SetAction(ls_action)
            lo_action.SetParameter("CallerID", ls_number)

            If ab_callIncoming Then
                lo_action.SetParameter("isincoming", "1")
            Else
                lo_action.SetParameter("isincoming", "0")
            End If
            go_logger.WriteLine("Posting windowaction: " & ls_action & " | CallerID: " & ls_number, "crmtapi")
            Dim rtnval As Integer = lo_action.PostAction()
            go_logger.WriteLine("Window Action Result: " & rtnval, "crmtapi")
            go_logger.WriteLine("End onCallerID event", "crmtapi")

            ' Unlike onOffering, this always replaces CurrentCall. A call that raises onOffering
            ' and then onCallerID therefore gets a fresh StartTime and the Incoming type.
            CurrentCall = New ActiveCall
            CurrentCall.TelephoneNumber = ls_number
            CurrentCall.StartTime = Now
            CurrentCall.CallType = CallHistoryType.Incoming
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onOffering(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef as_number As String) Handles _tapiListener.Offering
        Try
            Dim lo_action As WindowAction = New WindowAction
            Dim ls_action As String
            Dim ls_number As String
            Dim ln_rtnVal As Integer

            go_logger.WriteLine("Recieved onOffering event", "crmtapi")

            ls_number = Me.formatIncomingNumber(as_number)

            ' Save the last incomming number that we've got
            Me._currentIncommingNumber = ls_number

            ' Start the ringing process
            Me.HandleIncomingCallNotification(ls_number)

            ' Build the action
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onoffering"
            lo_action.SetWindowHandle(0)
            lo_action.SetAction(ls_action)
            lo_action.SetParameter("CallerID", ls_number)

            ' Post the action
            go_logger.WriteLine("Posting windowaction: " & ls_action & " | CallerID: " & ls_number, "crmtapi")
            ln_rtnVal = lo_action.PostAction()
            go_logger.WriteLine("Window Action Result: " & ln_rtnVal, "crmtapi")
            ' PostAction returns -100 when the action is unsupported, -1 on a posting error and 1
            ' on success. Err.Raise throws into the Catch below, so on failure the CurrentCall
            ' update at the end of this handler is skipped.
            Select Case ln_rtnVal
                Case -100
                    go_logger.WriteLine("Failed: Action not supported.", "crmtapi")
                    Err.Raise(-1100, "JaldaRel.mo_tapiListener_onOffering()", "Window action does not exist.")
                Case -1
                    go_logger.WriteLine("Failed: Error posting windowaction: " & lo_action.GetParameterValue("error"), "crmtapi")
                    Err.Raise(-1001, "JaldaRel.mo_tapiListener_onOffering()", lo_action.GetParameterValue("error"))
                Case 1
                    go_logger.WriteLine("Complete successfully", "crmtapi")
            End Select
            go_logger.WriteLine("End onOffering event", "crmtapi")

            ' Try to get this into the call history, may be overwritten by a answered call
            If CurrentCall Is Nothing Then
                CurrentCall = New ActiveCall
                CurrentCall.StartTime = Now
                CurrentCall.CallType = CallHistoryType.Missed
            End If
            CurrentCall.TelephoneNumber = ls_number
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A busy line ends the call immediately. The record is logged with type Busy and cleared.
    ''' </summary>
    Private Sub mo_tapiListener_onBusy(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer) Handles _tapiListener.Busy
        Try
            Dim ls_action As String

            go_logger.WriteLine("Received onBusy Event", "crmtapi")

            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onBusy"
            PostWndMsg(ls_action)
            go_logger.WriteLine("Window action posted", "crmtapi")

            If CurrentCall IsNot Nothing Then
                CurrentCall.CallType = CallHistoryType.Busy
                CurrentCall.EndTime = Now
                TelephonyHistory.Log(CurrentCall)
                CurrentCall = Nothing
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onConnected(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef ab_callIncoming As Boolean, ByRef as_number As String) Handles _tapiListener.Connected
        Try
            go_logger.WriteLine("Received onConnected Event", "crmtapi")
            Dim ls_number As String
            Dim lo_action As WindowAction = New WindowAction
            Dim ls_action As String

            ls_number = Me.formatIncomingNumber(as_number)

            ' Build the action to post
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onconnected"
            lo_action.SetWindowHandle(0)
            lo_action.SetAction(ls_action)

            If ab_callIncoming Then
                lo_action.SetParameter("isincoming", "1")

                ' If we have an object to open based on the # searched for
                ' this is the time to open it up
                If Trim(Me._lastObjectType) <> "" And Trim(Me._lastObjectID) <> "" Then
                    ' Objecttype and objectid both filled in, 
                    '   setup an open window action
                    Dim lo_windowAction As WeldaVan.UI.WindowAction
                    lo_windowAction = New WindowAction
                    lo_windowAction.SetAction("OpenWindow")
                    lo_windowAction.SetParameter("ObjectType", Me._lastObjectType)
                    lo_windowAction.SetParameter("ObjectId", Me._lastObjectID)

                    ' Post the action
                    lo_windowAction.PostAction()
                End If

                ' Update the incoming call entry 
                '   and set it's action to incoming # answered
                If Me._lastIncomingNumber IsNot Nothing Then
                    go_logger.WriteLine("Found last incoming number - [" _
                        & Me._lastIncomingNumber.Number _
                        & "," & Me._lastIncomingNumber.ObjectType _
                        & "," & Me._lastIncomingNumber.ObjectID & "]", "crmtapi")

                    Me._lastIncomingNumber.RecentNumberType = PhoneNumber.NumberType.ntIncoming
                    ' Dropping the pending incoming number once the call is answered is what stops
                    ' onIdle from logging the same call as missed. Keep this inside the incoming
                    ' branch.
                    Me._lastIncomingNumber = Nothing
                End If
            Else
                lo_action.SetParameter("isincoming", "0")
            End If
            lo_action.SetParameter("CallerID", ls_number)

            ' Post the action
            go_logger.WriteLine("Posting windowaction: " & ls_action, "crmtapi")
            Dim rtnval As Integer = lo_action.DoAction()
            go_logger.WriteLine("Window Action Result: " & rtnval, "crmtapi")

            go_logger.WriteLine("Incoming call notification hidden", "crmtapi")

            If CurrentCall IsNot Nothing Then
                ' The start time is reset at connect, so the logged duration runs from the answer,
                ' not from the first ring.
                CurrentCall.StartTime = Now
                If ab_callIncoming Then
                    CurrentCall.CallType = CallHistoryType.Incoming
                Else
                    CurrentCall.CallType = CallHistoryType.Outgoing
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onRingback(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, as_number As String) Handles _tapiListener.Ringback
        Try
            Dim ls_action As String

            go_logger.WriteLine("Received onRingback Event", "crmtapi")

            ' Build the command and post it
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onRingback"
            PostWndMsg(ls_action)
            go_logger.WriteLine("Window action posted", "crmtapi")

            If CurrentCall Is Nothing Then
                CurrentCall = New ActiveCall
            End If
            CurrentCall.StartTime = Now
            ' A ringing outgoing call is recorded as MissedOutgoing until onConnected changes it
            ' to Outgoing.
            CurrentCall.CallType = CallHistoryType.MissedOutgoing
            ' as_number is stored as received. It is not passed through formatIncomingNumber,
            ' unlike the numbers in the other handlers.
            CurrentCall.TelephoneNumber = as_number
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onDialTone(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer) Handles _tapiListener.DialTone
        Try
            Dim ls_action As String

            go_logger.WriteLine("Recieved dial tone Event.", "crmtapi")
            go_logger.WriteLine("Posting w_tele2_frame.tab_summary.tabpage_phone.onDialtone", "crmtapi")
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onDialtone"
            PostWndMsg(ls_action)
            go_logger.WriteLine("End dial tone event.", "crmtapi")

            ' Any call still in CurrentCall is discarded here without being written to
            ' TelephonyHistory.
            CurrentCall = Nothing
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onDisconnected(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer) Handles _tapiListener.Disconnected
        Try
            Dim ls_action As String

            go_logger.WriteLine("Received onDisconnected Event", "crmtapi")

            ' Build the command
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onDisconnected"
            PostWndMsg(ls_action)
            go_logger.WriteLine("Window Action Posted", "crmtapi")

            go_logger.WriteLine("Incoming call notification hidden", "crmtapi")

            ' Logging and clearing here means the onIdle that follows finds CurrentCall empty and
            ' does not log the call a second time.
            If CurrentCall IsNot Nothing Then
                CurrentCall.EndTime = Now
                TelephonyHistory.Log(CurrentCall)
                CurrentCall = Nothing
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub mo_tapiListener_onIdle(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer) Handles _tapiListener.Idle
        Try
            Dim ls_action As String

            go_logger.WriteLine("Received onIdle Event", "crmtapi")

            ' Build the window action and post it
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onIdle"
            PostWndMsg(ls_action)
            go_logger.WriteLine("Window Action Posted", "crmtapi")

            go_logger.WriteLine("Incoming call notification hidden", "crmtapi")

            ' If we have a last incomming number that we've not connected to:
            ' Insert the last incomming number into the log
            If gb_logMissedCalls And _lastIncomingNumber IsNot Nothing Then
                go_logger.WriteLine("Found last incoming number - [" _
                    & Me._lastIncomingNumber.Number _
                    & "," & Me._lastIncomingNumber.ObjectType _
                    & "," & Me._lastIncomingNumber.ObjectID & "]", "crmtapi")
                Me._lastIncomingNumber.RecentNumberType = PhoneNumber.NumberType.ntMissed
                _missedCallHelper.logMissedCall(Me._lastIncomingNumber)
                Me._lastIncomingNumber = Nothing
            End If

            If CurrentCall IsNot Nothing Then
                CurrentCall.EndTime = Now
                TelephonyHistory.Log(CurrentCall)
                CurrentCall = Nothing
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "UtilityFunctions"

    ''' <summary>
    ''' The raw number is returned unchanged when no report is configured, when the report returns
    ''' anything other than exactly one row, or when that row's value is empty. For example, 0 or 2
    ''' rows both return as_number.
    ''' </summary>
    Private Function formatIncomingNumber(ByVal as_number As String) As String
        Dim ldw_format As DataStore
        Dim ls_retrieveArgs() As String
        Dim ll_rows As Integer
        Dim lo_number As PhoneNumber

        ' ReDim with upper bound 0 gives a single-element array, which holds the one retrieval
        ' argument.
        ReDim ls_retrieveArgs(0)

        ' Check to see if we have a data window defined
        '   to format the number
        If Len(gs_inNumReport) > 0 Then
            ' We have a report type defined
            go_logger.WriteLine("About to Format Incoming Number: " & as_number, "crmtapi")

            ' Prepare the data window
            ls_retrieveArgs(0) = as_number
            go_inNumReportObject.SetRetrievalCriteria(ls_retrieveArgs)

            ' Get the number back from the data window and
            '   return that value instead of the number itself
            Dim rows As Integer = go_inNumReportObject.Retrieve()
            go_logger.WriteLine("Num Rows retrieved by formatting report: " & CStr(rows), "crmtapi")

            If rows = 1 Then
                formatIncomingNumber = go_inNumReportObject.GetItem(1, "new_tapi_in_number")
                go_logger.WriteLine("Reported new number: >>>" & formatIncomingNumber & "<<<", "crmtapi")
                ' clean garbage from dw
                If Len(formatIncomingNumber) = 0 Then
                    formatIncomingNumber = as_number
                End If

            Else
                formatIncomingNumber = as_number
            End If
        Else
            ' Return the number as it is
            go_logger.WriteLine("Not Formatting Incoming Number", "crmtapi")
            formatIncomingNumber = as_number
        End If
        go_logger.WriteLine("Formatted Incoming Number: " & formatIncomingNumber, "crmtapi")
    End Function

    Private Sub dial(ByRef ao_number As PhoneNumber, ByVal ab_showRecord As Boolean)
        Dim ls_number As String
        ' Set up objects necessary for posting a window action
        Dim lo_action As WeldaVan.UI.WindowAction
        Dim ln_rtnVal As Integer
        Dim ls_action As String

        go_logger.WriteLine("In dial() function", "crmtapi")

        ' Show the dialing prompt
        go_logger.WriteLine("About to show dialling", "crmtapi")
        lo_action = New WeldaVan.UI.WindowAction
        lo_action.SetWindowHandle(0)
        lo_action.SetAction("w_tele2_frame.tab_summary.tabpage_phone.showdialling")
        lo_action.SetParameter("Number", ao_number.getNumber())
        lo_action.DoAction()
        go_logger.WriteLine("Dialling prompt shown", "crmtapi")

        go_logger.WriteLine("Number added to recently dialed list", "crmtapi")

        ' Call the TAPI library
        ln_rtnVal = Me._tapiListener.dialNumber(ao_number.getNumber())
        go_logger.WriteLine("Got dial result: " & ln_rtnVal, "crmtapi")

        ' -2 means the line is in use and -3 is an unexpected error. -1 shows no message. Every
        ' negative result posts onIdle and exits, so no record is opened when dialling fails.
        If ln_rtnVal < 0 Then
            go_logger.WriteLine("There was a dialling error", "crmtapi")
            ' There was an error dialing, handle it here
            Select Case ln_rtnVal
                ' Line in use
                Case -2
                    MessageBox.Show(WeldaVan.UI.Config.ParentForm, "The telephony line is already in use, please finish your current call before making a new one.", "Telephony Line In Use")
                Case -3
                    ' Unexpected error, report that an error occured
                    MessageBox.Show(Config.ParentForm, "An error occurred while making the call", "TAPI Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Case -1
            End Select

            ' Post an action to set the onIdle time again
            '   since a call was terminated without the need for a disconnect event
            ls_action = "w_tele2_frame.tab_summary.tabpage_phone.onIdle"
            PostWndMsg(ls_action)

            Exit Sub
        End If

        ' Call was successfull, notify user that the call was dialed (debug)
        go_logger.WriteLine("Number dialed with tapi listener object", "crmtapi")

        ' Show the record (if any) on screen
        If ab_showRecord And Len(ao_number.ObjectType) > 0 Then
            go_logger.WriteLine("About to show record in MIBELOR", "crmtapi")
            lo_action = New WeldaVan.UI.WindowAction
            go_logger.WriteLine("Window Action Re-created", "crmtapi")
            lo_action.ShowApplication()
            lo_action.SetAction("openwindow")
            lo_action.SetWindowHandle(0)
            lo_action.SetParameter("objecttype", ao_number.ObjectType)
            lo_action.SetParameter("objectid", ao_number.ObjectID)
            lo_action.PostAction()
            go_logger.WriteLine("Window action completed", "crmtapi")
        End If
    End Sub

#End Region


End Class
