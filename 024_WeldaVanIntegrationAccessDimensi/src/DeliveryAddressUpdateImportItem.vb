' Syncs delivery addresses from a source report into the deliverylocations target through the
' AccessImportItem base. Target rows are keyed on customsort, and locationid is filled by
' auto-increment. Target rows that the base would delete are marked obsolete instead, and address
' columns lose their carriage returns.
Imports WeldaVan.Core
Imports WeldaVan.Import
Imports WeldaVan.DataWindow
Imports WeldaVan.CoreUI.Common

Public Class DeliveryAddressUpdateImportItem
    Inherits AccessImportItem

    Public Sub New(appObject As App, ao_connectionModule As Database.ConnectionModule)
        MyBase.New(appObject, ao_connectionModule)
        Me.PerformCataloguePriorityChecks = False
        Me.ImportProperties = 15
        Me.SetTargetPrimaryKeys("customsort")
    End Sub


    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        Return New DataStore("d_accimp_dimensions_deliverylocations_source", AccessFunctions.GetLibraryLocation(), AppObject)
    End Function

    Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
        Dim ds As DataWindow.DataStore = New DataStore("d_accimp_dimensions_deliverylocations_target", AccessFunctions.GetLibraryLocation(), AppObject)
        ' Maps locationid to the deliverylocations.locationid auto-increment, so new rows need no
        ' id from the source.
        ds.AutoIncrementFields.Add(New KeyValuePair(Of String, String)("locationid", "deliverylocations.locationid"))
        Return ds
    End Function

    Protected Overrides Function GetNewIntegrationItemSettings() As IntegrationItemSettings
        Return New AccessFromToImportItemSettings(Me.AppObject)
    End Function

    Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetTitle() As String
        Return "Delivery Address Sync"
    End Function

    ''' <summary>
    ''' When the base allows deletion, the row's location is set to obsolete = 1 in the target
    ''' database. False is always returned, so this override itself never approves removal of the
    ''' row.
    ''' </summary>
    Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
        If MyBase.CanDeleteRow(ai_targetRow) Then

            Dim locationid As String = TargetReport.GetItem(ai_targetRow, "locationid")

            Dim sql As String = "Update dba.deliverylocations set obsolete = 1 where locationid = ?"
            GetTargetAppObject().GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, locationid)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Carriage returns are stripped from the five address columns only, so those source values
    ''' reach the base without them; other columns pass through unchanged.
    ''' </summary>
    Protected Overrides Function GetSourceColumnValue(ai_targetRow As Integer, as_column As String) As String
        Dim s As String = MyBase.GetSourceColumnValue(ai_targetRow, as_column)

        Select Case as_column
            Case "locaddress1", "locaddress2", "locaddress3", "locaddress4", "locaddress5"
                s = AccessFunctions.RemoveCarriageReturns(s)
        End Select

        Return s
    End Function
End Class
