' Imports products and keys each source row by an upper-cased hash of its upper-cased prodref,
' stored in customsort. Source values pass through an overridden GetSourceColumnValue. It
' upper-cases prodref and fills a blank category with the unassigned category, which it creates
' along with its system option the first time it is needed. A deletion becomes marking the product
' obsolete, a duplicate-key database error gets a readable message, and after finishing, a
' proditem_xtra row is added for each product missing one.
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

Public Class OperaProductItems
	Inherits OperaImportItem

	''' <summary>
	''' Solution identifier attached in OnError to errors from the -193 duplicate case.
	''' </summary>
	Friend Const ERROR_SQL_193 As String = "Proditem_SQL_-193"

	Private Const SYSTEMOPTION_UNASSIGNED_PRODUCT_CATEGORY As String = "unassigned product category code"
	Private Const DEFAULT_UNASSIGNED_PRODUCT_CATEGORY As String = "UNASSIGNED"
	Private Const COLUMN_CUSTOMSORT As String = "customsort"

	Private _unassignedProductCategory As String
	Private _integrationExtension As IntegrationExtension

	Public Sub New( appObject As WeldaVan.App, integrationExtension As IntegrationExtension)
		MyBase.New( appObject )
		_integrationExtension = integrationExtension

		SetTargetPrimaryKeys(New String() {COLUMN_CUSTOMSORT})

	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore
		Return New DataStore( "d_accimp_opera_proditem_source", GetLibraryLocation())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore
		Return New DataStore( "d_accimp_opera_proditem_target", GetLibraryLocation())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Products"
	End Function

	Public Overrides Sub InitialiseImportItem()
        MyBase.InitialiseImportItem()
        ' If the option is empty, the unassigned category is created lazily by
        ' GetSourceColumnValue.
        _unassignedProductCategory = Trim(AppObject.GetPsSystem().GetSystemOption( SYSTEMOPTION_UNASSIGNED_PRODUCT_CATEGORY, OperatingCompany ) )
	End Sub

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function

	Protected Overrides Function GetNewVisualComponent() As WeldaVan.Integration.IntegrationItemControl
        Return New ImportItemControl()
	End Function


	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return False
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return False
		End Get
	End Property

	Protected Overrides Sub ProcessSourceReportIntoBatches(ab_end As Boolean, ab_sorted As Boolean)
		Dim ll_rowCount As Integer
        Dim ls_productRef, ls_customSort As String

		'Update customsort with hashing of prodref 
		ll_rowCount = SourceReport.RowCount
        If ll_rowCount > 0 Then
            ls_productRef = Trim(GetSourceColumnValue(ll_rowCount, "prodref"))
            ' GetSourceColumnValue has already upper-cased prodref, and the hash output is
            ' upper-cased again before it is stored. The key therefore depends on the case of
            ' neither.
            ls_customSort = ImportItem.HashString(UCase(ls_productRef))
            SourceReport.SetItem(ll_rowCount, COLUMN_CUSTOMSORT, UCase(ls_customSort))
        End If

		'Then call ancestor event and bail
		MyBase.ProcessSourceReportIntoBatches( ab_end, ab_sorted )
	End Sub


	''' <summary>
	''' Trace for a blank category on a fresh system: "" trims to "" and _unassignedProductCategory
	''' is "", so ConfigureUnassignedProductCategory sets it to UNASSIGNED and that value is
	''' returned. Later blank rows reuse it without configuring again.
	''' </summary>
	Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
		'Override allows us to manipulate column data prior to the batch
		'creation process e.g. Transform all Opera product refs to uppercase

        Dim ls_value As String

		ls_value = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
		Select Case as_column

            Case "prodcateg"
                If Trim(ls_value) = "" Then
                    If _unassignedProductCategory = "" Then
                        ConfigureUnassignedProductCategory()
                    End If
                    ls_value = _unassignedProductCategory
                End If

            Case "prodref"

                ls_value = UCase(ls_value)

		End Select

		Return ls_value

	End Function

	''' <summary>
	''' Sets the field to the default code and makes sure a category row with that code exists for
	''' the operating company, inserting and saving one if retrieval finds none. It then stores the
	''' default as the system option so later initialisations read it back. A save result below 1
	''' throws before the option is written, though by then the field already holds the default.
	''' </summary>
	Private Sub ConfigureUnassignedProductCategory()

		_unassignedProductCategory = DEFAULT_UNASSIGNED_PRODUCT_CATEGORY
		
		Using prodCategReport As DataStore = New DataStore("d_accimp_opera_prodcatg_unassigned", GetLibraryLocation())

            Dim rowCount As Integer

			rowCount = prodCategReport.Retrieve(OperatingCompany, _unassignedProductCategory)
            If rowCount < 1 Then
                prodCategReport.InsertRow()
                prodCategReport.SetItem(1, "opco", OperatingCompany)
                prodCategReport.SetItem(1, "prodcateg", _unassignedProductCategory)
                prodCategReport.SetItem(1, "categdesc", "Unassigned Product Category")

                Dim saveResult As Long

                saveResult = prodCategReport.Save()
                If saveResult < 1 Then
                    Throw New InvalidOperationException("Failed to created unassigned product category: " & saveResult)
                End If
            End If
        End Using

		AppObject.GetPsSystem().SetSystemOption( SYSTEMOPTION_UNASSIGNED_PRODUCT_CATEGORY, OperatingCompany, DEFAULT_UNASSIGNED_PRODUCT_CATEGORY )

	End Sub

	Protected Overrides Sub OnError( ao_errorObject As ErrorHandler.ErrorObject )
        'Intercept any common Opera errors and raise a friendly message
        Dim localErrorObject As New ErrorHandler.ErrorObject(ao_errorObject.ExceptionObject)

        ' Only DataWindow database errors with SqlDbCode -193 are rewritten. Every other error
        ' goes to the ancestor unchanged.
        If TypeOf ao_errorObject.ExceptionObject Is Sybase.DataWindow.DbErrorException Then
            Dim dbError As Sybase.DataWindow.DbErrorException

            dbError = CType(ao_errorObject.ExceptionObject, Sybase.DataWindow.DbErrorException)
            Select Case dbError.SqlDbCode

                Case -193
                    'This error occurs when a product is duplicated in Opera
                    Dim targetPrimaryKey As String

                    ' The error's row number indexes the target report to find the clashing
                    ' prodref.
                    targetPrimaryKey = TargetReport.GetItem(dbError.RowNumber, "prodref" )

                    localErrorObject.ExceptionDetails.Add("Description:", "The product " + targetPrimaryKey + " is duplicated within the Opera data.")
                    localErrorObject.SolutionID = ERROR_SQL_193
                    localErrorObject.SolutionDetails.Add("Prodref:", targetPrimaryKey)
                    MyBase.OnError(localErrorObject)
                    ' Returning here stops the original error object from also being passed to the
                    ' ancestor.
                    Return

            End Select
        End If

        MyBase.OnError(ao_errorObject)

	End Sub


	''' <summary>
	''' Always returns False, so the ancestor never deletes a product row. When the ancestor would
	''' allow deletion, the product is marked obsolete instead, unless its obsolete column already
	''' reads "1".
	''' </summary>
	Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
		If MyBase.CanDeleteRow( ai_targetRow) Then
			'update product to be obsoleted in Opera
			If TargetReport.GetItem( ai_targetRow, "obsolete" ) = "1" Then
				'already obsoleted
			Else
				'Obsolete this record in Opera
				Dim targetPrimaryKey As String
				targetPrimaryKey = TargetReport.GetItem(ai_targetRow, "prodref")

                Dim updateSQL As String

				updateSQL = "update dba.proditem set obsolete = 1 where opco_code = ? and prodref = ?"
				' Parameters bind in order to opco_code and prodref.
				AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(updateSQL, OperatingCompany, targetPrimaryKey)

			End If
		End If

		Return False
	End Function


	Protected Overrides Sub OnFinished(e As EventArgs)
        Dim rowCount As Integer

		MyBase.OnFinished( e )

		' ON EXISTING SKIP adds proditem_xtra rows only for products that lack one.
		rowCount = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("BEGIN INSERT INTO dba.proditem_xtra ON EXISTING SKIP WITH AUTO NAME SELECT opco_code, prodref FROM dba.proditem; COMMIT; END;")

		OnMessage( String.Format( "Processed: {0} rows in {1}.", rowCount.ToString(), "proditem_xtra" ) )


	End Sub

End Class
