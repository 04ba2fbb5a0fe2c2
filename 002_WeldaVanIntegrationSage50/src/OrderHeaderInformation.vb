''' <summary>
''' Holds order-level values for one order; the constructor creates an empty DeliveryInformation, so
''' DeliveryInfo is never Nothing on a new instance, while the string properties start as Nothing.
''' </summary>
Public Class OrderHeaderInformation
    Public Property CustomerOrderNumber As String
    Public Property DeliveryInfo As DeliveryInformation
    Public Property Notes1 As String
    Public Property Notes2 As String
    Public Property Notes3 As String
    Public Property TakenBy As String
    Public Property DespatchDate As String
    Public Property Department As Integer
    Public Property DeliveryChargeLinesAlreadyProcessed As Boolean

    Public Sub New()
        DeliveryInfo = New DeliveryInformation
    End Sub
End Class
