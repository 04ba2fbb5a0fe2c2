' Checks that every Opera connection can be opened and read. The Opera integration extension
' supplies the connection names, and each one gets its own connection manager and a new
' OperaTransaction. A successful connect is followed by a retrieve of the "d_opera_iparm" data
' store through that same transaction. Each failed connect or retrieve adds one error with a
' single contact-support solution to ErrorList. Checking always moves on to the next name.
Imports WeldaVan

Public Class ConnectionValidationItem
	Inherits WeldaVan.Integration.Validation.ValidationItem
	
	Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "Opera Connections"
		End Get
	End Property
	
	Protected Overrides Sub Start()
		Dim ls_conn As String
		Dim lo_validationError As WeldaVan.Integration.Validation.ValidationErrorItem
		Dim lo_solution As WeldaVan.Integration.Validation.SolutionItem
		Dim ln_ret As Long
		Dim lo_connectionExtension As OperaIntegrationExtension = New WeldaVan.Integration.Opera.OperaIntegrationExtension(Me.AppObject)
		Dim lo_connectionMgr As OperaDBConnection
		Dim lo_txn As OperaTransaction
		Dim ls_connStr As String
		Dim ls_opCo As String
	
		For Each ls_conn In lo_connectionExtension.GetConnectionNames()
			lo_connectionMgr = Me.AppObject.GetConnectionFactory().GetConnectionManager(ls_conn)
			lo_txn = New OperaTransaction(Me.AppObject)
			ls_connStr = lo_connectionMgr.GetConnectionString()
			' The operating company is the last character before the first ".DBC" in the
			' upper-cased string. For example, "SOURCEDB=C:\DATA\COMP_Z.DBC;..." splits to
			' "SOURCEDB=C:\DATA\COMP_Z" and gives "Z". With no ".DBC" present, it is the last
			' character of the whole string.
			ls_opCo = Right(Split(ls_connStr.ToUpper(), ".DBC")(0), 1)
			Try
				' An exception here records an error and skips the return-code check and the
				' retrieve for this connection.
				ln_ret = lo_connectionMgr.Connect(lo_txn)
			Catch ex As Exception
				lo_validationError = New WeldaVan.Integration.Validation.ValidationErrorItem("Unable to connect to Pegasus Opera", _
				"The location specified in the connection parameters cannot be found. Please update the system connection parameters." )
				lo_solution = New WeldaVan.Integration.Validation.SolutionItem(Me.AppObject, "Contact WeldaVan support", "Please contact your WeldaVan support team to assist if required.", AddressOf ContactSupport)
				lo_validationError.AvailableSolutions.Add(lo_solution)
				Me.ErrorList.Add(lo_validationError)
				Continue For
			End Try
			' Zero and negative return codes both count as a failed connection, and the code is
			' quoted in the message.
			If ln_ret < 1 Then
				lo_validationError = New WeldaVan.Integration.Validation.ValidationErrorItem("Unable to connect to Pegasus Opera", _
					"An attempt to connect to the Pegasus Opera data failed with a return code of " & ln_ret)
				lo_solution = New WeldaVan.Integration.Validation.SolutionItem(Me.AppObject, "Contact WeldaVan support", _
					"Please contact your WeldaVan support team to assist.", AddressOf ContactSupport)
				lo_validationError.AvailableSolutions.Add(lo_solution)
				Me.ErrorList.Add(lo_validationError)
			Else
				Using ldw_iparm As WeldaVan.DataWindow.DataStore = New WeldaVan.DataWindow.DataStore("d_opera_iparm")
					' The company is set on the transaction before the SELECT is rewritten,
					' because the rewrite goes through the same transaction object.
					lo_txn.SetOperatingCompany(ls_opCo)
					ldw_iparm.SetTransaction(lo_txn)
					ldw_iparm.SetSQLSelect(lo_txn.AdjustSqlSyntaxForOperatingCompany(ldw_iparm.GetSQLSelect()))
					ldw_iparm.FixedTransaction = True
					ln_ret = ldw_iparm.Retrieve()
					' A return of 0 is reported as a failed retrieve, just as a negative code is.
					If ln_ret < 1 Then
						lo_validationError = New WeldaVan.Integration.Validation.ValidationErrorItem("Unable to retrieve from IParm", _
							"An attempt to retrieve basic settings from Pegasus Opera failed with a return code of " & ln_ret)
						lo_solution = New WeldaVan.Integration.Validation.SolutionItem(Me.AppObject, "Contact WeldaVan support", _
							"Please contact your WeldaVan support team to assist.", AddressOf ContactSupport)
						lo_validationError.AvailableSolutions.Add(lo_solution)
						Me.ErrorList.Add(lo_validationError)
					End If
				End Using
			End If
		Next ls_conn
	End Sub
	
	Private Sub ContactSupport()
	End Sub
End Class
