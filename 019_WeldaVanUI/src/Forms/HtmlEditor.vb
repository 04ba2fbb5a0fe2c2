' Shows a Telerik rich text editor in a dialog and moves its content in and out as HTML through
' the Html property. The constructor first turns on spell checking with a dictionary loaded from
' the en_GB resource. It then prunes the ribbon using a nested table of tab, group and item names,
' and escapes ampersands in every remaining caption. OK and Cancel only set DialogResult, so the
' caller reads Html after the dialog closes.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports Telerik.WinControls.RichTextEditor
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.RichTextEditor.Commands.DialogCommands
Imports Telerik.WinControls.UI.RichTextEditor.Dialogs
Imports Telerik.WinForms.Documents.FormatProviders.Html
Imports Telerik.WinForms.Documents.Proofing
Imports System.Collections.Generic

Namespace Forms
Public Class HtmlEditor

    ''' <summary>
    ''' One provider serves both directions of the Html property; the getter's export settings stay
    ''' on it afterwards.
    ''' </summary>
    Private provider As New HtmlFormatProvider
    Public Property Html() As String
        Get
            ' The settings are applied on every read so the export is always a fragment with
            ' class-based styles and no style metadata, rather than a full HTML page.
            provider.ExportSettings.DocumentExportLevel = DocumentExportLevel.Fragment
            provider.ExportSettings.ExportStyleMetadata = False
            provider.ExportSettings.StylesExportMode = StylesExportMode.Classes

            Return Me.provider.[Export](RadRichTextEditor1.Document)
        End Get
        Set(ByVal value As String)
            ' Assigning replaces the whole document, so any previous content and undo state go
            ' with it.
            Me.RadRichTextEditor1.Document = Me.provider.[Import](value)
        End Set
    End Property

    Public Overrides ReadOnly Property Ribbon() As RadRibbonBar
        Get
            Return Me.rbEditor
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Dim spellChecker As DocumentSpellChecker = TryCast(RadRichTextEditor1.SpellChecker, DocumentSpellChecker)
        RadRichTextEditor1.SpellChecker.SpellCheckingCulture = CultureInfo.CurrentCulture
        pnlBottom.BackColor = Config.ActiveTheme.BackgroundColour

        ' Setup the spell checker dictionaries.
        Dim enDictionary As New RadDictionary()
        Using stream As New MemoryStream(My.Resources.en_GB)
            enDictionary.Load(stream)
        End Using
        ' The dictionary is registered under the same culture set on the line above, so it is used
        ' whatever the current culture is.
        spellChecker.AddDictionary(enDictionary, CultureInfo.CurrentCulture)
        ' Restrict Ribbon bar tabs that are available.
        Dim allowedTabs As Dictionary(Of String, Dictionary(Of String, List(Of String))) = New Dictionary(Of String, Dictionary(Of String, List(Of String)))
        allowedTabs.Add("Page Layout", Nothing)
        allowedTabs.Add("Insert", New Dictionary(Of String, List(Of String))() From {
            {"Pages", Nothing},
            {"Comments", Nothing},
            {"Links", New List(Of String)() From {
                "Cross-Reference"
            }},
            {"Text", New List(Of String)() From {
                     "Page Number",
                     "Code"
                 }},
            {"Header & Footer", Nothing}
        })
        allowedTabs.Add("References", Nothing)
        allowedTabs.Add("Mailings", Nothing)
        allowedTabs.Add("Review", Nothing)
        allowedTabs.Add("View", Nothing)

        Try
            ' Each loop walks backwards so that Remove does not shift the entries not yet visited.
            For i As Integer = Ribbon.CommandTabs.Count - 1 To 0 Step -1
                Dim tab As RibbonTab = DirectCast(Ribbon.CommandTabs(i), RibbonTab)
                ' Tab captions are matched exactly as they stand and are never escaped.
                Dim hasTabKey As Boolean = allowedTabs.ContainsKey(tab.Text)
                If hasTabKey Then
                    If allowedTabs(tab.Text) Is Nothing Then
                        Ribbon.CommandTabs.Remove(tab)
                        Continue For
                    End If
                End If

                ' Texts are escaped only after being matched. For example, "Header &amp; Footer"
                ' becomes "Header & Footer" and then "Header && Footer".
                For j As Integer = tab.Items.Count - 1 To 0 Step -1
                    Dim group As RadRibbonBarGroup = DirectCast(tab.Items(j), RadRibbonBarGroup)
                    Dim hasThisGroupKey As Boolean = False
                    ' For example, in "Insert", the "Pages" group maps to Nothing and is removed.
                    ' "Links" maps to a list, so only "Cross-Reference" is removed and its other
                    ' items are kept.
                    Dim groupKey As String = group.Text.Replace("&amp;", "&")
                    If hasTabKey Then
                        hasThisGroupKey = allowedTabs(tab.Text).ContainsKey(groupKey)
                        If hasThisGroupKey Then
                            If allowedTabs(tab.Text)(groupKey) Is Nothing Then
                                tab.Items.Remove(group)
                                Continue For
                            End If
                        End If
                    End If

                    For k As Integer = group.Items.Count - 1 To 0 Step -1
                        Dim item As RadItem = group.Items(k)
                        If hasTabKey Then
                            If hasThisGroupKey Then
                                ' Items are matched on their raw text before escaping, such as
                                ' "Page Number" and "Code" in the Insert tab's Text group.
                                If allowedTabs(tab.Text)(groupKey).Contains(item.Text) Then
                                    group.Items.Remove(item)
                                    Continue For
                                End If
                            End If
                        End If

                        ' double ampersand to show the ampersand character instead of an underline
                        item.Text = item.Text.Replace("&amp;", "&").Replace("&", "&&")
                    Next
                    ' double ampersand to show the ampersand character instead of an underline
                    group.Text = group.Text.Replace("&amp;", "&").Replace("&", "&&")
                Next
            Next
        Catch ex As Exception
            ' Any failure stops the pruning partway, but the form is still constructed with the
            ' ribbon as far as it got.
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#Region "Private Methods"
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult on a modally shown form closes it and returns this value from
        ' ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
#End Region

End Class
End Namespace
