' Fills the named parameters of the AA_STK_PRICES_EDIT_S procedure from a product item, choosing
' its sales or purchase analysis by Type.
Imports WeldaVan.Database
Imports WeldaVan.Integration.Models

Namespace Common.Helper
Public Class ProductItemAnalysisHelper
    Inherits AbstractHelper(Of ProductItem)
    Private _ProcedureName As String = "AA_STK_PRICES_EDIT_S"
    Protected Overrides ReadOnly Property ProcedureName As String
        Get
            Return _ProcedureName
        End Get
    End Property
    Public Property Type As AnalysisType

    Public Sub New(app As App, opco As String, type As AnalysisType)
        MyBase.New(app, opco)
        Me.Type = type
    End Sub

    Protected Overrides Sub Map(item As ProductItem, connection As ConnectionManager)
        ' Indexer assignment adds a key or overwrites it, so repeated Process calls reuse the same
        ' keys without the duplicate-key error that AddNamedField would raise.
        NamedFields.Item("@PS_User_Id") = UserId(connection)
        NamedFields.Item("@PS_Stock_Code") = item.ProductItemId
        ' Purchase maps to "B" and Sales to "S", matching the AnalysisType descriptions.
        NamedFields.Item("@PS_Type") = If(Type = AnalysisType.Purchase, "B", "S")
        NamedFields.Item("@PS_Analysis") = If(Type = AnalysisType.Purchase, item.PurchaseAnalysis, item.SalesAnalysis)
        NamedFields.Item("@PS_Price_Line") = 1
    End Sub

    Protected Overrides Function SetUpsert(creating As Boolean) As Boolean
        ' Process ignores this result.
        Return creating
    End Function

    Protected Overrides Function GetOperatingCompany(item As ProductItem) As String
        Return item.OperatingCompanyCode
    End Function

    Protected Overrides Sub GenerateBlank()
        ' no-op
    End Sub
End Class
End Namespace
