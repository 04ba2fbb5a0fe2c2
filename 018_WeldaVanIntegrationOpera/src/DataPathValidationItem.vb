' Checks that the "Opera II Eval" connection points at the demonstration data, and ignores every
' other connection name. It takes the SourceDB value from the connection string and compares it,
' ignoring case, with the Comp_Z.DBC file under the installation's base data path. On a mismatch,
' it builds a corrected connection string and attaches a solution that saves that string to the
' profile.
Imports WeldaVan

Public Class DataPathValidationItem
	Inherits WeldaVan.Integration.Validation.ValidationItem

	Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "Opera Data Path"
		End Get
	End Property
	
	Protected Overrides Sub Start()
		Dim ls_conn As String
		Dim ls_connList() As String
		Dim lo_validationError As WeldaVan.Integration.Validation.ValidationErrorItem
		Dim lo_solution As WeldaVan.Integration.Validation.SolutionItem
		Dim lo_connectionExtension As OperaIntegrationExtension = New WeldaVan.Integration.Opera.OperaIntegrationExtension(Me.AppObject)
		Dim lo_connectionMgr As WeldaVan.Database.ConnectionManager
		Dim ls_sourceDB As String
		Dim ls_demoPath As String
		Dim ls_connStr As String

		For Each ls_conn In lo_connectionExtension.GetConnectionNames()
			lo_connectionMgr = Me.AppObject.GetConnectionFactory().GetConnectionManager(ls_conn)
			If ls_conn = "Opera II Eval" Then 
				' The key is matched in any case, and the proposed fix is built from the
				' original string.
				ls_connStr = lo_connectionMgr.GetConnectionString()
				' For "Provider=x;SourceDB=C:\A.DBC;Exclusive=No", element 1 is
				' "C:\A.DBC;Exclusive=No". The next split on ";" then leaves "C:\A.DBC".
				ls_connList = Split(ls_connStr, "sourcedb=", -1, CompareMethod.Text)
				' Fewer than two parts means the key is absent. The exception then ends Start
				' without adding an error item.
				If ls_connList.Count() < 2 Then
					Throw New WeldaVan.Integration.Validation.SolutionFailedException("The connection parameters do not contain the element 'SourceDB'")
				End If
				ls_connList = Split(ls_connList(1), ";")
				ls_sourceDB = ls_connList(0)
				ls_demoPath = (New WeldaVan.Configuration.Installation()).GetBaseDataPath() & "\WeldaVan\WeldaVan CRM 6\Profiles\demonstration\Opera II Demo\Data\Comp_Z.DBC"
				If ls_demoPath.ToLower() <> ls_sourceDB.ToLower() Then
					' Every occurrence of the old path is replaced, matching in any case, wherever
					' it appears in the string.
					ls_connStr = Replace(ls_connStr, ls_sourceDB, ls_demoPath, 1, -1, CompareMethod.Text)
					lo_validationError = New WeldaVan.Integration.Validation.ValidationErrorItem("Opera II Demo Data Path Invalid", _
						"The location specified in the connection parameters is pointing to the wrong data.")
					lo_solution = New MoveDemoDataSolutionItem(AppObject, ls_conn, ls_connStr)
					lo_validationError.AvailableSolutions.Add(lo_solution)
					Me.ErrorList.Add(lo_validationError)
				End If
			End If
		Next ls_conn
	End Sub

	''' <summary>
	''' Holds the connection name and the corrected parameter string captured during validation, and
	''' applies them only when the solution action runs.
	''' </summary>
	Private Class MoveDemoDataSolutionItem
		Inherits WeldaVan.Integration.Validation.SolutionItem

		Private _connName As String
		Private _connParameters As String
		
		Public Sub New(ByVal appObject As App, ByVal as_connName As String, ByVal as_connParameters As String)
			MyBase.new(appObject)
			Me.Title = "Adjust the data path"
			Me.ShortDescription = "This option will automatically adjust the connection parameters to point to the demonstration Opera II data correctly."
			Me.SolutionAction = AddressOf AdjustConnectionParameters
			_connName = as_connName
			_connParameters = as_connParameters
			Me.AutoApplyPriority = 1
		End Sub

		''' <summary>
		''' Writes the string captured at validation time under "Connection Parameters", keyed by
		''' the connection name, replacing whatever value is stored there.
		''' </summary>
		Private Sub AdjustConnectionParameters()
			Using lo_appProfile As New AppProfile(Me.AppObject)
				lo_appProfile.SetProfileSetting("Connection Parameters", _connName, _connParameters)
			End Using
		End Sub
	End Class
End Class
