Imports System.Data.Odbc
Imports Newtonsoft.Json
Imports WeldaVan.Configuration

<LogSection>
Public Class AccessFunctions

    Private Shared ReadOnly LOG_SECTION As String = FileLogger.GetLogSectionClass()

#Region "Conversions"

    Public Shared Function ConvertAccessDateToMibelor(datestr As String) As String
        ' Parsing uses the current culture, and the output is always day first, e.g. 2024-03-07
        ' becomes 07/03/2024.
        Return Date.Parse(datestr).ToString("dd/MM/yyyy")
    End Function

    Public Shared Function ConvertAccessQtyToMibelor(al_access_qty As Double, al_access_unit As Double, al_decimals As Integer) As Long
        If al_access_unit > 1 Then
            ' With a unit above 1 the quantity is multiplied by the unit, e.g. 2 with unit 12
            ' gives 24; otherwise it is scaled up, e.g. 1.25 with 2 decimals gives 125.
            Return CLng(al_access_qty * al_access_unit)
        Else
            Return CLng(al_access_qty * (10 ^ al_decimals))
        End If
    End Function

    Public Shared Function ConvertMibelorQtyToAccess(appObject As App, ByVal quantity As Double, ByVal unit As Double, ByVal decimals As Integer) As Decimal
        appObject.GetLogger.WriteLine("ConvertMibelorQtyToAccess - quantity: " & quantity & ", unit: " & unit & ", decimals: " & decimals, LOG_SECTION)
        If (unit > 1) Then
            ' This reverses ConvertAccessQtyToMibelor, e.g. 125 with 2 decimals gives 1.25, and 24
            ' with unit 12 gives 2.
            Return Math.Round(quantity / unit, decimals)
        Else
            Return Math.Round(quantity / (10 ^ decimals), decimals)
        End If
    End Function

    ' The Pscrm names the import items and the order confirmation use for the two conversions above.
    Public Shared Function ConvertAccessQtyToPscrm(al_access_qty As Double, al_access_unit As Double, al_decimals As Integer) As Long
        Return ConvertAccessQtyToMibelor(al_access_qty, al_access_unit, al_decimals)
    End Function

    Public Shared Function ConvertPscrmQtyToAccess(appObject As App, ByVal quantity As Double, ByVal unit As Double, ByVal decimals As Integer) As Decimal
        Return ConvertMibelorQtyToAccess(appObject, quantity, unit, decimals)
    End Function

    Public Shared Function CheckDecimals(al_qtyordered As Double, al_qtydelivered As Double, al_qtyinvoiced As Double, al_qtyunit As Double, al_qtydecimals As Integer)
        ' 99 is returned if the decimals can be reduced no further without overflowing
        If al_qtyunit <= 1 Then
            ' At the moment this function only deals with qty decimals, 
            ' so we are only interested in the actual qty.
            ' We could do this check for the values against their units
            ' too, but they have smaller values than the qty
            ' will have, so would in practice never affect the value of
            ' qty_decimals for the value of qty_unit anyway.
            Dim ldc_max_qty = Math.Max(al_qtydelivered, Math.Max(al_qtyinvoiced, al_qtyordered))
            ' The scaled maximum must fit in Int32, e.g. a maximum of 5,000,000 starting at 4
            ' decimals drops to 2, since 5,000,000 * 100 fits.
            While ldc_max_qty > (Int32.MaxValue / (10 ^ al_qtydecimals))
                al_qtydecimals -= 1
                If al_qtydecimals = -1 Then
                    Return 99
                End If
            End While
        End If
        Return al_qtydecimals
    End Function

    ' Replace word returns with windows returns
    Public Shared Function ConvertText(as_text As String) As String
        Return as_text.Replace(vbCr, vbCrLf)
    End Function

    Public Shared Function UseConsolidatedWarehouse(app As App, operatingCompany As String) As Boolean
        Dim analysisSetting As String = app.ODataHelper.GetSystemOption("use sub-analysis as warehouse in access", operatingCompany, "")
        ' Only "1" or "2" turn this off; any other value, including the empty default, returns
        ' True.
        If analysisSetting = "1" Or analysisSetting = "2" Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function GetLibraryLocation() As String
        ' This is the same path as AccessImportItem.GetLibraryLocation, so both need to change
        ' together.
        Return $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)}\WeldaVan Shared\Automation\Accounts Import\dimensions.pbd"
    End Function

    Public Shared Function RemoveCarriageReturns(ls_value As String) As String
        ' Nothing gives an empty string, so callers always get a usable value.
        If ls_value Is Nothing Then
            Return String.Empty
        End If

        Return ls_value.Replace(vbCr, "").Replace(vbLf, "").Replace(Environment.NewLine, "")
    End Function

#End Region

End Class
