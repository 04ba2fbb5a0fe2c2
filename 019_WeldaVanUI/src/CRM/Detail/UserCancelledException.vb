Namespace CRM.Detail
    ''' <summary>Raised when the user cancels a choice a detail cannot be saved or created without.</summary>
    Public Class UserCancelledException
        Inherits Exception

        Public Sub New()
            MyBase.New("The user cancelled the operation.")
        End Sub
    End Class
End Namespace
