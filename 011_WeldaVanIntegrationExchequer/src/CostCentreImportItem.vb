Imports WeldaVan.Integration
Imports Sybase.DataWindow
Imports WeldaVan.DataWindow
Imports Enterprise04
Imports WeldaVan.Import
Public Class CostCentreImportItem
    Inherits ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        SetTargetPrimaryKeys({"customsort"})
    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Cost Centres"
    End Function

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return DirectCast(GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport("zaccounts.exch_cost_centre", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds = DirectCast(GetTargetDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).
                              GetUpdateableReport("zaccounts.exch_cost_centre",
                                                  GetTargetColumns, Nothing, Nothing, "customsort")
        ds.AddSelectCriteria(String.Format("opco = '{0}'", Replace(OperatingCompany, "'", "''")))
        Return ds
    End Function
    Protected Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return WeldaVan.Database.ConnectionModule.Departments
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim rowCount As Integer = 0
        Dim ExchequerRecords As Integer = 0
        Dim msg As String
        Dim toolkit As IToolkit3
        Dim cCostCentre As ICCDept3 = Nothing
        Dim iCode As String
        Dim iDescr As String

        Try

            ' Set the cost centre points to the Toolkit
            '  Note the Exchequer syntax is a little confusing here
            cCostCentre = ExchequerToolkit.CostCentre
            Dim retVal As Integer = 0

            '==================== Certify connection ==================================
            toolkit = ExchequerToolkit
            toolkit.SystemSetup.Refresh()

            ' Reset the datastore
            SourceReport.Reset()

            cCostCentre.Index = TCCDeptIndex.CostCCIdx


            'Get the first thing that matches our constraint
            retVal = cCostCentre.GetFirst

            If retVal = 0 Then
                'We matched something!

                'Loop thru results until there are no matches
                '  (see while condition at end of loop)
                Do While retVal = 0 AndAlso (ScheduleItem Is Nothing OrElse Not ScheduleItem.StopRequested)
                    rowCount = SourceReport.InsertRow()
                    If rowCount < 1 Then Throw New ApplicationException("Error while inserting rows.")

                    iCode = Trim(cCostCentre.cdCode)
                    iDescr = Trim(cCostCentre.cdName)

                    'If Name is blank - set it to the Code value
                    If iDescr = "" Then iDescr = iCode

                    'Populate a new row in the datastore with the data
                    '  from Exchequer
                    SourceReport.SetItem(rowCount, "customsort",
                                                ImportItem.HashString(OperatingCompany & iCode))
                    SourceReport.SetItem(rowCount, "exch_cost_centre_code", iCode)
                    SourceReport.SetItem(rowCount, "exch_cost_centre_description", iDescr)
                    SourceReport.SetItem(rowCount, "exch_cost_centre_obsolete", If(cCostCentre.cdInactive, "1", "0"))

                    'Get the next potential match
                    '  It will stay in this loop as longe as there are
                    '  potential matches to load
                    ExchequerRecords += 1
                    retVal = cCostCentre.GetNext
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(ExchequerRecords))
            Else
                'We didn't find any records that match our constraint
                '  Get the error message
                msg = toolkit.LastErrorString
                If Not LCase(msg).Contains("end of file reached") Then
                    Throw New ApplicationException(msg)
                Else
                    'Tell our hosts that we wrote nothing:
                    OnMessage("No records found in the Exchequer data.")
                    Return -1
                End If
            End If

            SourceReport.ResetUpdateStatus()
            Return rowCount
        Finally

            If cCostCentre IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(cCostCentre)
            End If
            GC.Collect()
        End Try
    End Function


    Private Shared Function GetSourceColumns() As List(Of String)
        Dim columns As New List(Of String)
        columns.AddRange(GetColumns())
        columns.Add("(space(32)) as customsort")
        Return columns
    End Function

    Private Shared Function GetTargetColumns() As List(Of String)
        Dim columns As New List(Of String) From {"opco_code"}
        columns.AddRange(GetColumns())
        columns.Add("(hash(string(opco_code, code))) as customsort")
        Return columns
    End Function

    Private Shared Function GetColumns() As IEnumerable(Of String)
        Dim columns As New List(Of String)
        columns.AddRange({"code", "description", "obsolete", "cataloguecode"})
        Return columns
    End Function
End Class
