''' <summary>
''' Attribute that stores a Double version number, read back through GetVersion.
''' </summary>
Public Class OperaVersion
    Inherits Attribute

    Private version As Double

    Public Sub New(ByVal version As Double)
        Me.version = version

    End Sub


    Public Function GetVersion() As Double
        Return Me.version
    End Function

End Class
