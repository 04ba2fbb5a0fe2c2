' Reads customer contact details from an Exchequer ledger through the Enterprise04 toolkit and
' stages them as rows of an updateable contact report for the shared import base class. LoadSource
' drives the work: it resolves the company's Exchequer data path, opens the toolkit through
' SetupToolkit, clears the report sort, then walks the customer accounts in code order and adds
' one row per account that maps to a contact number. The toolkit instance in io_exchToolkit is
' shared by SetupToolkit, the ExchequerToolkit property and the loader, and LoadSource closes and
' releases it in its Finally block whenever it exists.
Imports Enterprise04


Public Class ContactUpdateImportItem
    Inherits WeldaVan.Import.Common.ContactUpdateImportItem

    ''' <summary>
    ''' Created lazily by SetupToolkit and reset to Nothing after release in LoadSource, so each
    ''' load starts with a fresh toolkit instance.
    ''' </summary>
    Private io_exchToolkit As Toolkit

    Public Sub New()
        MyBase.New()
        Me.ImportProperties = 10
    End Sub

    ''' <summary>
    ''' contno is loaded in GetSourceColumns but left out here, so only these five fields are update
    ''' candidates.
    ''' </summary>
    Protected Overrides Function GetColumnsToUpdate() As System.Collections.Generic.List(Of String)
        Dim ll_list As New List(Of String)
        ll_list.AddRange(New String() {"title", "forename", "surname", "email", "salutation"})
        Return ll_list
    End Function

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        ' The loader writes these columns under "contact_" prefixed names, so every column it sets
        ' must be listed in GetSourceColumns.
        Return Me.GetDataStoreFactory.GetUpdateableReport("contact", Me.GetSourceColumns)
    End Function

    Private Function GetSourceColumns() As System.Collections.Generic.List(Of String)
        Dim ll_list As New List(Of String)
        ll_list.AddRange(New String() {"contno", "title", "forename", "surname", "email", "salutation"})
        Return ll_list.ToList
    End Function


    Public Overrides Function GetSourceConnection(ByVal ab_initialise As Boolean) As WeldaVan.Database.ConnectionManager
        ' No database connection is used for the source, because rows come from the toolkit
        ' instead.
        Return Nothing
    End Function

    Public Overrides Function LoadSource() As Long

        Me.AppObject.GetLogger.WriteLine("Load Source: Entering", "exchequerimportitem")

        Dim ll_rows As Long
        Dim la_trans As ExchequerTransaction

        Try
            la_trans = New ExchequerTransaction(Me.AppObject)
            Me.AppObject.GetLogger.WriteLine("Load Source: After create exchequer transaction", "exchequerimportitem")

            ll_rows = Me.ConnectExchequerTransaction
            Me.AppObject.GetLogger.WriteLine("Load Source: After connect to Exchequer - " & ll_rows, "exchequerimportitem")
            ' Only 1 means the toolkit is open; any other code becomes the exception text, and the
            ' Catch reports it through OnError and returns -1.
            If ll_rows <> 1 Then
                Throw New ApplicationException("Unable to open the Exchequer toolkit: " & ExchequerIntegrationExtension.GetToolkitOpenErrorText(CInt(ll_rows)))
            End If

            ' The sort is cleared and applied before rows are inserted, so the report carries no
            ' sort criteria while loading.
            Me.SourceReport.SetSort("")
            Me.SourceReport.Sort()
            Me.AppObject.GetLogger.WriteLine("Load Source: After clear sort", "exchequerimportitem")

            ' Returns 1 after a full pass or -1 when a stop was requested.
            ll_rows = Me.LoadSourceFromExchequer
            Me.AppObject.GetLogger.WriteLine("Load Source: After LoadSourceFromExchequer", "exchequerimportitem")

        Catch ex As Exception
            MyBase.OnError(ex)
            ll_rows = -1
        Finally
            ' Runs on success and failure alike; the COM reference is released after closing, and
            ' clearing the field makes the next SetupToolkit create a new object.
            If Not Me.ExchequerToolkit Is Nothing Then
                'Shut Down connection to ex headers
                Me.AppObject.GetLogger.WriteLine("Load Source: Before Close Toolkit", "exchequerimportitem")
                Me.ExchequerToolkit.CloseToolkit()
                Me.AppObject.GetLogger.WriteLine("Load Source: Before release COM object", "exchequerimportitem")
                System.Runtime.InteropServices.Marshal.ReleaseComObject(io_exchToolkit)
                Me.AppObject.GetLogger.WriteLine("Load Source: Before Set Nothing", "exchequerimportitem")
                io_exchToolkit = Nothing
            End If
            Me.AppObject.GetLogger.WriteLine("Load Source: Before Collect", "exchequerimportitem")
            Me.AppObject.GetLogger.WriteLine("Load Source: After Collect", "exchequerimportitem")
        End Try

        Return ll_rows
    End Function

    Private Function ConnectExchequerTransaction() As Long

        Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Before Get Connection Name", "exchequerimportitem")
        ' The connection name is looked up per operating company, and its parameters are then
        ' passed on as the toolkit's data directory.
        Dim ls_connname As String = Me.AppObject.GetPsSystem.GetConnectionName(Me.OperatingCompany, WeldaVan.Database.ConnectionModule.Exchequer)
        Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Connection Name:='" & ls_connname & "'", "exchequerimportitem")

        Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: After create connection object", "exchequerimportitem")

        Dim ls_connstring As String = Me.AppObject.GetPsSystem.GetConnectionParameters(ls_connname)
        Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: ConnectionString:='" & ls_connstring & "'", "exchequerimportitem")

        Return Me.SetupToolkit(ls_connstring)

    End Function

    ''' <summary>
    ''' Returns 1 when the toolkit ends up open, -1 if creation failed, -2 after an exception (which
    ''' also flags a loading error), otherwise the OpenToolkit code, or 0 if the status was neither
    ''' closed nor open. An already open toolkit is not reconfigured.
    ''' </summary>
    Public Function SetupToolkit(ByVal as_path As String) As Long

        Dim ll_rows As Long

        Try
            Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Before Setup Toolkit", "exchequerimportitem")

            If io_exchToolkit Is Nothing Then
                Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Toolkit is nothing", "exchequerimportitem")
                'create pointer to toolkit object
                io_exchToolkit = New Enterprise04.ToolkitClass

                Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: After create toolkit", "exchequerimportitem")
                'check toolkit created
                If io_exchToolkit Is Nothing Then
                    SetupToolkit = -1
                    Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Failed to create toolkit", "exchequerimportitem")
                    Exit Try
                End If
            End If

            Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Status:='" & Me.ExchequerToolkit.Status & "'", "exchequerimportitem")
            ' DataDirectory is set only on a closed toolkit and must be in place before
            ' OpenToolkit is called.
            If Me.ExchequerToolkit.Status = Enterprise04.TToolkitStatus.tkStatusClosed Then
                Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Before Set DataPath:='" & as_path & "'", "exchequerimportitem")
                'Configure the datapath and company
                Me.ExchequerToolkit.Configuration.DataDirectory = as_path

                Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Before Open Toolkit:='" & as_path & "'", "exchequerimportitem")
                'Open the toolkit object
                ll_rows = Me.ExchequerToolkit.OpenToolkit
                Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: OpenToolkit:='" & ll_rows & "'", "exchequerimportitem")
            End If

            'test toolkit open
            If Me.ExchequerToolkit.Status = Enterprise04.TToolkitStatus.tkStatusOpen Then
                ll_rows = 1
            End If

            SetupToolkit = ll_rows

            Me.AppObject.GetLogger.WriteLine("ConnectExchequerTransaction: Finished Setup", "exchequerimportitem")
        Catch ex As Exception
            MyBase.OnError(ex)
            MyBase.SetErrorLoading()
            SetupToolkit = -2
        End Try

    End Function

    Public ReadOnly Property ExchequerToolkit() As Toolkit
        Get
            Return io_exchToolkit
        End Get
    End Property

    Private Function LoadSourceFromExchequer() As Long
        Dim ls_title As String = ""
        Dim ls_forename As String = ""
        Dim ls_surname As String = ""
        Dim ls_email, ls_account As String
        Dim ll_contno As Integer
        Dim ll_record As Long
        Dim ll_row As Integer

        Dim lt_account As Enterprise04.IAccount
        Dim ls_contact As String
        Dim i As Integer = 0

        lt_account = Me.ExchequerToolkit.Customer
        ' With the code index, GetFirst and GetNext visit customers in account code order and
        ' return 0 while a record was read, so the loop stops at the first nonzero result.
        lt_account.Index = Enterprise04.TAccountIndex.acIdxCode

        ll_record = lt_account.GetFirst
        Do While ll_record = 0

            ' Checked once per account; stopping returns -1 without calling OnSourceEndRetrieved.
            If Me.StopRequested Then
                Return -1
            End If

            ls_account = Trim(lt_account.acCode)
            'get contact number
            ll_contno = Me.GetContactNumber(ls_account)

            Me.AppObject.GetLogger.WriteLine("Customer: " & ls_account, "contactupdate")

            ' Every account is reported as it is read, but only those whose contact number is
            ' positive become rows.
            Me.OnSourceRetrieved("Loading " & ls_account & "...")
            If ll_contno > 0 Then
                'split name
                ls_contact = lt_account.acContact
                Me.SplitName(ls_contact, ls_title, ls_forename, ls_surname)
                ls_email = Trim(lt_account.acEmailAddr)

                ll_row = Me.SourceReport.InsertRow
                Me.SourceReport.SetItem(ll_row, "contact_contno", CStr(ll_contno))
                Me.SourceReport.SetItem(ll_row, "contact_title", ls_title)
                Me.SourceReport.SetItem(ll_row, "contact_forename", ls_forename)
                Me.SourceReport.SetItem(ll_row, "contact_surname", ls_surname)
                ' The salutation keeps the full, unsplit contact string, while the split parts
                ' fill title, forename and surname.
                Me.SourceReport.SetItem(ll_row, "contact_salutation", ls_contact)
                Me.SourceReport.SetItem(ll_row, "contact_email", ls_email)

                ' The counter tracks only inserted rows, so OnSourceEndRetrieved receives the
                ' number of contacts staged, not the number of accounts read.
                i = i + 1
                Me.OnSourceRowRetrieved(i)

            End If

            ll_record = lt_account.GetNext
        Loop

        Me.OnSourceEndRetrieved(i)

        Me.AppObject.GetLogger.WriteLine("Finished loadings contacts...", "contactupdate")

        ' Returns 1 on every completed pass, even when no customer produced a row.
        Return 1

    End Function

End Class
