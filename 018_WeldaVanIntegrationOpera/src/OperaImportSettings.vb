''' <summary>
''' Declares no members and holds no settings of its own.
''' </summary>
Public Class OperaImportSettings

End Class
