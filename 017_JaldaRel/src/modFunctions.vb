''' <summary>
''' Wraps host-application services used by the telephony code: a cached module-licence check,
''' window actions posted to the host, popup notifications and system-tray menu items. The licence
''' result is stored in module-level fields and only re-queried periodically, so repeated checks
''' stay cheap. Most window-action helpers set handle 0 and an action name plus parameters, then run
''' DoAction. PostWndMsg reports failure codes -100 and -1 in a message box, while the tray-menu
''' helpers raise them as errors. One notification client is created for the module and reused by
''' every popup. EscapeSQLChars is used to quote text before it is placed into SQL strings.
''' </summary>
Module modFunctions
    '
    ' Variable used for keeping track of the number of calls made for license checking
    ' - to ensure these calls do not slow the utility.
    '
    Private ml_licensedCheckCount As Integer

    ''' <summary>
    ''' With a limit of 5, the counter runs from 1 to 6 between queries, so the database is queried
    ''' once every six calls.
    ''' </summary>
    Private Const LICENSE_CHECK_LIMIT = 5

    ''' <summary>
    ''' Holds the last queried result and is False until the first check runs.
    ''' </summary>
    Private mb_telephonyModuleLicensed As Boolean

    Private _notificationClient As New WeldaVan.UI.Notifications.Client

    '
    ' Checks to see if the CRM Telephony module is licensed
    '
    Function isTelephonyModuleLicensed() As Boolean
        ' Trace: the first call sees 0, queries and leaves 1. The next five calls return the
        ' cached value and raise the counter to 6. The seventh call resets it to 0 and queries
        ' again.
        If ml_licensedCheckCount > LICENSE_CHECK_LIMIT Then ml_licensedCheckCount = 0

        If ml_licensedCheckCount = 0 Then
            mb_telephonyModuleLicensed = IsModuleLicensed("telephony")
        End If

        ml_licensedCheckCount = ml_licensedCheckCount + 1

        isTelephonyModuleLicensed = mb_telephonyModuleLicensed
    End Function

    '
    ' Checks if the given module is licensed
    '
    Private Function IsModuleLicensed(ByRef as_moduleName As String) As Boolean
        Dim lo_syntax As New WeldaVan.XmlApi.SqlSyntaxList
        Dim ls_licensed As String

        ' Only rows with enabled = 1 are considered, and the module name is quote-escaped first.
        lo_syntax.GenerateFromSyntax("SELECT dba.Modules.licensed FROM dba.Modules WHERE dba.Modules.module = '" + EscapeSQLChars(as_moduleName) + "' AND dba.Modules.enabled = 1")

        ' A Retrieve result of zero is treated as unlicensed.
        If lo_syntax.Retrieve() = 0 Then
            ' module is not licensed
            IsModuleLicensed = False
        Else
            ls_licensed = lo_syntax.GetItem(1, "Modules_licensed")

            ' Only the exact text "1" counts as licensed, so "true" or " 1" give False.
            IsModuleLicensed = (ls_licensed = "1")
        End If
    End Function

    '
    ' Posts a window action message
    '
    Sub PostWndMsg(ByRef as_action As String)
        Dim lo_windowAction As New WeldaVan.UI.WindowAction
        Dim ll_retVal As Integer

        lo_windowAction.SetWindowHandle(0)
        lo_windowAction.SetAction(as_action)

        ll_retVal = lo_windowAction.DoAction
        ' Only -100 and -1 produce a message, and any other return value passes silently.
        If ll_retVal = -100 Then
            ' window action does not exist
            MsgBox("The Window Action '" + as_action + "' does not exist!", MsgBoxStyle.Critical, "MIBELOR Telephony Error")
        ElseIf ll_retVal = -1 Then
            MsgBox("The Window Action '" + as_action + "' was posted by encountered errors." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Error description: " + lo_windowAction.GetParameterValue("error"), MsgBoxStyle.Critical, "MIBELOR Telephony Error")
        End If
    End Sub


    '
    ' Creates a popup notification in the bottom right of the screen
    '
    Sub ShowNotification(ByRef as_notificationTitle As String, ByRef as_notificationText As String, ByRef al_notificationIcon As Integer, ByRef as_notifyAction As String)
        Dim lo_windowAction As New WeldaVan.UI.Notifications.WindowActionNotifyAction

        ' This action name is what the host runs when the user clicks the popup. MissedCallHelper
        ' passes "showcallhistory" here.
        lo_windowAction.Action = as_notifyAction
        lo_windowAction.Type = WeldaVan.UI.Notifications.WindowActionNotifyAction.ActionType.WA_ONCLICK

        ' The fixed phone icon path is always used for the popup image.
        _notificationClient.ShowNotification(as_notificationTitle, as_notificationText, "system:Icons\General\Phone\Phone.png", "", 0, lo_windowAction)
    End Sub

    Sub HideNotification(ByRef as_guid As String)
        Dim lo_windowAction As New WeldaVan.UI.WindowAction

        go_logger.WriteLine("HideNotification(" + as_guid + ")", "crmtapi")

        lo_windowAction.SetAction("hidesystraynotification")
        lo_windowAction.SetWindowHandle(0)
        lo_windowAction.SetParameter("systraynotifyguid", as_guid)
        ' The result of DoAction is not examined here.
        lo_windowAction.DoAction()
    End Sub

    '
    ' Adds a systray menu item and returns the assigned index of the item
    '
    Function AddSystrayMenuItem(ByRef as_text As String, ByRef al_parent As Integer) As Integer
        Dim llo_windowAction As New WeldaVan.UI.WindowAction
        Dim ll_retVal As Integer
        Dim ls_itemIndex As String

        llo_windowAction.SetWindowHandle(0)
        llo_windowAction.SetAction("addsystraymenuitem")
        llo_windowAction.SetParameter("systraymenuitemtext", as_text)
        ' The parent index is sent as text, since parameters are strings.
        llo_windowAction.SetParameter("systraymenuparentitem", CStr(al_parent))

        ll_retVal = llo_windowAction.DoAction
        If ll_retVal = -100 Then
            ' Failures are raised as errors, so callers must trap them: -2100 means the action is
            ' missing, and -2001 carries the host's error text.
            Err.Raise(-2100, "JaldaRel.Functions.AddSystrayMenuItem()", "Window action does not exist.")
        ElseIf ll_retVal = -1 Then
            Err.Raise(-2001, "JaldaRel.Functions.AddSystrayMenuItem()", llo_windowAction.GetParameterValue("error"))
        End If

        ls_itemIndex = llo_windowAction.GetParameterValue("systraymenuitemindex")
        ' A missing or non-numeric index returns 0.
        If IsNumeric(ls_itemIndex) Then
            AddSystrayMenuItem = CInt(ls_itemIndex)
        Else
            AddSystrayMenuItem = 0
        End If
    End Function

    '
    ' removes the systray menu item at the given index
    '
    Sub RemoveSystemTrayMenuItem(ByVal al_itemIndex As Integer)
        go_logger.WriteLine("start RemoveSystemTrayMenuItem", "crmtapi")

        Dim llo_windowAction As New WeldaVan.UI.WindowAction
        Dim ll_retVal As Integer

        go_logger.WriteLine("about to remove item index: " + CStr(al_itemIndex), "crmtapi")

        llo_windowAction.SetWindowHandle(0)
        llo_windowAction.SetAction("removesystraymenuitem")
        llo_windowAction.SetParameter("systraymenuitemindex", CStr(al_itemIndex))

        ll_retVal = llo_windowAction.DoAction
        ' The result is logged before it is checked, so failures still leave a log line.
        go_logger.WriteLine("doaction result: " + CStr(ll_retVal), "crmtapi")
        If ll_retVal = -100 Then
            Err.Raise(-2100, "JaldaRel.Functions.AddSystrayMenuItem()", "Window action does not exist.")
        ElseIf ll_retVal = -1 Then
            Err.Raise(-2001, "JaldaRel.Functions.AddSystrayMenuItem()", llo_windowAction.GetParameterValue("error"))
        End If

        go_logger.WriteLine("end RemoveSystemTrayMenuItem", "crmtapi")
    End Sub

    '
    ' Escapes the single quotes in the given SQL syntax
    '
    Function EscapeSQLChars(ByRef as_input As String) As String
        ' Each single quote is doubled, so O'Brien becomes O''Brien, and no other characters are
        ' altered.
        EscapeSQLChars = Replace(as_input, "'", "''")
    End Function
End Module
