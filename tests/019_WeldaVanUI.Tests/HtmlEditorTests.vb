Imports System.Text.RegularExpressions
Imports Telerik.WinControls.UI
Imports Telerik.WinForms.Documents.Model
Imports WeldaVan.UI.DataWindow

''' <summary>
''' An HTML column whose tooltip tag names it (HTMLTargetColumn): a click on it opens the HTML editor (001's rich-text
''' editor with its ribbon trimmed to Home and Insert, spell checking with the en-GB dictionary) on the column's HTML;
''' what the user types goes back into the column as an HTML fragment with class styles.
''' </summary>
Public Class HtmlEditorTests
    Implements IDisposable

    Private Const Syntax As String = "release 12;" & vbLf &
        "datawindow(units=0 processing=0 )" & vbLf &
        "detail(height=88 )" & vbLf &
        "table(column=(type=char(4000) name=body dbname=""body"" ) )" & vbLf &
        "column(band=detail id=1 x=""9"" y=""12"" height=""64"" width=""800"" name=body tag=""HTMLTargetColumn=body"" )"

    Private ReadOnly _form As New Form()

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub ClickOnAnHtmlColumn_EditsItsHtmlInTheEditor_AndWritesTheFragmentBack()
        Dim dw As New DataWindowControl() With {.Dock = DockStyle.Fill}
        _form.Controls.Add(dw)
        _form.Show()
        Assert.Equal(1, dw.Create(Syntax))
        Dim row = dw.InsertRow(0)
        dw.SetItem(row, "body", "<p>Dear <b>Ann</b>,</p>")

        Dim seen As String = Nothing
        Dim tabs As String() = Nothing
        Dim spelling As Boolean() = Nothing
        Dim suggestions As ICollection(Of String) = Nothing
        Dim user As New Timer() With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  Dim editor = Application.OpenForms.OfType(Of Forms.HtmlEditor)().FirstOrDefault(Function(f) f.Visible)
                                  If editor Is Nothing OrElse seen IsNot Nothing Then Return
                                  user.Stop()
                                  Dim box = TestApp.Find(Of RadRichTextEditor)(editor, "RadRichTextEditor1")
                                  seen = box.Document.EnumerateChildrenOfType(Of Span)().Aggregate("", Function(text, span) text & span.Text)
                                  tabs = editor.Ribbon.CommandTabs.Cast(Of RibbonTab)().Select(Function(t) t.Text).ToArray()
                                  spelling = {box.SpellChecker.CheckWordIsCorrect("colour"), box.SpellChecker.CheckWordIsCorrect("organised"), box.SpellChecker.CheckWordIsCorrect("recieve")}
                                  suggestions = box.SpellChecker.GetSuggestions("recieve")
                                  ' The user goes to the end of the text and types a line in bold.
                                  box.Document.CaretPosition.MoveToLastPositionInDocument()
                                  box.InsertLineBreak()
                                  box.ToggleBold()
                                  box.Insert("See you soon")
                                  TestApp.Find(Of System.Windows.Forms.Button)(editor, "btnOK").PerformClick()
                              End Sub
        user.Start()
        dw.GetTooltipTagService().Click(row, "body")
        user.Dispose()

        Assert.Equal("Dear Ann,", seen)
        Assert.Equal({"Home", "Insert"}, tabs)
        Assert.Equal({True, True, False}, spelling)
        Assert.Contains("receive", suggestions)
        Dim html As String = dw.GetItem(row, "body")
        Assert.DoesNotContain("<html", html)
        Assert.Contains("Ann", html)
        Dim typed = Regex.Match(html, "<span class=""(\w+)"">See you soon</span>")
        Assert.True(typed.Success, html)
        Assert.Matches("\." & typed.Groups(1).Value & " \{[^}]*font-weight: bold", html)
    End Sub
End Class
