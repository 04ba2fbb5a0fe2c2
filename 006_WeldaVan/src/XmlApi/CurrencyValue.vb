' Wraps a currency value object from the app's object factory so callers can set a value, its
' decimals, a mask and a base conversion rate, and read back the formatted value or the mask.
' Every method calls GetInternalObject and converts the late-bound result with CType: to String
' for the two getters and to Integer for the four setters.
Namespace XmlApi
Public Class CurrencyValue
    Inherits BaseObject

    Public Sub New()
        ' The parameterless form binds to App.SharedInstance, so all instances built this way
        ' share that app object.
        Me.New(App.SharedInstance)
    End Sub


    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub


    Protected Overrides Function GetNewInternalObject() As Object
        'Check whether this object is available in the current build
        Me.AppObject.VerifyMinimumVersion("652000218")
        ' The minimum-version check runs ahead of the factory call, so an older build is checked
        ' before the currency object is ever requested.
        Return Me.AppObject.ObjectFactory.getcurrencyvalue()
    End Function
    Public Function GetCurrencyMask(formatstyle As Enumerations.CurrencyFormatStyle, includesymbol As Boolean) As String
        ' GetInternalObject returns Object, so getcurrencymask binds at run time, and CType then
        ' turns whatever comes back into a String.
        Return CType(Me.GetInternalObject().getcurrencymask(formatstyle, includesymbol), String)
    End Function
    Public Function GetCurrencyValue(formatstyle As Enumerations.CurrencyFormatStyle, roundingstyle As Enumerations.RoundingStyle, includesymbol As Boolean) As String
        Return CType(Me.GetInternalObject().getcurrencyvalue(formatstyle, roundingstyle, includesymbol), String)
    End Function
    Public Function SetBaseConversionRate(rate As Decimal, multiply As Boolean) As Integer
        Return CType(Me.GetInternalObject().setbaseconversionrate(rate, multiply), Integer)
    End Function
    Public Function SetCurrencyDecimals(decimalplaces As Integer) As Integer
        Return CType(Me.GetInternalObject().setcurrencydecimals(decimalplaces), Integer)
    End Function
    Public Function SetCurrencyMask(mask As String) As Integer
        Return CType(Me.GetInternalObject().setcurrencymask(mask), Integer)
    End Function
    Public Function SetCurrencyValue(formattedcurrency As String, formatstyle As Enumerations.CurrencyFormatStyle, roundingstyle As Enumerations.RoundingStyle) As Integer
        Return CType(Me.GetInternalObject().setcurrencyvalue(formattedcurrency, formatstyle, roundingstyle), Integer)
    End Function
End Class
End Namespace
