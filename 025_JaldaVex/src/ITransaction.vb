''' <summary>
''' Requires a read-only integer ID and an integer-returning commit method.
''' </summary>
Public Interface ITransaction
	ReadOnly Property ID() As Integer
	Function CommitTransaction() As Integer
End Interface
