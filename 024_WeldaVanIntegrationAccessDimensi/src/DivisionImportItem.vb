' Imports contacts for the divisions of a ledger from an Access report and supplies the company
' number for that ledger. Subclasses choose the ledger type and provide the report through
' GetNewAccessReport. This class opens that report lazily on its own Access connection for the
' operating company. ImportContacts reads the ledger id from a division row, retrieves the
' matching Access rows and saves one contact per row that has a surname. CleanupIntegrationItem
' disposes the report, the connection and the division list so they are rebuilt on next use.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database
Imports WeldaVan.Import.Common

Public MustInherit Class DivisionImportItem

    Inherits WeldaVan.Import.Common.DivisionImportItem

    ''' <summary>
    ''' Writes under the "access_extra" category of the shared logger, so these trace lines can be
    ''' told apart from other import messages.
    ''' </summary>
    Private Sub AccessLog(message As String)
        App.SharedInstance.GetLogger().WriteLine(message, "access_extra")
    End Sub


    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub

    ''' <summary>
    ''' Builds a fresh query from the division list's SQL with two string retrieval arguments and
    ''' returns company_compno from the first matching row. For example "12" gives 12, while a
    ''' non-numeric value or no match falls back to the base value. Any exception is passed to
    ''' OnError and yields -1.
    ''' </summary>
    Protected Overrides Function GetCompanyNumber() As Long

        Dim ls_compno As String
        Dim dsListLedger As WeldaVan.DataWindow.DataStore
        Dim sCriteria As New List(Of KeyValuePair(Of String, String))()
        Dim factory As DataStoreFactory
        Dim sql As String, newReportSyntax As String

        Try

            AccessLog("Getting company number")

            dsListLedger = Me.DivisionList

            sCriteria.Add(New KeyValuePair(Of String, String)("ledgerdbfield", "string"))
            sCriteria.Add(New KeyValuePair(Of String, String)("ledgerid", "string"))
            ' Clearing the rows and restoring the original select criteria before reading
            ' GetSqlSelect keeps filters added by earlier calls out of the generated syntax.
            dsListLedger.Reset()
            dsListLedger.ResetOriginalSqlSelectCriteria()

            factory = New DataStoreFactory(Me.AppObject)

            sql = dsListLedger.GetSqlSelect
            newReportSyntax = factory.GenerateDataStoreSyntaxBySQL(sql)
            newReportSyntax = factory.SetRetrievalArguments(newReportSyntax, sCriteria)

            ' The filtered query runs on a new DataStore built from the generated syntax; the
            ' cached division list only provides the SQL.
            dsListLedger = New DataStore(AppObject)
            dsListLedger.Create(newReportSyntax)

            ' Comparing only the first 10 characters means ledger values that differ after the
            ' tenth character still match.
            dsListLedger.AddSelectCriteria(New WhereClause("Left(:ledgerdbfield, 10) = LEFT(:ledgerid, 10)"))

            If dsListLedger.Retrieve(GetLedgerDBFieldName(), GetLedgerId()) > 0 Then
                ls_compno = dsListLedger.GetItem(1, "company_compno")
                If IsNumeric(ls_compno) Then
                    Return CLng(ls_compno)
                Else
                    Return MyBase.GetCompanyNumber()
                End If
            Else
                Return MyBase.GetCompanyNumber()
            End If
        Catch ex As Exception

            OnError(ex)
            Return -1

        End Try

    End Function

    ''' <summary>
    ''' For one division row, retrieves the Access contacts for its ledger id and saves each one as
    ''' a new contact. Having no Access rows is not a failure: a message is shown and 1 is returned.
    ''' A failed save only produces a message and the loop continues. An exception stops the loop,
    ''' goes to OnError and returns -1.
    ''' </summary>
    Public Overrides Function ImportContacts(ai_row As Integer) As Long

        Dim li_cont As Integer
        Dim ls_sledger As String,
            ls_cont As String

        Try

            AccessLog("Importing contacts")

            ls_sledger = Division.GetItem(ai_row, GetLedgerColumnName())

            AccessLog("Working with ledger id " + ls_sledger)

            If AccessReport.Retrieve(ls_sledger) < 1 Then
                OnMessage("There are no contacts for ledger '" & ls_sledger & "'.")
                Return 1
            End If

            Dim rowCount As Integer = AccessReport.RowCount
            Dim rowIndex As Integer

            For rowIndex = 1 To rowCount

                AccessLog("Checking for surname")

                ls_cont = AccessReport.GetItem(rowIndex, "surname")

                If Not (ls_cont.Trim = "") Then

                    AccessLog("Making new contact")

                    ' Process a contact

                    ' NEW Contact
                    li_cont = Contact.NewRecord()
                    ' Contact numbers come from the system's next-primary sequence for "contact",
                    ' not from the Access data.
                    Contact.SetItem(li_cont, "contact_contno",
                                      CStr(AppObject.GetPsSystem().GetNextPrimary("contact")))
                    Contact.SetItem(li_cont, "contact_divno", Division.GetItem(ai_row, "division_divno"))
                    Contact.SetItem(li_cont, "contact_addrno", Division.GetItem(1, "division_addrno"))

                    Contact.SetItem(li_cont, "contact_title", AccessReport.GetItem(rowIndex, "title"))
                    Contact.SetItem(li_cont, "contact_forename", AccessReport.GetItem(rowIndex, "forename"))
                    Contact.SetItem(li_cont, "contact_surname", ls_cont)

                    Contact.SetItem(li_cont, "contact_primephone",
                                      AccessReport.GetItem(rowIndex, "mobilephone"))

                    Contact.SetItem(li_cont, "contact_primefax", "")

                    Contact.SetItem(li_cont, "contact_rolecd", GetIntegrationItemSettings().RoleCode.Key)

                    Contact.SetItem(li_cont, "contact_salutation", AccessReport.GetItem(rowIndex, "salutation"))

                    'Check the email address is unique. currently the column is created as unique and will hard stop the import
                    AccessLog("Checking email uniqueness")
                    Dim newEmail As String = Trim(AccessReport.GetItem(rowIndex, "email"))
                    ' Becomes True when the address already exists on a dba.contact row. The
                    ' contact's own email is then left null, because that column is unique, and
                    ' the address is added to dba.addemail after the save.
                    Dim isUnique As Boolean = False
                    If String.IsNullOrEmpty(newEmail) Then
                        Contact.SetItemNull(li_cont, "contact_email")
                    Else

                        Using reader = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader("SELECT contact.email FROM dba.contact WHERE contact.email = ?", {newEmail})
                            If reader.Read() Then
                                Contact.SetItemNull(li_cont, "contact_email")
                                isUnique = True
                            Else
                                Contact.SetItem(li_cont, "contact_email", newEmail)
                            End If
                        End Using

                    End If

                    Contact.SetItem(li_cont, "contact_jobtitle", AccessReport.GetItem(rowIndex, "jobtitle"))

                    ' Quarantine gives status "Q"; otherwise the contact is active, "A".
                    If GetIntegrationItemSettings().MarkAsQuarantine() Then
                        Contact.SetItem(li_cont, "statusflag", "Q")
                    Else
                        Contact.SetItem(li_cont, "statusflag", "A")
                    End If

                    'Email flag
                    If AccessReport.GetItem(rowIndex, "donotemail") = "1" Then
                        ' The flag is the inverse of the Access value: donotemail "1" gives
                        ' emailflag "0", and anything else gives "1".
                        Contact.SetItem(li_cont, "contact_emailflag", "0")
                    Else
                        Contact.SetItem(li_cont, "contact_emailflag", "1")
                    End If

                    'Delivery Location
                    Dim locationid = Trim(AccessReport.GetItem(rowIndex, "accountsid"))
                    ' Looks up the delivery location by operating company, ledger id and the row's
                    ' accountsid. Only a non-null, non-empty result is written to the contact.
                    Dim deliveryLocationID = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select locationid from dba.deliverylocations where opco = ? and sledgerid = ? and accountsid = ?", {Me.OperatingCompany, ls_sledger, locationid})
                    If Not (TypeOf deliveryLocationID Is DBNull) Then
                        If CType(deliveryLocationID, String) <> "" Then
                            'Found the delivery location
                            Contact.SetItem(li_cont, "contact_deliveryaddressid", CStr(deliveryLocationID))
                        End If
                    End If

                    AccessLog("Saving contact")

                    ' A Save result below 1 counts as failure; the contact must then be entered by
                    ' hand, and the loop moves on to the next row.
                    If Contact.Save(True) < 1 Then
                        OnMessage("Failed to create contact " & AccessReport.GetItem(rowIndex,
                                        "forename") & " " & AccessReport.GetItem(rowIndex, "surname") &
                                        " for ledger '" & ls_sledger & "' It will need to be manually entered.")
                    Else

                        AccessLog("Save completed. Updating add email if needed")
                        'Assign additional email address if needed

                        Dim contactNumber As String = Contact.GetItem(li_cont, "contact_contno")
                        If Not String.IsNullOrEmpty(Trim(contactNumber)) Then

                            If isUnique Then
                                Dim addEmailInsertSql As String = "INSERT INTO dba.addemail (addemailid, contno, email, description) VALUES(DBA.GetNextPrimary('addemail.addemailid'), ?, ?, 'Contact Email')"

                                ' A failed insert is reported but does not stop later contacts
                                ' from being imported.
                                Try
                                    AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(addEmailInsertSql, {contactNumber, newEmail})
                                Catch ex As Exception
                                    OnError(ex)
                                End Try

                            End If
                        End If

                    End If

                End If

            Next

            Return 1

        Catch ex As Exception
            OnError(ex)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Runs the base cleanup first, then disposes the report, its connection and the division list.
    ''' Each is set to Nothing so the lazy accessors create new ones on next use. Errors are
    ''' reported rather than thrown.
    ''' </summary>
    Protected Overrides Sub CleanupIntegrationItem()
        Try

            AccessLog("Calling integration cleanup")

            MyBase.CleanupIntegrationItem()

            If io_customerReport IsNot Nothing Then
                io_customerReport.Dispose()
                io_customerReport = Nothing
            End If

            If io_connection IsNot Nothing Then
                io_connection.Dispose()
                io_connection = Nothing
            End If

            If io_divisionList IsNot Nothing Then
                io_divisionList.Dispose()
                io_divisionList = Nothing
            End If
        Catch ex As Exception
            OnError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the report that is retrieved by ledger id. Its rows must carry the surname,
    ''' forename, title, email and other columns that ImportContacts reads.
    ''' </summary>
    Protected MustOverride Function GetNewAccessReport() As DataStore

#Region "Accessors and Variables"

    Private io_customerReport As WeldaVan.DataWindow.DataStore
    ''' <summary>
    ''' Created on first use and bound to a fixed transaction on a dedicated Access connection for
    ''' the operating company, so retrievals go to the Access source.
    ''' </summary>
    Private ReadOnly Property AccessReport As WeldaVan.DataWindow.DataStore
        Get
            If io_customerReport Is Nothing Then
                AccessLog("Access report requested but no report exists yet. Getting new report")
                io_customerReport = GetNewAccessReport()

                ' An existing connection is reused; only CleanupIntegrationItem clears it.
                If io_connection Is Nothing Then
                    io_connection = AppObject.GetConnectionFactory().GetNewConnectionManager(OperatingCompany,
                                                                    ConnectionModule.Access)
                End If

                io_customerReport.SetTransaction(io_connection.GetTransactionObject())
                io_customerReport.FixedTransaction = True
            End If
            AccessLog("Returning access report")
            Return io_customerReport
        End Get
    End Property


    Private io_divisionList As WeldaVan.DataWindow.DataStore
    ''' <summary>
    ''' Created once from "d_list_division" and reused. GetCompanyNumber resets it before reading
    ''' its SQL.
    ''' </summary>
    Private ReadOnly Property DivisionList As WeldaVan.DataWindow.DataStore
        Get
            If io_divisionList Is Nothing Then
                io_divisionList =
                    New WeldaVan.DataWindow.DataStore("d_list_division", AppObject)
            End If
            Return Me.io_divisionList
        End Get
    End Property

    Private io_connection As ConnectionManager

#End Region


    Private _importAddressesAsDivisions As Boolean? = Nothing

End Class
