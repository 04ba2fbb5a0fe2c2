' Carries the outcome of loading an extension: the extension with Successful set to True, or an
' ErrorObject (built from the exception when one is given) with Successful set to False.
Imports WeldaVan.ErrorHandler

Namespace Extensibility
  Public Class ExtensionLoadedEventArgs

    Public Sub New(extension As BaseExtension)
      Me.Successful = True
      Me.Extension = extension
    End Sub

    Public Sub New(ex As Exception)
      Me.New(New ErrorObject(ex))
    End Sub

    Public Sub New(errorObject As ErrorObject)
      Me.ErrorObject = errorObject
      Me.Successful = False
    End Sub

    Public Property ErrorObject As ErrorObject
    Public Property Successful As Boolean
    Public Property Extension As BaseExtension
  End Class
End Namespace
