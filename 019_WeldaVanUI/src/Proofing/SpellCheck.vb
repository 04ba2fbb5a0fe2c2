Namespace Proofing
    ''' <summary>
    ''' Checks the spelling of a text: without misspelt words (and unless forced) the text is left as
    ''' it is; otherwise the spell check dialog opens and, when the user finishes with OK, the text
    ''' becomes the corrected one.
    ''' </summary>
    Public NotInheritable Class SpellCheck
        Private Sub New()
        End Sub

        Public Shared Function CheckSpelling(ByRef text As String) As DialogResult
            Return CheckSpelling(text, False, Nothing)
        End Function

        Public Shared Function CheckSpelling(ByRef text As String, forceOpen As Boolean) As DialogResult
            Return CheckSpelling(text, forceOpen, Nothing)
        End Function

        Public Shared Function CheckSpelling(ByRef text As String, forceOpen As Boolean, owner As IWin32Window) As DialogResult
            Using dialog As New SpellCheckDialog()
                dialog.SpellCheckText = If(text, "")
                If Not forceOpen AndAlso Not dialog.HasErrors Then Return DialogResult.OK
                Dim result = dialog.ShowDialog(owner)
                If result = DialogResult.OK Then text = dialog.SpellCheckText
                Return result
            End Using
        End Function
    End Class
End Namespace
