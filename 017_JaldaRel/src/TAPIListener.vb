' Wraps a telephony line object from etTT37 so the rest of the program can dial, answer and hang
' up, and can receive call progress as this class's own events. initObject must run before any
' other member touches the line: it sets the registry application name, loads every setting from
' the registry and then creates and activates the line. Each line callback is re-raised only when
' its call handle matches the line's current call handle (dial tone excepted), and numbers pass
' through trimming and optional prefix stripping first. dialNumber adds the external prefix to
' numbers longer than the internal length, and stripPrefixFromIncomingNumber can remove it again
' when connected and ringback events report the number.
Imports System
Imports System.Threading
Imports WeldaVan.UI
Imports WeldaVan.UI.Config
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Form
Imports WeldaVan.UI.Messaging
Imports WeldaVan.UI.Misc
Imports etTT37
Imports System.Data.SqlClient

Public Class TAPIListener
	Inherits WeldaVan.BaseObject

#Region "Class properties"
	''' <summary>
	''' Declared WithEvents so the Handles clauses below attach to whichever line object initObject
	''' most recently assigned here.
	''' </summary>
	Private WithEvents _line As etTT37.etLine
	''' <summary>
	''' Each event passes the line handle and the call handle; the number arguments are already
	''' trimmed and run through stripPrefixFromIncomingNumber.
	''' </summary>
	Public Event Offering(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef as_number As String)
	Public Event Connected(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef ab_callisincoming As Boolean, ByRef as_number As String)
	Public Event Busy(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer)
	Public Event DialTone(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer)
	Public Event Disconnected(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer)
	Public Event Idle(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer)
	Public Event Ringback(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByVal as_number As String)
	Public Event CallerID(ByRef al_lineHandle As Integer, ByRef al_callHandle As Integer, ByRef as_number As String, ByRef ab_callisincoming As Boolean)

	''' <summary>
	''' Caller ID events are passed on only when this holds exactly 1; any other value suppresses
	''' them.
	''' </summary>
	Private _respondToCallerIDEvents As Integer
	Private _externalPrefix As String
	Private _internalNumberLength As Integer
	''' <summary>
	''' Kept private and loaded only from the registry; stripping happens only when this equals 1.
	''' </summary>
	Private _stripPrefixOnIncoming As Integer
	Private _deviceName As String
	Private _deviceId As Integer
	Private _firstConfig As Integer
	Private _enabled As Integer

#End Region


#Region "Properties"

	''' <summary>
	''' Values set through these properties stay in force only until the next initObject, which
	''' reloads the backing fields from the registry.
	''' </summary>
	Public Property RespondToCallerIDEvents() As Integer
		Get
			Return Me._respondToCallerIDEvents
		End Get
		Set(value As Integer)
			Me._respondToCallerIDEvents = value
		End Set
	End Property

	Public Property ExternalPrefix() As String
		Get
			Return Me._externalPrefix
		End Get
		Set(value As String)
			Me._externalPrefix = value
		End Set
	End Property

	Public Property InternalNumberLength() As Integer
		Get
			Return Me._internalNumberLength
		End Get
		Set(value As Integer)
			Me._internalNumberLength = value
		End Set
	End Property
	
	Public Property DeviceName() As String
		Get
			Return Me._deviceName
		End Get
		Set(value As String)
			Me._deviceName = value
		End Set
	End Property

	Public Property DeviceID() As Integer
		Get
			Return Me._deviceId
		End Get
		Set(value As Integer)
			Me._deviceId = value
		End Set
	End Property
	
	Public Property FirstConfig() As Integer
		Get
			Return Me._firstConfig
		End Get
		Set(value As Integer)
			Me._firstConfig = value
		End Set
	End Property
	
	Public Property Enabled() As Integer
		Get
			Return Me._enabled
		End Get
		Set(value As Integer)
			Me._enabled = value
		End Set
	End Property
	
#End Region

#Region "Constructor"

	Public Sub New()
		MyBase.New(New WeldaVan.App)

	End Sub

#End Region
	
	''' <summary>
	''' Reads each setting with VB's GetSetting under the application name in gs_fullRegAppName,
	''' falling back to the given default. CInt raises an exception if a stored value is not
	''' numeric, and initObject does not catch it.
	''' </summary>
	Private Sub getSettingsFromRegistry()

		Me.AppObject.GetLogger.WriteLine("In getSettingsFromRegistry()", "crmtapi")
		
		Me._respondToCallerIDEvents = CInt(GetSetting(gs_fullRegAppName, "Advanced", "CallerIDEvents", CONST_REG_KEY_CALLERID_DEFAULT))
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", Advanced, CallerIDEvents, " & CONST_REG_KEY_CALLERID_DEFAULT & ": " & Me._respondToCallerIDEvents, "crmtapi")

		Me._externalPrefix = GetSetting(gs_fullRegAppName, "Dialling", "ExternalPrefix", "")
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", Dialling, ExternalPrefix, " & ": " & Me._externalPrefix, "crmtapi")

		Me._internalNumberLength = CInt(GetSetting(gs_fullRegAppName, "Dialling", "InternalNumberLength", CONST_REG_KEY_INTERNALNUMBERLENGTH_DEFAULT))
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", Dialling, InternalNumberLength, " & CONST_REG_KEY_INTERNALNUMBERLENGTH_DEFAULT & ": " & Me._internalNumberLength, "crmtapi")

		Me._stripPrefixOnIncoming = CInt(GetSetting(gs_fullRegAppName, "Dialling", "StripPrefixOnIncoming", CONST_REG_KEY_STRIPPREFIXONINCOMING_DEFAULT))
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", Dialling, StripPrefixOnIncoming, " & CONST_REG_KEY_STRIPPREFIXONINCOMING_DEFAULT & ": " & Me._stripPrefixOnIncoming, "crmtapi")

		Me._deviceName = GetSetting(gs_fullRegAppName, "DeviceConfig", "DeviceName", "")
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", DeviceConfig, DeviceName, " & ": " & Me._deviceName, "crmtapi")

		Me._deviceId = CInt(GetSetting(gs_fullRegAppName, "DeviceConfig", "DeviceID", CONST_REG_KEY_DEVICEID_DEFAULT))
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", DeviceConfig, DeviceID, " & CONST_REG_KEY_DEVICEID_DEFAULT & ": " & Me._deviceId, "crmtapi")
		
		Me._enabled = CInt(GetSetting(gs_fullRegAppName, "AppSettings", "Enabled", CONST_REG_KEY_ENABLED_DEFAULT))
		Me.AppObject.GetLogger.WriteLine("Got Setting: " & gs_fullRegAppName & ", AppSettings, Enabled, " & CONST_REG_KEY_ENABLED_DEFAULT & ": " & Me._enabled, "crmtapi")

		
		Me.AppObject.GetLogger.WriteLine("Got All Settings", "crmtapi")
		
	End Sub
	
	''' <summary>
	''' Can be called again, as showConfigForm does. Any previous line is deactivated first, and a
	''' fresh line object then replaces it.
	''' </summary>
	Public Sub initObject(ByVal as_regAppExt As String)

		If Me._line IsNot Nothing Then Me._line.DeviceActive = False
		Me._line = New etLine
		Me._line.AboutCompany = "WeldaVan"
		Me._line.AboutLevel = "Express"
		Me._line.AboutSerialNumber = "YOUR-SERIAL-NUMBER"
		Me._line.AboutUser = "Jane Example"
		' Must be set before getSettingsFromRegistry runs, because every registry read uses this
		' name.
		gs_fullRegAppName = "JaldaRel" & as_regAppExt
		Me._line.Enabled = True

		'First Lets Get All Of Our Settings From the Registry
		getSettingsFromRegistry
		
		'Do we want TAPI to be enabled?
		If Me.Enabled = 1 Then
			Me._line.DeviceID = Me.DeviceID
				
			' Errors are only logged. Set-up continues, and the activation check below reports
			' whether the line actually came up.
			If Me._line.ErrorNumber <> 0 Then
				Me.AppObject.GetLogger().WriteLine("Error setting device: " & Me._line.ErrorText, "crmtapi")
			End If

			' initialize the device with our settings
			Me._line.CallCalledIDMaskNumber = "0000000000000000000;0;*"
			Me._line.CallCallerIDMaskNumber = "0000000000000000000;0;*"
			Me._line.CallCallerIDFormatName = False
			Me._line.PrivilegeMonitor = True
			Me._line.PrivilegeOwner = True
			Me._line.DeviceActive = True  ' this is essentially initialize
			If Me._line.ErrorNumber <> 0 Then
				Me.AppObject.GetLogger().WriteLine("Error initializing device: " & Me._line.ErrorText, "crmtapi")
			End If

			If Not Me._line.DeviceActive Then
				Me.AppObject.GetLogger().WriteLine("Error activating device: " & Me._line.ErrorText, "crmtapi")
			End If
			Me.AppObject.GetLogger().WriteLine("Device: " & Me._line.DeviceName & ":" & Me._line.DeviceID & "; Active = " & Me._line.DeviceActive, "crmtapi")
			Me.AppObject.GetLogger().WriteLine("Ready!", "crmtapi")
			' Calls the idle handler directly with handle 0, so Idle is raised only if the line's
			' current call handle is also 0.
			mo_line_OnIdleEvent(0)
		End If

	End Sub

	''' <summary>
	''' The form works on the live line object. Afterwards initObject rebuilds the line and rereads
	''' the registry, so changes saved by the form take effect.
	''' </summary>
	Public Sub showConfigForm()
		Me.AppObject.getLogger.WriteLine("About to show config form", "crmtapi")
		Dim lfrmConfig As New frmConfig
		lfrmConfig.etLine = Me._line
		lfrmConfig.ShowDialog(Config.ParentForm)
		lfrmConfig.Dispose()
		initObject(gs_regAppExtension)
		Me.AppObject.getLogger.WriteLine("Object Reloaded", "crmtapi")
	End Sub
	
	Private Sub mo_line_OnBusy(ByVal callHandle As Integer) Handles _line.OnBusyEvent
		Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onBusy(): Got busy tone.", "crmtapi")
		
		' this event received with custom info (on Critical info) 
		If callHandle = Me._line.CallHandle Then
			'make sure the object has processed its stuff
			Me.AppObject.GetLogger().WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
			System.Threading.Thread.Sleep(10)	
			RaiseEvent Busy(Me._line.LineHandle, callHandle)
		Else
			Me.AppObject.GetLogger().WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
		End If
	End Sub

	Private Sub mo_line_OnCallerID(ByVal callHandle As Integer) Handles _line.OnCallerIDEvent
		
		' Returns before any logging, so suppressed caller ID events leave no trace in the log.
		If Me._respondToCallerIDEvents <> 1 Then
			Exit Sub
		End If
		Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onCallerID(" & Me._line.CallCallerIDNumber & "): Caller ID infomation changed " _
					& " [CallerIDName=" & Me._line.CallCallerIDName & ";CallerIDNumber=" & Me._line.CallCallerIDNumber _
					& "]", "crmtapi")

		' this event received with custom info (on Critical info) 
		If callHandle = Me._line.CallHandle Then
			Me.AppObject.GetLogger().WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
			Dim ls_number As String = Trim(Me._line.CallCallerIDNumber)
			'If we need to strip a prefix off
			ls_number = stripPrefixFromIncomingNumber(ls_number)
			' The incoming flag comes from the same origin test that the Connected event uses.
			RaiseEvent CallerID(Me._line.LineHandle, callHandle, ls_number, checkCallIncoming(Me._line.CallOrigin))
		Else
			Me.AppObject.GetLogger().WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
		End If

	End Sub

	Private Sub mo_line_OnConnected(ByVal callHandle As Integer) Handles _line.OnConnectedEvent
		Dim ls_number As String
		Try
			Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onConnected(" & Me._line.StringLINECALLORIGIN(Me._line.CallOrigin) & "): " & "Call connected; Origin = " & Me._line.StringLINECALLORIGIN(Me._line.CallOrigin), "crmtapi")
				
			' this event received with custom info (on Critical info) 
			If callHandle = Me._line.CallHandle Then
				Me.AppObject.GetLogger().WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
				'Check to see if the call is incoming
				Dim lb_callIncoming As Boolean = checkCallIncoming(Me._line.CallOrigin)
				' Incoming calls report the caller ID number; outgoing calls report the number
				' that dialNumber stored in CallPhoneNumber.
				If lb_callIncoming Then
					ls_number = Trim(Me._line.CallCallerIDNumber)
					'If we need to strip a prefix off
					ls_number = stripPrefixFromIncomingNumber(ls_number)
				Else
					' The stored number may carry the prefix added by dialNumber. With prefix "9",
					' internal length 4 and stripping on, dialling "12345" stores "912345", and
					' the stripping here reports "12345" again.
					ls_number = stripPrefixFromIncomingNumber(Trim(Me._line.CallPhoneNumber))
				End If
				RaiseEvent Connected(Me._line.LineHandle, callHandle, lb_callIncoming, ls_number)
			Else
				Me.AppObject.GetLogger().WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
			End If
				
		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try

	End Sub

	Private Sub mo_line_OnDialtone(ByVal callHandle As Integer) Handles _line.OnDialtoneEvent
		Try
			Me.AppObject.GetLogger().WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onDialtone(): Dial tone detected.", "crmtapi")

			' Unlike the other handlers, this one raises the event without comparing call handles.
			RaiseEvent DialTone(Me._line.LineHandle, callHandle)
				
		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try

	End Sub

	Private Sub mo_line_OnDisconnected(ByVal callHandle As Integer) Handles _line.OnDisconnectedEvent
		Try
			Me.AppObject.GetLogger().WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onDisconnected(): Disconnected from call.", "crmtapi")
				
			' this event received with custom info (on Critical info) 
			If callHandle = Me._line.CallHandle Then
				Me.AppObject.GetLogger.WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
				RaiseEvent Disconnected(Me._line.LineHandle, callHandle)
			Else
				Me.AppObject.GetLogger.WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
			End If

		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Sub mo_line_OnIdleEvent(ByVal callHandle As Integer) Handles _line.OnIdleEvent
		Try
			Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onIdle(): Device is idle.", "crmtapi")
			' this event received with custom info (on Critical info) 
			
			If callHandle = Me._line.CallHandle Then
				Me.AppObject.GetLogger.WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
				RaiseEvent Idle(Me._line.LineHandle, callHandle)
			Else
				Me.AppObject.GetLogger.WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
			End If
			
		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Sub mo_line_OnOffering(ByVal callHandle As Integer) Handles _line.OnOfferingEvent
		Dim ls_number As String
		Try

			Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onOffering(" & ls_number & "): Incoming call, Number = " & ls_number, "crmtapi")

			' this event received with custom info (on Critical info) 
			If callHandle = Me._line.CallHandle Then
				Me.AppObject.GetLogger.WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
				ls_number = Trim(Me._line.CallCallerIDNumber)
				Me.AppObject.GetLogger().WriteLine("onOffering - number: " & ls_number, "crmtapi")
				'If we need to strip a prefix off
				ls_number = stripPrefixFromIncomingNumber(ls_number)
				RaiseEvent Offering(Me._line.LineHandle, callHandle, ls_number)
			Else
				Me.AppObject.GetLogger().WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
			End If
				
		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try
	End Sub

	Private Sub mo_line_OnRingBack(ByVal callHandle As Integer) Handles _line.OnRingbackEvent
		Try
			Me.AppObject.GetLogger.WriteLine("[l=" & Me._line.LineHandle & ";c=" & callHandle & "] Event onRingBack(): Ring Ring!", "crmtapi")
			' this event received with custom info (on Critical info) 
			If callHandle = Me._line.CallHandle Then
				Me.AppObject.GetLogger.WriteLine("Call Handles Match, Raising Event - object handle: " & Me._line.CallHandle, "crmtapi")
				
				'Get the call number so in the future we can do on ringback call recognition
				'If we need to strip a prefix off
				RaiseEvent Ringback(Me._line.LineHandle, callHandle, stripPrefixFromIncomingNumber(Trim(Me._line.CallPhoneNumber)))
			Else
				Me.AppObject.GetLogger.WriteLine("Call Handles Did Not Match - object handle: " & Me._line.CallHandle, "crmtapi")
			End If
			
		Catch ex As Exception
			WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
		End Try

	End Sub

	''' <summary>
	''' Treats the call as incoming if the origin bitmask contains any of the inbound, external or
	''' internal flags. Each flag is tested with And so that extra bits do not matter. An origin
	''' carrying none of the three returns False.
	''' </summary>
	Private Function checkCallIncoming(ByVal al_callOrigin As Integer) As Boolean
		Me.AppObject.GetLogger.WriteLine("In checkCallIncoming()", "crmtapi")
		Me.AppObject.GetLogger.WriteLine("LineCallOrigin: " & al_callOrigin, "crmtapi")
		If _
			((al_callOrigin And LineCallOriginEnum.LINECALLORIGIN_INBOUND) = LineCallOriginEnum.LINECALLORIGIN_INBOUND) Or _
			((al_callOrigin And LineCallOriginEnum.LINECALLORIGIN_EXTERNAL) = LineCallOriginEnum.LINECALLORIGIN_EXTERNAL) Or _
			((al_callOrigin And LineCallOriginEnum.LINECALLORIGIN_INTERNAL) = LineCallOriginEnum.LINECALLORIGIN_INTERNAL) _
			Then
			Me.AppObject.GetLogger.WriteLine("Call is incoming", "crmtapi")
			checkCallIncoming = True
		Else
			Me.AppObject.GetLogger.WriteLine("Call is not incoming", "crmtapi")
			checkCallIncoming = False
		End If
		Me.AppObject.GetLogger.WriteLine("About to return from checkCallIncoming()", "crmtapi")
	End Function

	''' <summary>
	''' Removes the external prefix only when stripping is set to 1 and the number begins with the
	''' prefix. With prefix "9", "90123" becomes "0123", while "80123" is returned unchanged.
	''' </summary>
	Private Function stripPrefixFromIncomingNumber(ByVal as_number As String) As String
		Me.AppObject.GetLogger.WriteLine("In stripPrefixFromIncomingNumber()", "crmtapi")
		Dim ls_NewNumber As String = as_number
		Me.AppObject.GetLogger.WriteLine("ml_stripPrefixOnIncoming: " & Me._stripPrefixOnIncoming, "crmtapi")
		If Me._stripPrefixOnIncoming = 1 Then
			Me.AppObject.GetLogger.WriteLine("Strip prefix option was set", "crmtapi")
			Dim ll_PrefixLength As Integer = Len(Me._externalPrefix)
				
			Me.AppObject.GetLogger.WriteLine("Prefix: " & Me._externalPrefix, "crmtapi")
			
			Me.AppObject.GetLogger.WriteLine("Prefix Len: " & ll_PrefixLength, "crmtapi")
			' With an empty prefix, Left returns an empty string that matches, and Mid from
			' position 1 returns the whole number, so nothing is removed.
			Dim ls_NumberPrefix As String = Left(as_number, ll_PrefixLength)
			
			Me.AppObject.GetLogger.WriteLine("Num Prefix: " & ls_NumberPrefix, "crmtapi")
			If ls_NumberPrefix = Me._externalPrefix Then
				ls_NewNumber = Mid(as_number, ll_PrefixLength + 1)
				Me.AppObject.GetLogger.WriteLine("Prefix Matches - New number: " & ls_NewNumber, "crmtapi")
			End If
		End If
		Me.AppObject.GetLogger.WriteLine("stripPrefixFromIncomingNumber() complete", "crmtapi")
		Return ls_NewNumber
	End Function

	''' <summary>
	''' Returns 0 on success, -1 if the device is not active, -2 if a call is already active, and -3
	''' if CallDial reports failure.
	''' </summary>
	Public Function dialNumber(ByVal as_number As String) As Integer

		Me.AppObject.getLogger.WriteLine("dialNumber(" & as_number & ")", "crmtapi")
		Dim li_return As Integer = 0
		' Numbers longer than InternalNumberLength count as external. With length 4 and prefix
		' "9", "1234" is dialled as is and "12345" becomes "912345".
		If Len(as_number) > Me.InternalNumberLength Then
			as_number = Me.ExternalPrefix & as_number
			Me.AppObject.getLogger.WriteLine("Added prefix to number - new number: " & as_number, "crmtapi")
		End If
		
		' The prefix is added before these checks, but the number reaches the line only in the
		' final branch.
		If Not Me._line.DeviceActive Then
			Me.AppObject.getLogger.WriteLine("Dial Number Error: Device was not active", "crmtapi")
			li_return = -1
		ElseIf Me._line.CallActive Then
			Me.AppObject.getLogger.WriteLine("Dial Number Error: Line already active", "crmtapi")
			li_return = -2
		Else
			' The number must be stored on the line before CallDial, which takes no argument. It
			' stays there for the connected and ringback handlers to read.
			Me._line.CallPhoneNumber = as_number
			If Not Me._line.CallDial Then
				Me.AppObject.getLogger.WriteLine("Dial Number Error: Error returned from middleware", "crmtapi")
				li_return = -3
			Else
				Me.AppObject.getLogger.WriteLine("End of dialNumber()", "crmtapi")
			End If
		End If
		
		Return li_return
		
	End Function

	''' <summary>
	''' Acts on the line's current call without the device and call checks that dialNumber makes.
	''' </summary>
	Public Sub answerCall()
		Me.AppObject.getLogger.WriteLine("answerCall()", "crmtapi")
		Me._line.CallAnswer
		Me.AppObject.getLogger.WriteLine("End of answerCall()", "crmtapi")
	End Sub
	
	Public Sub hangupCall()
		Me.AppObject.getLogger.WriteLine("hangupCall()", "crmtapi")
		Me._line.CallHangup
		Me.AppObject.getLogger.WriteLine("End of hangupCall()", "crmtapi")
	End Sub
	
	''' <summary>
	''' Returns Nothing for the base class's internal object.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function
	
End Class
