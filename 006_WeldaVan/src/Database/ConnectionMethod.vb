' Database access method: ODBC is 1 and OLE DB is 2.
Namespace Database
Public Enum ConnectionMethod
	Odbc = 1
	OleDb = 2
End Enum
End Namespace
