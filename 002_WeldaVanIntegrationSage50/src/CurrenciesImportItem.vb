' Imports Sage 50 foreign currencies into the fcurrency table and adjusts a few source values on
' the way. Start reads the decimal-places system option once per run and stores it in
' _currencyDecimals before handing over to the base import. GetSourceColumnValue then serves that
' figure as every row's fcurrdec. Rows the base class would delete are marked obsolete with a
' direct update instead.
Imports Sybase.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Sybase.PowerBuilder
Public Class CurrenciesImportItem
    Inherits SageImportItem
    ''' <summary>
    ''' Falls back to 2 whenever the system option is missing or is not an integer.
    ''' </summary>
    Private _currencyDecimals As Integer = 2
    Public Sub New(ao_connectionModule As Database.ConnectionModule, app As WeldaVan.App)
        MyBase.New(ao_connectionModule, app)
        PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Sub Start()
        'Currency decimals
        'Sage50's Company.ini does not hold currency decimals, leaving it to be elicited from a system option
        Dim ls_currencyDecimals As String = Me.AppObject.GetPsSystem.GetSystemOption("sage currency decimals", OperatingCompany)
        ' TryParse writes 0 into the field when it fails, so the explicit reset is needed: an
        ' option of "abc" gives 2, while "3" gives 3.
        If Not Integer.TryParse(ls_currencyDecimals, _currencyDecimals) Then _currencyDecimals = 2
        ' The decimals are stored before MyBase.Start, so any source values read during the run
        ' already see them.
        MyBase.Start()
    End Sub

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_sage_fcurrency_source", SageImportItem.GetLibraryLocation(), MyBase.GetSourceAppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New DataWindow.DataStore("d_accimp_sage_fcurrency_target", SageImportItem.GetLibraryLocation(), MyBase.GetTargetAppObject)
    End Function

    Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, [as_column] As String) As String

        Dim ls_value As String
        Select Case [as_column]
            Case "fcurrrate"
                ls_value = MyBase.GetSourceColumnValue(ai_sourceRow, [as_column])
                'When zero, the default value in PCM is 10000, hence the substitution below
                If ls_value = "0" Then
                    Return "10000"
                Else
                    Return ls_value
                End If
            Case "fcurrdec"
                Return _currencyDecimals.ToString
            Case Else
                Return MyBase.GetSourceColumnValue(ai_sourceRow, [as_column])
        End Select

    End Function

    Public Overrides Function GetTitle() As String
        Return "Currencies"
    End Function

    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
        ' This is a soft delete. When the base allows the delete and the row is not yet obsolete,
        ' the currency is flagged obsolete for this operating company. Returning False in every
        ' case keeps the row itself from being removed.
        If MyBase.CanDeleteRow(ai_targetRow) AndAlso TargetReport.GetItem(ai_targetRow, "obsolete") = "0" Then
            Dim ls_code As String = TargetReport.GetItem(ai_targetRow, "fcurrcode")
            Dim ls_update As String = "update dba.fcurrency set obsolete = 1 where fcurrcode = ? and opco_code = ?"
            GetTargetAppObject().GetConnectionFactory.GetConnectionManager.ExecuteNonQuery(ls_update, New Object() {ls_code, OperatingCompany})

        End If
        Return False
    End Function


End Class
