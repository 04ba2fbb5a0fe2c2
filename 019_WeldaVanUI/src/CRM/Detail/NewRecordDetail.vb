' Creates and saves a new record made of two datastores. The main report holds company, division
' and contact columns in row 1, and a second address/contact report starts out blank. CreateNew
' must run before Save so that the second report has its inserted row. Save writes the address
' first. It then copies the address key onto the contact and division columns of the main row and
' writes that row, so a failed address save never reaches the contact. Missing keys come from
' GetNextPrimary for each table, and a newly drawn contact key also becomes this detail's object
' id.
Imports System.ServiceModel
Imports WeldaVan.Core
Imports WeldaVan.DataWindow

Namespace CRM.Detail
Public Class NewRecordDetail
    Inherits Detail.BaseDetail
    Sub New()
        MyBase.New("newrecord")
    End Sub

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Return New String() {"datavalues\role", "datavalues\user"}
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return Nothing
    End Function

    Public Overrides Function GetDataWindowObjectName() As String
        Return "d_detail_newrecord"
    End Function

    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As WeldaVan.XmlApi.Ancestor)

    End Sub
    ''' <summary>
    ''' Creates a new datastore 
    ''' </summary>
    ''' <param name="parentAncestorDataStore">Can be null, only if this the main object.</param>
    Public Overrides Sub CreateNew(ByVal parentAncestorDataStore As WeldaVan.XmlApi.Ancestor)
        MyBase.CreateNew(parentAncestorDataStore)

        'create a new address/contact...
        Dim addressContactDataStore As WeldaVan.DataWindow.DataStore = GetNewDetail2Report
        ' Row 1 is forced to NewModified so the blank address row counts as changed. As a plain
        ' New row it would fail Save's NewModified check, which means it would get no addrno and
        ' could be skipped on update.
        addressContactDataStore.InsertRow()
        addressContactDataStore.SetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.RowStatus.NewModified)
        SetDetail2Report(addressContactDataStore)

    End Sub
    Protected Overrides Function GetDetail2RetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
        Return New Object() {GetObjectId(), "-1"}
    End Function

    ''' <summary>
    ''' Each of the three keys in row 1 is filled only when its value is not a positive number, so
    ''' existing keys are kept and a second call changes nothing.
    ''' </summary>
    Protected Overloads Overrides Sub SetPrimaryKeys()
        'Set company
        Dim compno As String = GetDetailReport.GetItem(1, "company_compno")
        AppObject.GetLogger.WriteLine("compno: " & compno, LOG_SECTION)
        ' OrElse stops before CInt when the value is not numeric, so text such as "abc" never
        ' reaches the conversion. A numeric value below 1, for example "0" or "-5", is also
        ' replaced with the next company key.
        If Not IsNumeric(compno) OrElse CInt(compno) < 1 Then
            compno = AppObject.GetPsSystem.GetNextPrimary("company")
            AppObject.GetLogger.WriteLine("GetNextPrimary for company: " & compno)
            GetDetailReport.SetItem(1, "company_compno", compno)
        End If
        'Set division
        Dim divno As String = GetDetailReport.GetItem(1, "division_divno")
        AppObject.GetLogger.WriteLine("divno: " & divno, LOG_SECTION)
        If Not IsNumeric(divno) OrElse CInt(divno) < 1 Then
            divno = AppObject.GetPsSystem.GetNextPrimary("division")
            AppObject.GetLogger.WriteLine("GetNextPrimary for division: " & divno)
            GetDetailReport.SetItem(1, "division_divno", divno)
        End If
        'Set contact
        Dim contno As String = GetDetailReport.GetItem(1, "contact_contno")
        AppObject.GetLogger.WriteLine("contno: " & contno, LOG_SECTION)
        If Not IsNumeric(contno) OrElse CInt(contno) < 1 Then
            contno = AppObject.GetPsSystem.GetNextPrimary("contact")
            AppObject.GetLogger.WriteLine("GetNextPrimary for contact: " & contno)
            GetDetailReport.SetItem(1, "contact_contno", contno)
            'Also set our id because we now have one
            SetObjectId(contno, False)
        End If
    End Sub

    Public Overrides Function Save(ByVal fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
        ' Index 0 is applied to the main contact report and index 1 to the address report, and any
        ' further entries are ignored.
        If fullStates.Count < 2 Then
            Throw New ArgumentException("FullStates should bave two items in the array when saving.")
        End If
        Dim result As Integer
        'Save address/contact first...
        Dim addressDataStore As DataStore = GetDetail2Report()
        addressDataStore.SetFullState(fullStates(1))
        'Primary key for address
        If addressDataStore.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            Dim addrno As String = addressDataStore.GetItem(1, "address_addrno")
            AppObject.GetLogger.WriteLine("Address: " & addrno, LOG_SECTION)
            'Assign a primary key if required
            If Not IsNumeric(addrno) OrElse CInt(addrno) < 1 Then
                addrno = AppObject.GetPsSystem.GetNextPrimary("address")
                AppObject.GetLogger.WriteLine("New Address: " & addrno, LOG_SECTION)
                addressDataStore.SetItem(1, "address_addrno", addrno)
            End If
        End If
        Dim resInt As Integer = addressDataStore.Save(True)
        AppObject.GetLogger.WriteLine("Address Save: " & resInt, LOG_SECTION)
        ' A result below 1 is returned as it is, and the contact state is never applied or saved.
        If resInt < 1 Then
            'Failed so no need to continue.
            result = resInt
        Else

            'Now Save contact...
            Dim contactDataStore As DataStore = GetDetailReport()
            contactDataStore.SetFullState(fullStates(0))
            'set primary keys for contact
            If contactDataStore.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
                ' Keys are drawn only for a newly inserted contact row. When SetPrimaryKeys draws
                ' a contact key, it also updates this detail's object id.
                SetPrimaryKeys()
            End If
            'Ok, everything is okay, now set address to the relevant detect_addrnos.
            Dim addrno As String = addressDataStore.GetItem(1, "address_addrno")
            'set the detect_addrno if necessary.
            If contactDataStore.GetItem(1, "contact_addrno") <> addrno Then
                ' The address key is read back after the address save and copied wherever it
                ' differs. For example, a new address given key 501 makes both contact_addrno and
                ' division_addrno 501 before the contact is written.
                AppObject.GetLogger.WriteLine("Setting contact addrno: " & addrno, LOG_SECTION)
                contactDataStore.SetItem(1, "contact_addrno", addrno)
            End If
            'set the detail_addrno if necessary.
            If contactDataStore.GetItem(1, "division_addrno") <> addrno Then
                AppObject.GetLogger.WriteLine("Setting division addrno: " & addrno, LOG_SECTION)
                contactDataStore.SetItem(1, "division_addrno", addrno)
            End If

            'Then save detail...
            Try
                ' And binds tighter than Or, so the filter reads as (code -209 or -1091 with text
                ' naming email_unique) or (code -196 with text naming contact_email). Only those
                ' errors turn into the email message and -2, and every other error propagates to
                ' the caller.
                resInt = contactDataStore.Save(True)
            Catch ex As Sybase.DataWindow.DbErrorException When ((ex.SqlDbCode = -209 Or ex.SqlDbCode = -1091) And _
                        ex.SqlErrorText.Contains("email_unique") Or _
                        (ex.SqlDbCode = -196 And ex.SqlErrorText.Contains("contact_email")))
                Me._saveErrorText = "The email address specified is not unique; if the contact doesn't have a personal email address, " & _
                    "please enter their 'group' email address in the 'Add Email' tab instead."
                Return -2
            End Try
            AppObject.GetLogger.WriteLine("Contact Save: " & resInt, LOG_SECTION)
            result = resInt
        End If
        Return result
    End Function
    ''' <summary>
    ''' Loads the (cached) Address Contact Report
    ''' </summary>
    Protected Overrides Function GetNewDetail2Report() As DataStore
        ' Both retrieval arguments are -1 and the country list is the dependant section, so this
        ' call yields a blank report that CreateNew then inserts into.
        Dim params As New Configuration.CacheManager.LoadCachedReportParameters With {
            .ReportName = "d_detail_address_contact",
            .DependantSections = New String() {"datavalues\country"},
            .RetrievalArguments = New Object() {-1, -1}
        }
        Return AppObject.GetCacheManager.LoadCachedReport(params)
    End Function


End Class
End Namespace
