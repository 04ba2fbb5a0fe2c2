''' <summary>
''' The call history: each finished call is kept in the CallHistory registry section, newest first,
''' up to the configured recently-dialled size.
''' </summary>
Module TelephonyHistory

    Public Sub Log(ByVal ao_call As Plugin.ActiveCall)
        Dim ll_size As Integer = Val(GetSetting(gs_fullRegAppName, "RecentlyDialled", "MenuSize", 30))
        For ll_index As Integer = ll_size - 1 To 1 Step -1
            Dim ls_entry As String = GetSetting(gs_fullRegAppName, CONST_REG_SECTION_CALLHISTORY, "Call" & ll_index, "")
            If ls_entry <> "" Then SaveSetting(gs_fullRegAppName, CONST_REG_SECTION_CALLHISTORY, "Call" & (ll_index + 1), ls_entry)
        Next
        If ll_size > 0 Then
            SaveSetting(gs_fullRegAppName, CONST_REG_SECTION_CALLHISTORY, "Call1", CInt(ao_call.CallType) & ";" & ao_call.TelephoneNumber & ";" & ao_call.StartTime.ToString("s") & ";" & ao_call.EndTime.ToString("s"))
        End If
    End Sub

End Module
