''' <summary>
''' The call history: each finished call is written to dba.telephony_history (type, number, start, end and the CRM
''' user), where the CRM's Telephony History report (d_list_telephony_history) reads it.
''' </summary>
Module TelephonyHistory

    Public Sub Log(ByVal ao_call As Plugin.ActiveCall)
        Dim lo_app = WeldaVan.App.SharedInstance
        lo_app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("INSERT INTO dba.telephony_history (calltype, telephonenumber, starttime, endtime, userid) VALUES (?, ?, ?, ?, ?)",
            CInt(ao_call.CallType), If(ao_call.TelephoneNumber, ""), ao_call.StartTime, ao_call.EndTime, lo_app.GetUserID())
    End Sub

End Module
