' Checks the job path between the CRM and an Exchequer company. JobFactory creates a CRM job in
' Exchequer, reports whether a code exists and gives the next free code. JobImportItem sends
' offline CRM jobs out and brings Exchequer's jobs into zaccounts.exch_jc_job. Each test starts
' from the job type and offline job that the constructor seeds, plus the JSON files the test
' writes. It then checks both the table rows and what ends up in jobs.json in the company's data
' directory.
Imports WeldaVan.Database

''' <summary>
''' 011's job factory writes the CRM's jobs into Exchequer through the connection of the operating company, which 006
''' opens with the registered extension (the toolkit on the company's data directory).
''' </summary>
<Collection("Exchequer company")>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own app and its own run of
    ''' the constructor's seeding.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        ' Dispose runs first to delete job and job type rows that an earlier failed run may have
        ' left for this company, so the inserts below start from nothing.
        Dispose()
        _manager.ExecuteNonQuery("insert into zaccounts.exch_jc_job_type (opco_code, code, description) values (?, 'INST', 'Installation')", Opco)
        ' The quoted price is an integer with its decimal count: 125050 with quotedcurrdec 2 is
        ' 1250.50. The first test expects to read that back from jobs.json as jrQuotePrice 1250.5.
        _manager.ExecuteNonQuery("insert into zaccounts.exch_jc_job (opco_code, code, description, type_code, contact, quoted_price, quotedcurrdec, cataloguecode) values (?, 'T11JOB1', 'Boiler install', 'INST', 'Ann Baker', 125050, 2, 'OFFLINE')", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rows are deleted in the reverse order of the constructor's inserts, jobs before the job
        ' types they name.
        _manager.ExecuteNonQuery("delete from zaccounts.exch_jc_job where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_jc_job_type where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub Job_IsCreatedInExchequerOnceAndTheNextCodeSkipsIt()
        Dim factory As New JobFactory(_app)
        Using jobs As DataWindow.DataStore = factory.GetNewJobDataStore()
            jobs.AddSelectCriteria("opco_code = 'T11'")
            jobs.Retrieve()
            Assert.Equal(1, jobs.RowCount)

            Assert.False(factory.JobExists(Opco, "T11JOB1"))
            factory.CreateJob(jobs, 1)
            Assert.True(factory.JobExists(Opco, "T11JOB1"))
            ' Once T11JOB1 exists in Exchequer, the next code for the prefix T11JOB is numbered 2.
            Assert.Equal("T11JOB2", factory.GetNextJobCode(Opco, "T11JOB"))
            ' A code Exchequer already has is not created twice.
            Assert.Throws(Of InvalidOperationException)(Sub() factory.CreateJob(jobs, 1))
        End Using
        ' The created job's fields are read back from jobs.json, and the price is written in
        ' pounds rather than pence.
        Dim stored As String = IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "jobs.json"))
        Assert.Contains("""jrDesc"": ""Boiler install""", stored)
        Assert.Contains("""jrQuotePrice"": 1250.5", stored)
    End Sub

    <Fact>
    Public Sub JobImport_SendsTheOfflineJobsToExchequerAndBringsExchequersJobsBack()
        ' The currency and customer files give the incoming job's currency 1 and account ACME01
        ' entries to refer to.
        WriteFile("system", "{'Currencies': [{'scSymbol': 'GBP'}, {'scSymbol': 'GBP'}]}")
        WriteFile("customers", "[{'acCode': 'ACME01'}]")
        WriteFile("jobs", "[{'jrCode': 'T11EXJ', 'jrDesc': 'Site survey', 'jrAcCode': 'ACME01', 'jrStartDate': '20260105', 'jrQuotePrice': 99.99, 'jrQuotePriceCurr': 1}]")
        Using item As New JobImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Dim jobs As New List(Of String)
        ' Ordering by code puts T11EXJ before T11JOB1, matching the expected array. The imported
        ' price 99.99 is stored as 9999 and the date 20260105 as 2026-01-05.
        Using reader = _manager.ExecuteReader("select code, description, sledger_code, quoted_price, start_date, cataloguecode from zaccounts.exch_jc_job where opco_code = ? order by code", Opco)
            While reader.Read()
                ' Each row becomes one pipe-joined string, with nulls as empty, dates as
                ' yyyy-MM-dd and other values through ToString, so a whole row compares as a
                ' single string.
                jobs.Add(String.Join("|", Enumerable.Range(0, 6).Select(Function(i) If(reader.IsDBNull(i), "", If(TypeOf reader.GetValue(i) Is Date, CDate(reader.GetValue(i)).ToString("yyyy-MM-dd"), reader.GetValue(i).ToString())))))
            End While
        End Using
        ' Exchequer's job comes in (catalogue SYSTEM); the CRM's offline job is sent to Exchequer and keeps its catalogue.
        Assert.Equal({"T11EXJ|Site survey|ACME01|9999|2026-01-05|SYSTEM", "T11JOB1|Boiler install||125050||OFFLINE"}, jobs)
        ' The offline job has been written to Exchequer's jobs.json as well as staying in the
        ' table.
        Assert.Contains("T11JOB1", IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "jobs.json")))
    End Sub

    <Fact>
    Public Sub JobImport_TakesAJobQuotedInTheConsolidatedCurrencyWithoutASymbol()
        ' Currency 0 is the first Currencies entry, which has no scSymbol. The job must still
        ' import, with no currency code stored.
        WriteFile("system", "{'Currencies': [{}, {'scSymbol': 'GBP'}]}")
        WriteFile("jobs", "[{'jrCode': 'T11EXJ', 'jrDesc': 'Site survey', 'jrQuotePrice': 99.99, 'jrQuotePriceCurr': 0}]")
        ' Deleting the seeded job leaves the imported job as the only expected row.
        _manager.ExecuteNonQuery("delete from zaccounts.exch_jc_job where opco_code = ?", Opco)
        Using item As New JobImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"T11EXJ|9999|"}, Rows(_manager, "select code, quoted_price, coalesce(quotedcurr, '') from zaccounts.exch_jc_job where opco_code = ?"))
    End Sub
End Class
