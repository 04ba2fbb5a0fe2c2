' Fills the VAT country source report from a fixed list of 25 country codes and names, paired by
' array index rather than read from Exchequer. Every row is flagged as an EC member and not
' VAT-registered. The row whose code matches the home country from the Exchequer system setup gets
' `vathome` 1, and a message is raised if no row got it. Source and target both use the same
' DataWindow and load by static list.
Imports WeldaVan.Database
Imports Enterprise04
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class VATCountryImportItem
    Inherits ExchequerImportItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)

        MyBase.PerformCataloguePriorityChecks = False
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

    Protected Overrides ReadOnly Property SourceRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.LoadByStaticList
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetRetrievalMethod() As WeldaVan.Import.RetrievalMethod
        Get
            Return WeldaVan.Import.RetrievalMethod.LoadByStaticList
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_vatcountry", ExchequerImportItem.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return New WeldaVan.DataWindow.DataStore("d_accimp_exch_vatcountry", ExchequerImportItem.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Vat Country"
    End Function

    Protected Overrides Function GetConnectionModule() As ConnectionModule
        Return ConnectionModule.Financials
    End Function

    Protected Overrides Function LoadSourceFromExchequer() As Long
        'Populates SourceReport (DataStore) with records to be imported
        'from the Exchequer database. 
        '
        'Must Override in the Import Item

        'Method should return the number of rows populated.

        Dim li_tmpRow, li_row, li_numrows As Integer
        ' The code and name arrays must stay the same length and in the same order, because index
        ' N of one describes index N of the other.
        Dim as_taxcountry() As String = {"AT", "BE", "CY", "CZ", "DK", "EE", _
                "FI", "FR", "DE", "EL", "GB", "HU", "IE", "IT", "LV", "LT", "LU", "MT", _
                "NL", "PL", "PT", "SK", "SI", "ES", "SE"},
            as_country() As String = {"Austria", "Belgium", "Cyprus", "Czech Republic", "Denmark", "Estonia", _
                "Finland", "France", "Germany", "Greece", "United Kingdom", "Hungary", "Ireland", "Italy", "Latvia", "Lithuania", _
                "Luxembourg", "Malta", "Netherlands", "Poland", "Portugal", "Slovak Republic", "Slovenia", "Spain", "Sweden"},
            as_home As String


        'get home vat country
        Me.ExchequerToolkit.SystemSetup.Refresh()
        ' Only the country codes "044" and "353" give a home code, GB and IE respectively. Any
        ' other code leaves the home empty, so no row is marked as home.
        If Me.ExchequerToolkit.SystemSetup.ssCompanyCountryCode = "044" Then
            as_home = "GB"
        ElseIf Me.ExchequerToolkit.SystemSetup.ssCompanyCountryCode = "353" Then
            as_home = "IE"
        Else
            as_home = ""
        End If
        'end getting home vat country

        li_tmpRow = 0

        li_row = 1

        SourceReport.Reset()

        ' Runs once per entry in the code array. `li_row` is 1-based, so each array read uses
        ' `li_row - 1`.
        Do While li_row < as_taxcountry.Length + 1
            If Not Me.ScheduleItem Is Nothing AndAlso Me.ScheduleItem.StopRequested Then
                Return 1
            End If

            li_tmpRow = SourceReport.InsertRow(0)

            ' An `InsertRow` result below 1 is treated as failure, which aborts the load with an
            ' exception.
            If li_tmpRow < 1 Then
                Throw New ApplicationException("Error while inserting rows.")
            End If

            SourceReport.SetItem(li_tmpRow, "countrycode", as_taxcountry(li_row - 1))
            SourceReport.SetItem(li_tmpRow, "country", as_country(li_row - 1))
            SourceReport.SetItem(li_tmpRow, "ecmember", 1)
            SourceReport.SetItem(li_tmpRow, "vatregistered", 0)

            'set home vat
            If as_taxcountry(li_row - 1) = as_home Then
                SourceReport.SetItem(li_tmpRow, "vathome", 1)
            Else
                SourceReport.SetItem(li_tmpRow, "vathome", 0)
            End If

            'do not get custom fields for vat countries

            GC.Collect()
            li_row = li_row + 1
            li_numrows = li_numrows + 1
        Loop

        'check that there is a default country 
        Dim lb_hasDefault As Boolean = False
        ' Rescans the inserted rows. `li_tmpRow` is the last row number returned by `InsertRow`,
        ' so the scan covers rows 1 to that number.
        For li_row = 1 To li_tmpRow
            If SourceReport.GetItem(li_row, "vathome") = "1" Then
                lb_hasDefault = True
            End If
        Next

        If lb_hasDefault = False Then
            OnMessage("No VAT Home set.")
        End If

        ' Resetting the update status after loading means the freshly set values are not
        ' themselves seen as pending changes.
        SourceReport.ResetUpdateStatus()

        ' Returns the last inserted row number, or 1 if a stop was requested mid-loop.
        Return li_tmpRow
    End Function


End Class
