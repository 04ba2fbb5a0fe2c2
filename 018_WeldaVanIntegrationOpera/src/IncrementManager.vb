' Reads the current invoice or credit reference from an Opera parameter record. Both public
' reference methods go through one private helper. The helper opens a DataStore on the
' "d_opera_iparm" layout and connects through the connection manager named at construction. It
' borrows a transaction marked in use, retrieves the record, frees the transaction, and then reads
' the requested column. The enum overload sends Invoice and Credit to the two reference methods
' and rejects any other type.
#Region "Imports"

Imports WeldaVan.Database
Imports WeldaVan.DataWindow

#End Region

Public Class IncrementManager
    Inherits BaseObject

#Region "Declarations"

    ''' <summary>
    ''' Passed to the connection factory to pick the connection manager; only the two-argument
    ''' constructor sets it.
    ''' </summary>
    Private _connectionName As String

#End Region

#Region "Constructors"

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Sub New(appObject As App, as_connection As String)
        MyBase.New(appObject)
        _connectionName = as_connection
    End Sub

#End Region

#Region "Functions"

    Public Function GetNextInvoiceReference() As String
        Return GetNextIncrement("ip_invno")
    End Function

    Public Function GetNextCreditReference() As String
        Return GetNextIncrement("ip_credno")
    End Function

    Private Function GetNextIncrement(as_field As String) As String
        Using lds_incr As New DataStore("d_opera_iparm", OperaImportItem.GetLibraryLocation)
            Using opConn As OperaDBConnection = AppObject.GetConnectionFactory().GetConnectionManager(_connectionName)
                opConn.Connect(New Transaction(AppObject))

                Dim transaction As Transaction = Nothing
                Try
                    ' The borrowed transaction is flagged in use, so the Finally block must clear
                    ' the flag even when Retrieve throws, or it stays reserved.
                    transaction = opConn.GetAvailableTransactionAndSetInUse()
                    lds_incr.SetTransaction(transaction)
                    lds_incr.FixedTransaction = True

                    lds_incr.Retrieve()
                Finally
                    If transaction IsNot Nothing Then
                        transaction.InUse = False
                    End If
                End Try
                ' Runs after the transaction is released, reading the already retrieved data; row
                ' 1 is used, and the column name decides invoice or credit.
                Return lds_incr.GetItem(1, as_field)
            End Using
        End Using
    End Function

    Public Function GetNextIncrement(ao_transactionType As TransactionType) As Object
        Select Case ao_transactionType
            Case TransactionType.Invoice : Return GetNextInvoiceReference()
            Case TransactionType.Credit : Return GetNextCreditReference()
            Case Else
                ' The enum value is concatenated into the message, so the caller sees which type
                ' was rejected.
                Throw New ArgumentException("The specified type (" & ao_transactionType & ") is not currently supported.", "ao_transactionType")
        End Select
    End Function

#End Region

#Region "Overrides"

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

#End Region

End Class
