' Loads general ledger accounts from Exchequer into a source datastore and compares them against
' the zaccounts.exch_general_ledger table, filtered to the current operating company. Each account
' is identified by customsort. The source side fills this key in code with a hash of the operating
' company plus the GL code. The target side computes it in SQL as hash(string(opco, glCode)).
' Neither side is declared pre-sorted, and catalogue priority checks are turned off. The Exchequer
' load walks the ledger through the toolkit's COM object, maps each record onto a datastore row,
' and always releases that object afterwards.
Imports WeldaVan.Integration
Imports Sybase.DataWindow
Imports WeldaVan.DataWindow
Imports Enterprise04
Imports WeldaVan.Import
Imports WeldaVan.Database
Public Class GeneralLedgerImportItem
    Inherits ExchequerImportItem


    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        PerformCataloguePriorityChecks = False
        SetTargetPrimaryKeys({"customsort"})
    End Sub

#Region "Datastores"
    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' The source query returns customsort as 32 blanks, and LoadSourceFromExchequer fills in
        ' the real key for each row.
        Return DirectCast(GetSourceDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).GetUpdateableReport("zaccounts.exch_general_ledger", GetSourceColumns)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Dim ds = DirectCast(GetTargetDataStoreFactory(), WeldaVan.DataWindow.DataStoreFactory).
                              GetUpdateableReport("zaccounts.exch_general_ledger",
                                                  GetTargetColumns, Nothing, Nothing, "customsort")
        ' Single quotes in the company code are doubled so the SQL literal stays intact, so A'B
        ' becomes 'A''B'.
        ds.AddSelectCriteria(String.Format("opco = '{0}'", Replace(OperatingCompany, "'", "''")))
        Return ds
    End Function

    Private Shared Function GetSourceColumns() As List(Of String)
        Dim columns As New List(Of String)
        columns.AddRange(GetColumns())
        columns.Add("(space(32)) as customsort")
        Return columns
    End Function

    Private Shared Function GetTargetColumns() As List(Of String)
        Dim columns As New List(Of String) From {"opco"}
        columns.AddRange(GetColumns())
        ' The target key is computed by the database from opco and glCode, so its rows line up
        ' with the hash written on the source side.
        columns.Add("(hash(string(opco, glCode))) as customsort")
        Return columns
    End Function

    Private Shared Function GetColumns() As IEnumerable(Of String)
        Dim columns As New List(Of String)
        columns.AddRange({"glCode", "description", "glType", "glParent", "obsolete"})
        Return columns
    End Function
#End Region

    Public Overrides Function GetTitle() As String
        Return "General Ledger"
    End Function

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

    Protected Overrides Function LoadSourceFromExchequer() As Long
        Dim rowCount As Integer = 0
        Dim ExchequerRecords As Integer = 0
        Dim msg As String
        Dim toolkit As IToolkit3
        Dim cGeneralLedger As IGeneralLedger2 = Nothing
        Dim glCode As Integer
        Dim glName As String

        Try

            ' Set the general ledger points to the Toolkit
            cGeneralLedger = ExchequerToolkit.GeneralLedger
            Dim retVal As Integer = 0

            '==================== Certify connection ==================================
            toolkit = ExchequerToolkit
            toolkit.SystemSetup.Refresh()

            ' Reset the datastore
            SourceReport.Reset()

            ' The code index is selected before GetFirst, so GetFirst and GetNext walk the ledger
            ' through that index.
            cGeneralLedger.Index = TGeneralLedgerIndex.glIdxCode


            'Get the first thing that matches our constraint
            retVal = cGeneralLedger.GetFirst

            If retVal = 0 Then
                'We matched something!

                'Loop thru results until there are no matches
                '  (see while condition at end of loop)
                Do While retVal = 0 AndAlso (ScheduleItem Is Nothing OrElse Not ScheduleItem.StopRequested)
                    rowCount = SourceReport.InsertRow()
                    ' rowCount holds the row number returned by the last InsertRow, and that
                    ' number is what the function returns.
                    If rowCount < 1 Then Throw New ApplicationException("Error while inserting rows.")

                    glCode = cGeneralLedger.glCode
                    glName = Trim(cGeneralLedger.glName)

                    ' A blank name falls back to the code, so code 2010 with an empty name gets
                    ' the description "2010".
                    If glName = "" Then glName = CStr(glCode)


                    'Populate a new row in the datastore with the data
                    '  from Exchequer
                    SourceReport.SetItem(rowCount, "customsort", ImportItem.HashString(OperatingCompany & Convert.ToString(glCode)))

                    SourceReport.SetItemDouble(rowCount, "exch_general_ledger_glcode", glCode)
                    SourceReport.SetItem(rowCount, "exch_general_ledger_description", glName)
                    SourceReport.SetItem(rowCount, "exch_general_ledger_gltype", GetGlType(cGeneralLedger.glType))
                    SourceReport.SetItemDouble(rowCount, "exch_general_ledger_glparent", cGeneralLedger.glParent)
                    ' The inactive flag is stored as the text "1" or "0".
                    SourceReport.SetItem(rowCount, "exch_general_ledger_obsolete", If(cGeneralLedger.glInactive, "1", "0"))

                    'Get the next potential match
                    '  It will stay in this loop as longe as there are
                    '  potential matches to load
                    ExchequerRecords += 1
                    retVal = cGeneralLedger.GetNext
                Loop
                OnSourceEndRetrieved(Me, New Sybase.DataWindow.EndRetrieveEventArgs(ExchequerRecords))
            Else
                'We didn't find any records that match our constraint
                '  Get the error message
                msg = toolkit.LastErrorString
                ' When GetFirst finds nothing, an end-of-file message means the ledger is empty
                ' and the function returns -1. Any other toolkit error is raised.
                If Not msg.Contains("end of file reached") Then
                    Throw New ApplicationException(msg)
                Else
                    'Tell our hosts that we wrote nothing:
                    OnMessage("No records found in the Exchequer data.")
                    Return -1
                End If
            End If

            ' This clears the insert flags on the freshly loaded rows, so they are not treated as
            ' pending changes to the source.
            SourceReport.ResetUpdateStatus()
            Return rowCount
        Finally

            ' The Finally block releases the COM ledger object even when loading throws.
            ' GC.Collect then runs to finalise any remaining runtime wrappers.
            If cGeneralLedger IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(cGeneralLedger)
            End If
            GC.Collect()
        End Try
    End Function
    ''' <summary>
    ''' Maps the toolkit's ledger type to the text stored in gltype. Any type not listed becomes
    ''' "Other".
    ''' </summary>
    Private Function GetGlType(ByVal glType As TGeneralLedgerType) As String
        Select Case glType
            Case TGeneralLedgerType.glBalanceSheet
                Return "BalanceSheet"
            Case TGeneralLedgerType.glCarryForward
                Return "CarryForward"
            Case TGeneralLedgerType.glControl
                Return "Control"
            Case TGeneralLedgerType.glHeading
                Return "Heading"
            Case TGeneralLedgerType.glProfitLoss
                Return "ProfitLoss"
            Case Else
                Return "Other"
        End Select
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Accounts
    End Function

End Class
