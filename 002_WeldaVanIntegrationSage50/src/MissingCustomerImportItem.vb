' Imports missing customers on the debtor ledger, building three things on first property read: an
' additional-email data store, a Sage contacts data store and a connection to the Sage Nominal
' module. CleanupIntegrationItem disposes all three after the base cleanup, so a later run starts
' afresh. DuplicateEmailHandler moves a contact's clashing email off the contact row into the
' addemail table and reports progress through OnMessage.
Imports System.ComponentModel
Imports System.Linq
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import.Common
Imports WeldaVan.Import.ODBC
Partial Public Class MissingCustomerImportItem
    Inherits DivisionImportItem

    Public Const LOG_SECTION As String = "customerimportitem"

    ''' <summary>
    ''' Read-write view over dba.addemail; rows inserted here are saved straight back to that table.
    ''' </summary>
    Private _additionalEmailReport As DataStore

    Private _sageContactsReport As DataStore
    Private _sageConnection As ConnectionManager

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Debtor
    End Function

    ''' <summary>
    ''' All three fields are set back to Nothing, so the next property read builds a fresh report or
    ''' opens a fresh connection.
    ''' </summary>
    Protected Overrides Sub CleanupIntegrationItem()
        ' Base cleanup runs first; then each held object is disposed, including any assigned
        ' through the property setters.
        MyBase.CleanupIntegrationItem()

        If _sageContactsReport IsNot Nothing Then
            _sageContactsReport.Dispose()
            _sageContactsReport = Nothing
        End If
        If _sageConnection IsNot Nothing Then
            _sageConnection.Dispose()
            _sageConnection = Nothing
        End If
        If _additionalEmailReport IsNot Nothing Then
            _additionalEmailReport.Dispose()
            _additionalEmailReport = Nothing
        End If
    End Sub

    Public ReadOnly Property AdditionalEmailReport As DataStore
        Get
            If _additionalEmailReport Is Nothing Then
                ' The factory is disposed once the data store is generated; the data store itself
                ' is kept until cleanup.
                Using fact As New DataStoreFactory(AppObject)
                    _additionalEmailReport = fact.GenerateDataStoreBySql("select email, contno, addemailid, statusflag, description from dba.addemail")
                End Using
            End If
            Return _additionalEmailReport
        End Get
    End Property

    Public Property SageContactsReport As DataStore
        Get
            If _sageContactsReport Is Nothing Then
                ' Built from the d_list_sage_contacts definition in the library returned by
                ' SageImportItem.GetLibraryLocation.
                _sageContactsReport = New DataStore("d_list_sage_contacts",
                                                    SageImportItem.GetLibraryLocation(),
                                                    AppObject)
            End If
            Return _sageContactsReport
        End Get
        Set(value As DataStore)
            _sageContactsReport = value
        End Set
    End Property

    Public Property SageConnection As ConnectionManager
        Get
            If _sageConnection Is Nothing Then
                ' The connection name comes from the operating company and the Nominal module.
                Dim lo_connection As ConnectionManager = AppObject.GetConnectionFactory() _
                    .GetNewConnectionManager(AppObject.GetPsSystem() _
                    .GetConnectionName(OperatingCompany, ConnectionModule.Nominal))
                Dim ll_rc As Integer = CInt(lo_connection.Connect(New Transaction(AppObject)))
                ' Any Connect result below 1 counts as a failure, and the code is put in the
                ' message. The field is set only once connected, so a failed connect, returned or
                ' thrown, is tried again on the next read.
                If ll_rc < 1 Then
                    lo_connection.Dispose()
                    Throw New InvalidOperationException("Failed to connect to Sage: " & ll_rc)
                End If
                _sageConnection = lo_connection
            End If
            Return _sageConnection
        End Get
        Set(value As ConnectionManager)
            ' A connection assigned here skips the connect check and is still disposed by cleanup.
            _sageConnection = value
        End Set
    End Property

    ''' <summary>
    ''' li_row indexes the Contact row, i indexes SageContactsReport and is used only in the
    ''' message, and ls_ledger is the account named in messages.
    ''' </summary>
    Private Sub DuplicateEmailHandler(li_row As Integer, ls_email As String, ls_ledger As String, i As Integer)
        'Handle duplicate email by adding an addemail instead of contact email
        OnMessage("Duplicate email found (Account " & ls_ledger & " " & SageContactsReport.GetItem(i, "e_mail") & ") adding as additional email for contact.")
        ' The email is cleared and the contact saved first; the addemail row is added only when
        ' that save returns 1, and a failed contact save ends here with no message.
        Contact.SetItemNull(li_row, "contact_email")

        Dim li_rc As Integer = Contact.Save(True)
        If li_rc = 1 Then

            Dim li_row_addemail As Integer = AdditionalEmailReport.InsertRow()
            ' The new row's key comes from GetNextPrimary for addemail.addemailid, converted to a
            ' string.
            AdditionalEmailReport.SetItem(li_row_addemail, "addemailid", CStr(AppObject.GetPsSystem().GetNextPrimary("addemail.addemailid")))
            AdditionalEmailReport.SetItem(li_row_addemail, "contno", Contact.GetItem(li_row, "contact_contno"))
            AdditionalEmailReport.SetItem(li_row_addemail, "email", ls_email)
            ' Status is Q when the integration settings ask for quarantine, otherwise A.
            If GetIntegrationItemSettings().MarkAsQuarantine Then
                AdditionalEmailReport.SetItem(li_row_addemail, "statusflag", "Q")
            Else
                AdditionalEmailReport.SetItem(li_row_addemail, "statusflag", "A")
            End If
            AdditionalEmailReport.SetItem(li_row_addemail, "description", "From Accounts")

            li_rc = AdditionalEmailReport.Save()
            ' A failed addemail save is only reported; the contact has already been saved without
            ' its email.
            If li_rc <> 1 Then
                OnMessage("Failed to save additional email " & ls_email & " for account " & ls_ledger & " (result " & li_rc & ").")
            End If
        End If
    End Sub

End Class
