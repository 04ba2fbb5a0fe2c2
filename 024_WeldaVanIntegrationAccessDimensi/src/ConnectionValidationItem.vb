' Checks that each Access Dimensions connection named by the integration extension can be opened,
' and adds a validation error for each one that cannot. Start walks the connection names in order.
' For each name it builds a fresh AccessConnection from the app's connection factory and a new
' Transaction, so a failing connection does not affect the next one. A thrown exception and a
' return code below one are reported as separate errors. Each error carries a support solution
' bound to ContactSupport.
Imports WeldaVan.Integration.Validation
Imports WeldaVan.Database

Public Class ConnectionValidationItem
    Inherits ValidationItem

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Access Connections"
        End Get
    End Property

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Overrides Sub Start()
        Dim lo_error As ValidationErrorItem
        Dim lo_solution As SolutionItem
        Dim lo_extension As New IntegrationExtension(AppObject)
        Dim ll_result As Long
        Dim lo_connection As AccessConnection
        Dim lo_transaction As Transaction

        For Each ls_connectionName As String In lo_extension.GetConnectionNames()
            lo_connection = New AccessConnection(ls_connectionName, AppObject, AppObject.GetConnectionFactory())
            lo_transaction = New Transaction(AppObject)
            Try
                ' The catch sits inside the loop, so Continue For can skip the return-code check
                ' for this name and go on to the next one.
                ll_result = lo_connection.Connect(lo_transaction)
            Catch ex As Exception
                lo_error = New ValidationErrorItem("Unable to connect to Access Dimensions", "The connection settings specified in the CRM admin tables do not work. Please update the system connection parameters.")
                lo_solution = New SolutionItem(AppObject, "Contact WeldaVan support", "Please contact your WeldaVan support team to assist if required.", AddressOf ContactSupport)
                lo_error.AvailableSolutions.Add(lo_solution)
                ErrorList.Add(lo_error)
                Continue For
            End Try
            ' Zero or negative codes count as failure, and the code goes into the message. For
            ' example, 0 gives "...failed with a return code of 0".
            If ll_result < 1 Then
                lo_error = New ValidationErrorItem("Unable to connect to Access Dimensions", "An attempt to connect to the Access Dimensions data failed with a return code of " & ll_result)
                lo_solution = New SolutionItem(AppObject, "Contact WeldaVan support", "Please contact your WeldaVan support team to assist.", AddressOf ContactSupport)
                lo_error.AvailableSolutions.Add(lo_solution)
                ErrorList.Add(lo_error)
            End If
        Next
    End Sub

    Private Sub ContactSupport()
    End Sub

End Class
