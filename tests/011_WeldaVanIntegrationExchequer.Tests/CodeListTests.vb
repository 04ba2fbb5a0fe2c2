' Checks that each of 011's code-list import items copies the records of one Exchequer JSON file
' into its CRM table for company T11, and that a second run updates existing rows rather than
' adding new ones. Each fact writes the file with WriteFile and runs the item inside a Using block
' through RunImport. It fails with the joined messages if any errors come back, then compares the
' table, read through Rows as pipe-joined strings, with the expected list. xUnit builds a new
' instance for every fact, so the constructor and Dispose bracket each one.
Imports WeldaVan.Database

''' <summary>
''' 011's imports of Exchequer's code lists (cost centres, departments, general ledger codes, job types and job analyses) into the CRM's copies in
''' schema zaccounts, and of its VAT rates.
''' </summary>
<Collection("Exchequer company")>
Public Class CodeListTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh App for each fact. The connection manager below comes from it, and the import items
    ''' are built on it.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    ''' <summary>
    ''' Starts the OData service, rebuilds the data directory and the company's registrations, then
    ''' calls Dispose. That clears rows left by an earlier fact or an aborted run, which would
    ''' otherwise add to or change the expected rows.
    ''' </summary>
    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        Dispose()
    End Sub

    ''' <summary>
    ''' Deletes the company's rows from every table these facts fill, both before and after each
    ''' fact. The general ledger table names its company column opco; the other tables use
    ''' opco_code.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from zaccounts.exch_cost_centre where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_department where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_general_ledger where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.vatrate where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_jc_job_type where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from zaccounts.exch_jc_analysis where opco_code = ?", Opco)
    End Sub


    <Fact>
    Public Sub CostCentres_ComeFromTheToolkitAndALaterRunUpdatesThem()
        ' STH has an empty name, so the expected row shows its code, STH, as the description.
        WriteFile("costcentres", "[{'cdCode': 'NTH', 'cdName': 'North'}, {'cdCode': 'STH', 'cdName': ''}]")
        Using item As New CostCentreImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"NTH|North|0", "STH|STH|0"}, Rows(_manager, "select code, description, obsolete from zaccounts.exch_cost_centre where opco_code = ? order by code"))

        ' Second run: NTH is renamed and flagged inactive. The existing row should change to
        ' "North East" with obsolete 1, while STH stays as it was.
        WriteFile("costcentres", "[{'cdCode': 'NTH', 'cdName': 'North East', 'cdInactive': true}, {'cdCode': 'STH', 'cdName': ''}]")
        Using item As New CostCentreImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"NTH|North East|1", "STH|STH|0"}, Rows(_manager, "select code, description, obsolete from zaccounts.exch_cost_centre where opco_code = ? order by code"))
    End Sub

    <Fact>
    Public Sub Departments_ComeFromTheToolkit()
        WriteFile("departments", "[{'cdCode': 'SVC', 'cdName': 'Service'}]")
        Using item As New DepartmentImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"SVC|Service|0"}, Rows(_manager, "select code, description, obsolete from zaccounts.exch_department where opco_code = ? order by code"))
    End Sub

    <Fact>
    Public Sub GeneralLedgerCodes_ComeFromTheToolkitWithTheirTypeAndParent()
        ' Code 40 has an empty name and no glParent. The expected rows show its code used as the
        ' description, type 4 stored as Heading and a parent of 0. Code 4000's type 0 is stored as
        ' ProfitLoss with parent 40.
        WriteFile("generalledger", "[{'glCode': 4000, 'glName': 'Sales', 'glType': 0, 'glParent': 40}, {'glCode': 40, 'glName': '', 'glType': 4}]")
        Using item As New GeneralLedgerImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"40|40|Heading|0|0", "4000|Sales|ProfitLoss|40|0"}, Rows(_manager, "select glcode, description, gltype, glparent, obsolete from zaccounts.exch_general_ledger where opco = ? order by glcode"))
    End Sub

    <Fact>
    Public Sub VatRates_AreOneRowACountryTypeTransactionTypeAndVatCode()
        ' VAT rates come from the VATRates list in the system file, not from a file of their own.
        ' The fraction 0.175 is expected back as the percentage 17.5, with trim_scale dropping the
        ' trailing zeros.
        WriteFile("system", "{'VATRates': [{'svCode': 'S', 'svDesc': 'Standard', 'svRate': 0.175}]}")
        Using item As New VATRateImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' One Exchequer rate yields 200 rows for the company in all. The next assertion checks
        ' only the eight rows for tax code S.
        Assert.Equal(200, CInt(_manager.ExecuteScalar("select count(*) from dba.vatrate where opco_code = ?", Opco)))
        ' Standard transactions carry the rate at home and in the rest of the EU; type U also to U countries.
        Assert.Equal({"H|S|Standard|17.5", "H|U|Standard|17.5", "N|S|Standard|0", "N|U|Standard|0", "R|S|Standard|17.5", "R|U|Standard|17.5", "U|S|Standard|0", "U|U|Standard|17.5"},
                     Rows(_manager, "select countrytype, transactiontype, description, trim_scale(rate) from dba.vatrate where opco_code = ? and taxcode = 'S' order by 1, 2"))
    End Sub

    <Fact>
    Public Sub JobTypes_ComeFromTheToolkitsJobCosting()
        ' As with cost centres, SVC's empty name should be replaced by its code.
        WriteFile("jobtypes", "[{'jtCode': 'INST', 'jtName': 'Installation'}, {'jtCode': 'SVC', 'jtName': ''}]")
        Using item As New JobTypesImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"INST|Installation", "SVC|SVC"}, Rows(_manager, "select code, description from zaccounts.exch_jc_job_type where opco_code = ? order by code"))
    End Sub

    <Fact>
    Public Sub JobAnalyses_ComeFromTheToolkitsJobCostingWithTheirLedgerCodes()
        ' Type, line type and the profit and loss ledger code are expected to reach the table
        ' unchanged.
        WriteFile("jobanalyses", "[{'anCode': 'LAB', 'anDescription': 'Labour', 'anType': 2, 'anLineType': 1, 'anPandLGL': 5000}]")
        Using item As New JobAnalysesImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"LAB|Labour|2|1|5000"}, Rows(_manager, "select code, description, type, line_type, pnl_ledger_code from zaccounts.exch_jc_analysis where opco_code = ? order by code"))
    End Sub
End Class
