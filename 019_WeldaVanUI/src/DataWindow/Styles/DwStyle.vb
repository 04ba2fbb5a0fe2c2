' Abstract base for data window styles; each subclass implements ApplyStyles, taking a data
' window, its name and a context, and returning a DataStore.
Imports WeldaVan.DataWindow

Namespace DataWindow.Styles
    Public MustInherit Class DwStyle
        Inherits BaseObject

        Protected Const LOG_SECTION As String = "dwstyle"


        Public Sub New()
            MyBase.New(App.SharedInstance)
        End Sub

        ''' <summary>
        ''' Returns Nothing, so a style creates no internal object.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        Public MustOverride Function ApplyStyles(ByVal dw As IDataWindow, ByVal dwName As String, ByVal context As String) As WeldaVan.DataWindow.DataStore

    End Class
End Namespace
