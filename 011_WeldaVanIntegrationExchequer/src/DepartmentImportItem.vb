Imports WeldaVan.Integration
Imports Enterprise04
Imports WeldaVan.Import
Public Class DepartmentImportItem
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
        Return "Department"
    End Function

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return DirectCast(GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport("zaccounts.exch_department", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds = DirectCast(GetTargetDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).
                              GetUpdateableReport("zaccounts.exch_department",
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
        Dim cCCDepartment As ICCDept3 = Nothing
        Dim iCode As String
        Dim iDescr As String

        Try

            ' Set the department points to the Toolkit
            '  Note the Exchequer syntax is a little confusing here
            cCCDepartment = ExchequerToolkit.Department
            Dim retVal As Integer = 0

            '==================== Certify connection ==================================
            toolkit = ExchequerToolkit
            toolkit.SystemSetup.Refresh()

            ' Reset the datastore
            SourceReport.Reset()

            cCCDepartment.Index = TCCDeptIndex.CostCCIdx


            'Get the first thing that matches our constraint
            retVal = cCCDepartment.GetFirst

            If retVal = 0 Then
                'We matched something!

                'Loop thru results until there are no matches
                '  (see while condition at end of loop)
                Do While retVal = 0 AndAlso (ScheduleItem Is Nothing OrElse Not ScheduleItem.StopRequested)
                    rowCount = SourceReport.InsertRow()
                    If rowCount < 1 Then Throw New ApplicationException("Error while inserting rows.")

                    iCode = Trim(cCCDepartment.cdCode)
                    iDescr = Trim(cCCDepartment.cdName)

                    'If Name is blank - set it to the Code value
                    If iDescr = "" Then iDescr = iCode

                    'Populate a new row in the datastore with the data
                    '  from Exchequer
                    SourceReport.SetItem(rowCount, "customsort",
                                                ImportItem.HashString(OperatingCompany & iCode))
                    SourceReport.SetItem(rowCount, "exch_department_code", iCode)
                    SourceReport.SetItem(rowCount, "exch_department_description", iDescr)
                    SourceReport.SetItem(rowCount, "exch_department_obsolete",
                                                If(cCCDepartment.cdInactive, "1", "0"))

                    'Get the next potential match
                    '  It will stay in this loop as longe as there are
                    '  potential matches to load
                    ExchequerRecords += 1
                    retVal = cCCDepartment.GetNext
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(ExchequerRecords))
            Else
                'We didn't find any records that match our constraint
                '  Get the error message
                msg = toolkit.LastErrorString
                If Not msg.Contains("end of file reached") Then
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

            If cCCDepartment IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(cCCDepartment)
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
