' Imports currency rows from an Access source into dba.fcurrency for the operating company. It
' pairs source and target reports that both arrive already sorted, so the base class can match
' them without sorting again. Add, update, delete and undelete are all enabled. Deletion is turned
' into a soft delete: instead of letting the base remove a target row, CanDeleteRow flags the
' currency obsolete in the database.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class CurrenciesImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As ConnectionModule)

        MyBase.New(appObject, ao_connectionModule)

        Me.PerformCataloguePriorityChecks = False
        Me.ImportProperties = WeldaVan.Import.ImportProperties.Add Or WeldaVan.Import.ImportProperties.Update Or WeldaVan.Import.ImportProperties.Delete Or WeldaVan.Import.ImportProperties.Undelete

    End Sub

    Protected Overrides ReadOnly Property SourceAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetNewSourceReport() As WeldaVan.DataWindow.DataStore
        Return New DataStore("d_accimp_dimensions_fcurrency_source",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As WeldaVan.DataWindow.DataStore
        Return New DataStore("d_accimp_dimensions_fcurrency_target",
                                 AccessFunctions.GetLibraryLocation(), Me.AppObject)
    End Function

    Public Overrides Function GetTitle() As String
        Return "Currencies"
    End Function

    ''' <summary>
    ''' Runs the base check first. If the base allows deletion and the row is not yet obsolete
    ''' ("0"), it sets obsolete = 1 for that currency code and company. Every path returns False, so
    ''' the base never deletes the row itself.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean

        If MyBase.CanDeleteRow(ai_targetRow) Then

            If ( Me.TargetReport.GetItem(ai_targetRow, "obsolete") = "0" ) Then

                  ' if status is 0, update to be obsoleted   
                  Dim sql As String
                  Dim code As String
                  code = Me.TargetReport.GetItem(ai_targetRow, "fcurrcode")
                  ' Scoped by opco_code, so the same currency code in other companies is
                  ' untouched.
                  sql = "update dba.fcurrency set obsolete = 1 where fcurrcode = ? and opco_code = ?"
                  Me.GetTargetAppObject.GetConnectionFactory().GetConnectionManager.ExecuteNonQuery(sql, {code, Me.OperatingCompany})

            End If
            Return False

        End If

        Return False

    End Function

End Class
