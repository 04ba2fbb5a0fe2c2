' Reads and writes the background mode and colour of a data window column through the owning
' child's Describe and Modify calls.
Namespace DataWindow

Public Class DWColumnBackground

    Private mChild As BaseDataWindowChild

    Public Sub New(ByVal child As BaseDataWindowChild)
        mChild = child
    End Sub

    Public ReadOnly Property Color() As System.Drawing.Color
        Get
            Dim colour As String = mChild.Describeable.Describe(mChild.Name & ".Background.Color")
            ' A reply that contains a tab keeps only the part before the first tab; for example,
            ' "255\texpr" becomes "255" before the OLE conversion.
            If Trim(colour).Contains(vbTab) Then
                colour = Split(colour, vbTab)(0)
            End If
            Return System.Drawing.ColorTranslator.FromOle(CInt(colour))
        End Get
    End Property

    Public Property Transparent() As Boolean
        Get
            If mChild.Describeable.Describe(mChild.Name & ".Background.Mode") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            ' Nothing is sent while the child is hidden.
            If mChild.Visible Then
                If value Then
                    mChild.Describeable.Modify(mChild.Name & ".Background.Mode=1")
                Else
                    mChild.Describeable.Modify(mChild.Name & ".Background.Mode=0")
                End If
            End If
        End Set
    End Property

    Public Sub SetColor(ByVal ao_color As System.Drawing.Color)
        SetColor(BaseDataWindowChild.GetRGB(ao_color))
    End Sub

    Public Sub SetColor(ByVal color As Integer)
        ' Transparency is cleared first, so a new colour is applied to an opaque background.
        Transparent = False
        mChild.Describeable.Modify(mChild.Name & ".Background.Color='" & color & "'")
    End Sub

End Class

End Namespace
