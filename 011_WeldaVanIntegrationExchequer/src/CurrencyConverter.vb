#Region " Imports "

Imports Enterprise04

#End Region

''' <summary>
''' Currency Conversion class (Exchequer to WeldaVan currency code, app.currency_code etc).
''' </summary>
Public Class CurrencyConverter
	Implements IDisposable

	Private io_toolkit As Enterprise04.Toolkit

	''' <summary>
	''' Filled on the first lookup of each number and never cleared before Dispose, so a symbol
	''' changed later in System Setup is not seen here even when AutoRefreshSystemSetup is on.
	''' </summary>
	Private io_exchToPsCurrCode As New Generic.Dictionary(Of Integer, String)

	Private ib_autoRefreshSystemSetup As Boolean = True


	Private is_logSection As String

	Private io_integrationItem As ExchequerImportItem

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


	''' <summary>
	''' Constructor
	''' </summary>		
	Public Sub New(ao_exchToolKit As Enterprise04.Toolkit, ao_integrationItem As ExchequerImportItem, as_logSection As String)
		Me.ExchequerToolkit = ao_exchToolKit
		is_logSection = as_logSection
		io_integrationItem = ao_integrationItem
	End Sub

	''' <summary>
	''' Converts a currency using current exchange rates.
	''' </summary>
	''' <param name="ad_amount">Amount to convert</param>
	''' <param name="ai_fromCurrency">Currency number currency converting from. The Euro is always currency number 0.</param>
	''' <param name="ai_toCurrency">Currency number currency converting to. The Euro is always currency number 0.</param>		
	''' <returns>The amount in the new currency. Returns zero if a currency number is out of range.</returns>
	''' <remarks>Delphi, Prospect: Exchequer_to_end_currency, itemutil.pas</remarks>
	Public Function ConvertCurrency_UseExchCurrentRate(ad_amount As Decimal, ai_fromCurrency As Integer, ai_toCurrency As Integer) As Decimal

		'If the currencies are the same then do nothing
		If ai_fromCurrency = ai_toCurrency Or (ai_fromCurrency <= 1 And ai_toCurrency <= 1) Then
			' Numbers 0 and 1 count as the same currency. Any pair both at or below 1,
			' negatives included, returns the amount untouched and skips the range check; e.g.
			' from -3 to 1 returns the input.
			Return ad_amount

		Else
			'check that we need to convert, i.e. if the amount is zero then there is no need
			If ad_amount = 0 Then
				' Zero returns before the range checks, so an out-of-range number with a zero
				' amount raises no message.
				Return 0
			End If

			'don't convert as currency is below 0 or above max
			If ai_fromCurrency < 0 Or ai_fromCurrency > 89 Then
				' The limit 89 is fixed here, unlike the ssMaxCurrency limit used by the
				' lookups below. A 0 return cannot be told apart from a real zero result.
				io_integrationItem.OnMessage("Currency number " & CStr(ai_fromCurrency) & " is out of range.")
				Return 0

			ElseIf ai_toCurrency < 0 Or ai_toCurrency > 89 Then
				io_integrationItem.OnMessage("Currency number " & CStr(ai_toCurrency) & " is out of range.")
				Return 0

			Else

				'do we need to refresh setup object before converting. snapshot may have changed for instance.
				If ib_autoRefreshSystemSetup Then ExchequerToolkit.SystemSetup.Refresh()

				'upgrade currency observing all the rounding laws (using the current rate)
				Return ExchequerToolkit.Functions.entConvertAmount(ad_amount, ai_fromCurrency, ai_toCurrency, False)
			End If

		End If

	End Function

	''' <summary>
	''' Delphi: exch_currency_to_ps_currency_code, monwasst.pas
	''' </summary>
	''' <param name="ai_exch_currencyno"></param>
	''' <returns></returns>
	Public Function Exch_currencyNo_to_ps_currencyCode(ai_exch_currencyno As Integer) As String
		Dim cursymbol As String

		' A cached entry returns before the range check and the refresh.
		Try : If io_exchToPsCurrCode.ContainsKey(ai_exch_currencyno) Then Return io_exchToPsCurrCode.Item(ai_exch_currencyno)
			If ai_exch_currencyno < 0 Or ai_exch_currencyno > io_integrationItem.ExchequerToolkit.SystemSetup.ssMaxCurrency Then
				io_integrationItem.OnMessage("Currency number " & CStr(ai_exch_currencyno) & " is out of range. The max number for your system is: " & CStr(io_integrationItem.ExchequerToolkit.SystemSetup.ssMaxCurrency))
				' Out-of-range numbers are not cached, so each call repeats the message.
				Return Nothing
			End If

			'get symbol from system object and return that
			If ib_autoRefreshSystemSetup Then ExchequerToolkit.SystemSetup.Refresh()

			cursymbol = ExchequerToolkit.SystemSetup.ssCurrency(ai_exch_currencyno).scSymbol

			'Special cases are set up to force some Exchequer currency indicators to meet ISO currency code equivalents
			If Len(cursymbol) > 0 AndAlso Asc(cursymbol) = 156 Then cursymbol = "£"

			io_exchToPsCurrCode.Add(ai_exch_currencyno, cursymbol)

			Return cursymbol

		Catch e As Exception
			' Logs the currency context, then rethrows the original exception.
			io_integrationItem.AppObject.GetLogger.WriteLine(String.Concat("error for currency code: ", ai_exch_currencyno), is_logSection)
			io_integrationItem.AppObject.GetLogger.WriteLine(String.Concat("currency system: ", CStr(io_integrationItem.ExchequerToolkit.SystemSetup.ssCurrencyVersion)), is_logSection)
			io_integrationItem.AppObject.GetLogger.WriteLine(String.Concat("Max: ", io_integrationItem.ExchequerToolkit.SystemSetup.ssMaxCurrency), is_logSection)
			Throw
		End Try

	End Function

	''' <summary>
	''' Delphi: ps_currency_code_to_exch_currency_no, monwasst.pas
	''' </summary>
	''' <param name="as_ps_currencycode"></param>
	''' <returns></returns>
	Public Function Ps_currencycode_to_exch_currencyno(as_ps_currencycode As String)

		'get symbol from system object and return that
		If ib_autoRefreshSystemSetup Then ExchequerToolkit.SystemSetup.Refresh()

		'now find it
		Dim ci_maxcurrency As Integer = ExchequerToolkit.SystemSetup.ssMaxCurrency
		Dim i_currency As Integer
		' Starts at 1, so currency 0 is never matched. A code that matches nothing, or
		' Nothing, falls back to currency 1.
		For i_currency = 1 To ci_maxcurrency
			'get symbol
			Dim s_symbol As String = ExchequerToolkit.SystemSetup.ssCurrency(i_currency).scSymbol
			' A blank symbol, or one whose first character code is 156, is compared as "£", so
			' the first such currency answers "£".
			If Trim(s_symbol) = "" OrElse Asc(s_symbol) = 156 Then
				'need to special case this - it should default to 1 or GBP which is number 1 
				s_symbol = "£"
			End If

			If Trim(s_symbol) = as_ps_currencycode Then
				Return i_currency
			End If
		Next

		Return 1

	End Function


#Region "IDisposable Support"
	Private disposedValue As Boolean ' To detect redundant calls

	''' <summary>
	''' IDisposable
	''' </summary>
	''' <param name="disposing"></param>
	''' <remarks></remarks>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not disposedValue Then
			io_exchToPsCurrCode = Nothing

			' Only the reference is dropped; the toolkit object itself is left to whoever
			' created it.
			io_toolkit = Nothing
		End If
		disposedValue = True
	End Sub

	''' <summary>
	''' IDisposable
	''' </summary>
	''' <remarks></remarks>
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
