''' <summary>
''' Legacy copies of the currency format, initialisation response, quantity format and rounding
''' enumerations, kept visible to COM and hidden from editor listings, with every member marked
''' obsolete and pointing to its counterpart in the Enumerations class.
''' </summary>
<Obsolete("Please use the WeldaVan.Enumerations class instead")>  _
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>  _
Public Class Enumerators

	''' <summary>
	''' Obsolete with the error flag set to True turns any reference into a compile error, so
	''' callers must move to the replacement; the values are set explicitly so they stay fixed for
	''' COM.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)> _
	<Obsolete("Please use WeldaVan.Enumerations.CurrencyFormatStyle instead", True)> _
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>  _
	Public Enum CurrencyFormatStyle
		Native = 0
		StringFormatForDisplay = 1
		DecimalFormat = 2
	End Enum

	<System.Runtime.InteropServices.ComVisible(True)> _
	<Obsolete("Please use WeldaVan.Enumerations.InitialiseResponses instead", True)> _
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>  _
	Public Enum InitialiseResponses
		''' <summary>
		''' Success is 1 and AlreadyConnected is 0, so zero does not mean failure here; every other
		''' member is negative.
		''' </summary>
		Success = 1
		AlreadyConnected = 0
		UnknownError = -1
		InvalidProfile = -9998
		InvalidKeys = -9999
		IntegratedLoginFailed = -8999
		InvalidPBDs = -7999
		ConnectionStringBlank = -9980
		MissingVersionSpecific = -7998
	End Enum


	<System.Runtime.InteropServices.ComVisible(True)> _
	<Obsolete("Please use WeldaVan.Enumerations.QuantityFormatStyle instead", True)> _
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>  _
	Public Enum QuantityFormatStyle
		Native = 0
		StringFormatForDisplay = 1
		DecimalFormat = 2
		WholeItmes = 3
		RemainingParts = 4
	End Enum

	''' <summary>
	''' Unlike the other three enums, this Obsolete attribute has no error flag, so existing
	''' references still compile with only a warning.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(True)> _
	<Obsolete("Please use WeldaVan.Enumerations.RoundingStyle instead")>  _
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>  _
	Public Enum RoundingStyle
		RoundDown = 0
		RoundNearest = 1
		RoundUp = 2
	End Enum

End Class
