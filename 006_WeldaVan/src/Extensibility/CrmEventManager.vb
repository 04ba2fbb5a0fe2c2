' Abstract base for event managers: a subclass reports whether it handles an event id, processes
' that event returning an integer, and says whether it is initialised.
Imports WeldaVan.Collections
Imports WeldaVan.Database

Namespace Extensibility
  Public MustInherit Class CrmEventManager
    Inherits BaseObject

    Public Sub New(appObject As App)
      MyBase.New(appObject)
    End Sub

    Public MustOverride _
        Function IsRegisteredEvent(eventid As String) As Boolean

    Public MustOverride _
        Function ProcessEvent(ByVal eventid As String) As Integer

    Public MustOverride ReadOnly Property Initialised As Boolean

    Protected Overrides _
        Function GetNewInternalObject() As Object

      Return Nothing
    End Function
  End Class
End Namespace
