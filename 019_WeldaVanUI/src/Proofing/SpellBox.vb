Namespace Proofing
    ''' <summary>
    ''' The spell checking text box the spell check dialog reads the misspelt words from: a WPF text
    ''' box (Child) holding the text.
    ''' </summary>
    Friend Class SpellBox
        Public ReadOnly Property Child As New System.Windows.Controls.TextBox

        Public Property Multiline As Boolean
            Get
                Return Child.AcceptsReturn
            End Get
            Set(value As Boolean)
                Child.AcceptsReturn = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Child.Text
            End Get
            Set(value As String)
                Child.Text = value
            End Set
        End Property
    End Class
End Namespace
