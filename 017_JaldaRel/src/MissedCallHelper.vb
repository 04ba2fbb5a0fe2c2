'
' Missed call helper class
'
<System.Runtime.InteropServices.ProgId("MissedCallHelper_NET.MissedCallHelper")> _
Public Class MissedCallHelper
    ''' <summary>
    ''' Counts calls logged on this instance since creation or the last reset. It starts at 0, so
    ''' the first call logged shows 1.
    ''' </summary>
    Private ml_missedCallCount As Integer

    '
    ' Logs a new missed call, keeping count of all calls logged so far
    '
    Public Sub logMissedCall(ByRef ao_number As PhoneNumber)
        Dim ls_title, ls_text, ls_callsStr, ls_missedStr As String

        go_logger.WriteLine("About to log missed call", "crmtapi")
        ' The count goes up before the text is built, so the notification includes this call. For
        ' example, the third call shows "3 Missed Calls".
        ml_missedCallCount = ml_missedCallCount + 1

        ' Singular wording only when the count is exactly 1.
        If ml_missedCallCount = 1 Then
            ls_callsStr = "call"
            ls_missedStr = "Call"
        Else
            ls_callsStr = "calls"
            ls_missedStr = "Calls"
        End If

        ls_title = CStr(ml_missedCallCount) + " Missed " + ls_missedStr
        ls_text = "You have " + CStr(ml_missedCallCount) + " missed " + ls_callsStr + "." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "The last missed call was from:" + Chr(13) + Chr(10) + ao_number.toString_Renamed() + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "At:" + Chr(13) + Chr(10) + CStr(ao_number.DateAndTime_Renamed) + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Click this notification to display your Call History."

        ShowNotification(ls_title, ls_text, CONST_NOTIFYACTION_ANSWERCALL, "showcallhistory")
    End Sub

    '
    ' Resets the missed call counter - this will be done automatically when the number of missed calls are viewed in the PhoneNumber list
    '
    Public Sub resetMissedCallCount()
        ml_missedCallCount = 0
    End Sub

End Class
