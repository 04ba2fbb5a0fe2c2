Namespace UI.Utilities

  ''' <summary>
  ''' Screen customisations of ribbon tabs, groups, buttons and menu items, keyed "TAB.", "GROUP.",
  ''' "BUTTON." or "MENU." plus the upper-cased code: a replacement text and a visibility.
  ''' </summary>
  Public Class Customiser

    Public Class CustomiserItem
      Public Property Text As String
      Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' The customisations that apply. The CRM database holds no customisation records, so no item
    ''' is customised and every caller keeps its stored text and visibility.
    ''' </summary>
    Public Shared Function GetCustomiserObjects() As Dictionary(Of String, CustomiserItem)
      Return New Dictionary(Of String, CustomiserItem)(StringComparer.OrdinalIgnoreCase)
    End Function
  End Class

End Namespace
