''' <summary>
''' The transaction object of an Exchequer connection: Exchequer is reached through its toolkit, so the transaction
''' carries no database connection of its own.
''' </summary>
Public Class ExchequerTransaction
    Inherits WeldaVan.Database.Transaction

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

End Class
