' Recalculates every price on the open quote through a stored procedure, then refreshes the
' detail. It first checks whether quotes in the current status may be edited at all, and then asks
' the user to confirm.
Imports WeldaVan.UI.CRM.Detail

Friend Class RecalculateDetailAction

    Shared Function Run(detail As BaseDetail) As Boolean
        Dim quoteHdrTempOrder As String = detail.GetDetailReport().GetItem(1, "quotehdr_temporder")
        Dim allowEditValue = CStr(detail.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar("SELECT allowedit FROM dba.quotestatus WHERE quotestatuscode = ?", quoteHdrTempOrder))
        Dim allowEdit As Boolean = False
        ' "YES" allows editing, while "ADMIN" or "DBA" allows it for administrators only. Any
        ' other value allows it only when blank or null, so "NO" denies editing and an empty value
        ' allows it.
        Select Case UCase(allowEditValue)
            Case "YES"
                allowEdit = True
            Case "ADMIN", "DBA"
                allowEdit = detail.AppObject.GetCurrentUser.HasRole(WeldaVan.XmlApi.User.UserRole.Administrator)
            Case Else
                allowEdit = String.IsNullOrWhiteSpace(allowEditValue)
        End Select
        If Not allowEdit Then
            MessageBox.Show(Config.ParentForm, "Your system configuration prevents anyone from editing quotes of this status.", Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Only Yes runs the recalculation; No and Cancel both leave the quote as it is.
        If MessageBox.Show(Config.ParentForm, "Are you sure you want to recalculate all the prices on this quote?", "Recalculate", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim sql = "call dba.api_business_quotehdr_recalculate(?)"
            Dim pKey = App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql, detail.GetObjectId())
            ' Reloads the detail so it shows the prices the server computed.
            detail.PerformAction("Quote Refresh")
        End If

        ' Run returns False on every path, including after a successful recalculation.
        Return False
    End Function
End Class
