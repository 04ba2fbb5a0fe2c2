' Imports sales order headers into salesorder_header through an updatable target report.
' LoadTarget first looks up the operating company's home currency code, and GetSourceColumnValue
' supplies that code for rows whose currency is blank. For rows that do have a currency code, net,
' tax and gross come from the foreign figures scaled by their decimal count. Rows without a code
' take the base values instead.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaSalesOrderHeaders
    Inherits OperaImportItem

    ''' <summary>
    ''' Set by LoadCurrencyCode when LoadTarget runs. Until then it is Nothing, so blank currencies
    ''' read before that point yield Nothing.
    ''' </summary>
    Private currencyCode As String

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)

        MyBase.PerformCataloguePriorityChecks = False


    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return New DataStore("d_accimp_opera_salesorderheader_source", GetLibraryLocation())
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return GetSourceDataStoreFactory().GetUpdateableReport("salesorder_header")
    End Function

    Private Sub LoadCurrencyCode()

        ' Takes one home-currency row from fcurrency for this operating company. A missing or
        ' blank code throws, which stops LoadTarget before the base load runs.
        currencyCode = CStr(GetTargetAppObject().GetConnectionFactory().GetConnectionManager().ExecuteScalar("select top 1 fcurrcode from dba.fcurrency where homecurrency = 1 and opco_code = ?", OperatingCompany))
        If String.IsNullOrWhiteSpace(currencyCode) Then
            Throw New ApplicationException(String.Format("Unable to find home currency in the fcurrency table for operating company {0}", OperatingCompany))
        End If


    End Sub

    Public Overrides Function LoadTarget() As Long

        LoadCurrencyCode()

        Return MyBase.LoadTarget()

    End Function

    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String

        ' Every column starts from its base value. The cases below may return early, and anything
        ' that is not returned falls to the final Return.
        Dim ls_columnValue As String = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
        Dim ls_foreignDecimals As String

        Select Case as_column
            Case "salesorder_header_currencycode"
                ' Only blank codes are replaced; a code that is present is returned unchanged.
                If String.IsNullOrWhiteSpace(ls_columnValue) Then
                    Return currencyCode
                End If

            Case "salesorder_header_netvalue"

                ' Trim turns Nothing into an empty string, so a missing or space-only code takes
                ' the base-value branch.
                Dim ls_foreignCurrencyCode As String = Trim(MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_currencycode"))
                If Not String.IsNullOrWhiteSpace(ls_foreignCurrencyCode) Then

                    ls_foreignDecimals = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcdec")
                    ' ls_columnValue is overwritten here, so if either figure is not numeric the
                    ' method returns the raw ih_fcval text.
                    ls_columnValue = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcval")
                    If IsNumeric(ls_foreignDecimals) AndAlso IsNumeric(ls_columnValue) Then
                        ' Divides by 10 to the decimal count and rounds to that count. Example:
                        ' ih_fcval 12345 with ih_fcdec 2 gives 123.45.
                        Return CStr(Math.Round(CDec(ls_columnValue) / (10 ^ CInt(ls_foreignDecimals)), CInt(ls_foreignDecimals)))
                    End If
                Else
                    Return MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_basenetvalue")
                End If

            Case "salesorder_header_taxvalue"

                Dim ls_foreignCurrencyCode As String = Trim(MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_currencycode"))
                If Not String.IsNullOrWhiteSpace(ls_foreignCurrencyCode) Then

                    ls_foreignDecimals = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcdec")
                    ' Same scaling as the net case, applied to ih_fcvat. A non-numeric figure
                    ' returns the raw ih_fcvat text.
                    ls_columnValue = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcvat")
                    If IsNumeric(ls_foreignDecimals) AndAlso IsNumeric(ls_columnValue) Then
                        Return CStr(Math.Round(CDec(ls_columnValue) / (10 ^ CInt(ls_foreignDecimals)), CInt(ls_foreignDecimals)))
                    End If
                Else
                    Return MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_basetaxvalue")
                End If

            Case "salesorder_header_grossvalue"

                Dim ls_foreignCurrencyCode As String = Trim(MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_currencycode"))
                If Not String.IsNullOrWhiteSpace(ls_foreignCurrencyCode) Then

                    ls_foreignDecimals = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcdec")
                    Dim ls_foreignNet As String = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcval")
                    ' Net and tax are summed before scaling, so rounding happens once. Example:
                    ' 12345 and 2469 with 2 decimals give 148.14. If any figure is not numeric,
                    ' this column's base value is returned.
                    Dim ls_foreignTax As String = MyBase.GetSourceColumnValue(ai_sourceRow, "ihead_ih_fcvat")
                    If IsNumeric(ls_foreignDecimals) AndAlso
                        IsNumeric(ls_foreignNet) AndAlso
                        IsNumeric(ls_foreignTax) Then
                        'gross = net + tax
                        Return CStr(Math.Round((CDec(ls_foreignNet) + CDec(ls_foreignTax)) / (10 ^ CInt(ls_foreignDecimals)), CInt(ls_foreignDecimals)))
                    End If
                Else
                    ' With no foreign currency, gross comes from the base gross column, as net and
                    ' tax do.
                    Return MyBase.GetSourceColumnValue(ai_sourceRow, "salesorder_header_basegrossvalue")
                End If


        End Select
        Return ls_columnValue
    End Function
    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New FromToImportItemSettings(AppObject)
    End Function
    ''' <summary>
    ''' Shadows the base accessor to return the settings typed as FromToImportItemSettings, which
    ''' GetNewIntegrationItemSettings creates. The CType throws if the base holds some other type.
    ''' </summary>
    Public Shadows Function GetIntegrationItemSettings() As FromToImportItemSettings
        Return CType(MyBase.GetIntegrationItemSettings, FromToImportItemSettings)
    End Function

    Public Overrides Function GetTitle() As String

        Return "Sales Order Headers"

    End Function

End Class
