' Wraps a late-bound session object that comes from the application's object factory. Each public
' method forwards its arguments by method name through Utilities.InvokeMethod and converts the
' returned value to AuthenticateResult, String or Integer. The method names are plain strings, so
' the compiler checks neither the names nor the argument order, and a mismatch shows up only at
' run time. Every wrapper obtains its target through GetInternalObject from the base class.
Imports PbOpResult = WeldaVan.Cms.AuthenticateResult
Namespace Cms
Friend Class InternalSession
    Inherits BaseObject

#Region "Constructors-and-Destructors"
    Friend Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "Protected-Methods"
    ''' <summary>
    ''' This supplies the object the wrappers forward to, taken from the object factory on
    ''' _appObject.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return _appObject.ObjectFactory.getcmssession()
    End Function
#End Region

#Region "Public-Methods"
    Public Function AuthenticateSession(sessionID As String, requiredAuthority As Decimal, requireCRMUser As Boolean) As PbOpResult
        ' CType throws InvalidCastException if the returned value cannot convert to
        ' AuthenticateResult, so callers receive either a result or an exception.
        Return CType(Utilities.InvokeMethod(GetInternalObject(), "authenticatesession", sessionID, requiredAuthority, requireCRMUser), PbOpResult)
    End Function
    Public Function GetOpenBasket(contNo As String, opCo As String, basketType As String, useShared As Boolean, sessionID As String) As String
        Return CStr(Utilities.InvokeMethod(GetInternalObject(), "getopenbasket", contNo, opCo, basketType, useShared, sessionID))
    End Function
    Public Function GetSessionData(column As String) As String
        Return CStr(Utilities.InvokeMethod(GetInternalObject(), "getsessiondata", column))
    End Function
    Public Function GetUnidentifiedBasketContact(opCo As String) As String
        Return CStr(Utilities.InvokeMethod(GetInternalObject(), "getunidentifiedbasketcontact", opCo))
    End Function
    Public Function Login(emailAddress As String, password As String, timeout As Integer, opCo As String, sessionID As String) As PbOpResult
        Return CType(Utilities.InvokeMethod(GetInternalObject(), "login", emailAddress, password, timeout, opCo, sessionID), PbOpResult)
    End Function
    Public Function Logout(sessionID As String) As Integer
        Return CInt(Utilities.InvokeMethod(GetInternalObject(), "logout", sessionID))
    End Function
    Public Function GetSessionXML(sessionID As String) As String
        Return CStr(Utilities.InvokeMethod(GetInternalObject(), "getsessionxml", sessionID))
    End Function
    Public Function SetSessionXml(sessionID As String, sessionXML As String) As Integer
        Return CInt(Utilities.InvokeMethod(GetInternalObject(), "setsessionxml", sessionID, sessionXML))
    End Function
    Public Function AlterPassword(contNo As Integer, password As String) As Integer
        Return CInt(Utilities.InvokeMethod(GetInternalObject(), "alterpassword", contNo, password))
    End Function
    ''' <summary>
    ''' This overload adds a token argument. Both Login overloads call the same "login" name and
    ''' differ only in how many arguments they pass.
    ''' </summary>
    Public Function Login(emailAddress As String, password As String, timeout As Integer, opCo As String, sessionID As String, token As String) As PbOpResult
        Return CType(Utilities.InvokeMethod(GetInternalObject(), "login", emailAddress, password, timeout, opCo, sessionID, token), PbOpResult)
    End Function
    Public Function SetImpersonate(sessionID As String, targetContact As Integer) As Integer
        Return CInt(Utilities.InvokeMethod(GetInternalObject(), "setimpersonate", sessionID, targetContact))
    End Function
    Public Function VerifyPassword(contNo As Integer, password As String) As Integer
        Return CInt(Utilities.InvokeMethod(GetInternalObject(), "verifypassword", contNo, password))
    End Function
#End Region

End Class
End Namespace
