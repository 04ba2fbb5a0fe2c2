<Collection("Exchequer company")>
Public Class DebugTmp
    <Fact>
    Public Sub Dump()
        Dim app = TestApp.Create()
        Dim m = app.GetConnectionFactory().GetConnectionManager()
        Dim f As New Import.DataStoreFactory(app)
        Dim ds = f.GetUpdateableReport("zaccounts.exch_jc_job", New List(Of String) From {"opco_code", "code", "description"})
        ds.SetTransaction(m.GetTransactionObject())
        ds.Retrieve("T11")
        Dim r = ds.InsertRow(0)
        ds.SetItem(r, "exch_jc_job_opco_code", "T11")
        ds.SetItem(r, "exch_jc_job_code", "DBG1")
        ds.SetItem(r, "exch_jc_job_description", "x")
        Dim rc = ds.Update()
        Dim n = m.ExecuteScalar("select count(*) from zaccounts.exch_jc_job where code = 'DBG1'")
        m.ExecuteNonQuery("delete from zaccounts.exch_jc_job where code = 'DBG1'")
        Throw New Exception("rc=" & rc & " n=" & CStr(n) & " syntax=" & ds.Syntax.Substring(0, Math.Min(1500, ds.Syntax.Length)))
    End Sub
End Class
