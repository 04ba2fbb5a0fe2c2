''' <summary>
''' Adds nothing to UpdateObject. Load stays MustOverride, so each subclass must still implement it.
''' </summary>
Public MustInherit Class XtraObject
    'Might look unused, but 'XtraObject' is used as a name for datawindows that are
    'not associated with any generated objects.
    'These include Web Methods, Reports, and combined datawindows.
    Inherits UpdateObject
    
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

End Class
