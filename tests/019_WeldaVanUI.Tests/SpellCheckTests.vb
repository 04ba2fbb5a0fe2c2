Imports WeldaVan.UI.Proofing

''' <summary>
''' The spell check 007 calls: a text without misspelt words comes back as it is without a dialog;
''' otherwise the dialog offers the suggestions and the user's choice goes into the text.
''' </summary>
Public Class SpellCheckTests
    Implements IDisposable

    Public Sub New()
        TestApp.WatchDialogs()
        ' The dialog reports the end of the check in a message box without a title.
        TestApp.ExpectedDialogs("") = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestApp.ExpectedDialogs.Clear()
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub CheckSpelling_CorrectsAMisspeltWordWithTheSuggestionPicked_AndLeavesACorrectTextAlone()
        Dim correct = "The colour of the sky"
        Assert.Equal(DialogResult.OK, SpellCheck.CheckSpelling(correct))
        Assert.Equal("The colour of the sky", correct)

        Dim suggestions As String() = Nothing
        Dim user As New Timer() With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  Dim done = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "" AndAlso f.GetType().Name.Contains("MessageBox"))
                                  If done IsNot Nothing Then
                                      done.BeginInvoke(New Action(AddressOf done.Close))
                                      Return
                                  End If
                                  Dim dialog = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Spell Check")
                                  If dialog Is Nothing OrElse suggestions IsNot Nothing Then Return
                                  Dim list = dialog.Controls.Find("lstSuggestions", True).OfType(Of ListBox).Single()
                                  suggestions = list.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
                                  list.SelectedItem = "weather"
                                  dialog.BeginInvoke(New Action(AddressOf dialog.Controls.Find("btnChange", True).OfType(Of System.Windows.Forms.Button).Single().PerformClick))
                              End Sub
        user.Start()
        Dim text = "What lovely wether today"
        Dim result = SpellCheck.CheckSpelling(text, False)
        user.Dispose()

        Assert.Contains("weather", suggestions)
        Assert.Equal(DialogResult.OK, result)
        Assert.Equal("What lovely weather today", text)
    End Sub
End Class
