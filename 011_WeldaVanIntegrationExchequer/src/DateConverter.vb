Imports Enterprise04

''' <summary>
''' Converts Exchequer SQL dates (YYYYMMDD, e.g. 20160925), properly formats them to be recognised and saved into SQL
''' Also handles null values for empty dates in SQL (YYYYMMDD, e.g.00000000)
''' </summary>
Public Class DateConverter
	Inherits WeldaVan.BaseObject

	Private Const NULL_DATE = "00000000" 'e.g. When the date is 0 in Exchequer SQL

	Private LOG_SECTION As String

	Private io_toolkit As Enterprise04.Toolkit

	Private ib_autoRefreshSystemSetup As Boolean = True

	Private io_importItem As ExchequerImportItem

	Public Property ExchequerToolkit() As Enterprise04.Toolkit
		Get
			Return io_toolkit
		End Get
		Set(Value As Enterprise04.Toolkit)
			io_toolkit = Value
		End Set
	End Property

	''' <summary>
	''' Allows the toolkit system setup object to refresh itself each time
	''' important reference data is collected e.g. currency info; decimals.
	''' </summary>
	Public Property AutoRefreshSystemSetup() As Boolean
		Get
			Return ib_autoRefreshSystemSetup
		End Get
		Set(Value As Boolean)
			ib_autoRefreshSystemSetup = Value
		End Set
	End Property

	Public Sub New(ao_toolkit As Enterprise04.Toolkit, ao_importItem As ExchequerImportItem, as_logSection As String, appObject As App)
		MyBase.New(appObject)
		io_toolkit = ao_toolkit
		' ao_importItem is not stored; IsDateInEffectiveRange takes its own item for messages.
		LOG_SECTION = as_logSection
	End Sub

	''' <summary>
	''' check that the effective dates are within range (use entFormatDate from toolkit to do this)
	''' </summary>
	''' <param name="as_exchdateFrom"></param>
	''' <param name="as_exchdateTo"></param>
	''' <param name="ao_importItem"></param>
	''' <param name="as_stockcode"></param>
	''' <param name="as_accountCode"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function IsDateInEffectiveRange(as_exchdateFrom As String, as_exchdateTo As String, ao_importItem As ExchequerImportItem, as_stockcode As String, as_accountCode As String) As Boolean
		Me.AppObject.GetLogger.WriteLine("From Date: " & as_exchdateFrom & " - To Date: " & as_exchdateTo, LOG_SECTION)

		' A blank or missing end date counts as out of range, not as open ended.
		If Trim(as_exchdateTo) = "" Or as_exchdateTo Is Nothing Then
			'something wrong with data
			Return False
		End If

		If Trim(as_exchdateFrom) = "" Or as_exchdateFrom Is Nothing Then
			Return False
		End If

		Dim dateTo, dateFrom As Date

		as_stockcode = Trim(as_stockcode)

		Dim tk As Enterprise04.Toolkit = Me.ExchequerToolkit
		If tk Is Nothing Then Return False

		Try
			' A date the toolkit cannot format is reported against the stock code, plus the
			' account when one is given, and counts as out of range.
			dateFrom = tk.Functions.entFormatDate(as_exchdateFrom, "yyyy-mm-dd")
			Me.AppObject.GetLogger.WriteLine("Date From Converted: " & dateFrom, LOG_SECTION)
		Catch exx As Exception
			Dim as_accountInclude As String = IIf(as_accountCode <> "", " - Account: " & as_accountCode, "")
			ao_importItem.OnMessage("Invalid effective from date on item: " & as_stockcode & " - value: " & as_exchdateFrom & as_accountInclude)
			Return False
		End Try


		Try
			dateTo = tk.Functions.entFormatDate(as_exchdateTo, "yyyy-mm-dd")
			Me.AppObject.GetLogger.WriteLine("Date To Converted: " & dateTo, LOG_SECTION)
		Catch exx As Exception
			Dim as_accountInclude As String = IIf(as_accountCode <> "", " - Account: " & as_accountCode, "")
			ao_importItem.OnMessage("Invalid effective to date on item: " & as_stockcode & " - value: " & as_exchdateTo & as_accountInclude)
			Return False
		End Try

		' Both ends are inclusive and Today has no time part, so a range from today to today
		' is in effect.
		If Today >= dateFrom AndAlso Today <= dateTo Then
			Return True
		End If

		Return False

	End Function

	''' <summary>
	''' Mandatory for any converted date using this method as it converts Null dates into DateTime Min or nothing.
	''' Valid conversion is returned if it's an actual date (non-null)
	''' </summary>
	''' <param name="value"></param>
	''' <returns></returns>
	Public Function GetDateOrNull(value As String) As Nullable(Of DateTime)
		If String.IsNullOrEmpty(value) OrElse value = NULL_DATE Then
			Return Nothing
		End If

		Dim dateBuf As Date
		' Empty or "00000000" gives Nothing, but a value that will not parse gives
		' DateTime.MinValue, so callers must check for both.
		Return If(DateTime.TryParse(io_toolkit.Functions.entFormatDate(value, "yyyy-mm-dd"), dateBuf), dateBuf, DateTime.MinValue)
	End Function

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)

		If disposing Then
			io_importItem = Nothing
			io_toolkit = Nothing
		End If
	End Sub

	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function
End Class
