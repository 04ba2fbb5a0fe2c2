' Registers a "dashboard" detail type whose four overrides each throw NotImplementedException, so
' any call to set parent ids, set keys, list dependent sections or build a detail object fails.
Namespace CRM.Detail
Public Class DashboardDetail
    Inherits UI.CRM.Detail.BaseDetail

    Sub New()
        MyBase.New("dashboard")
    End Sub

    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        Throw New NotImplementedException
    End Sub

    Protected Overrides Sub SetPrimaryKeys()
        Throw New NotImplementedException
    End Sub

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Throw New NotImplementedException
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Throw New NotImplementedException
    End Function
End Class
End Namespace
