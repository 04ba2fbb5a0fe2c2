' Pairs a code with display text for a list entry; ToString shows "Display (Code)" when ShowCode
' is set, else Display alone.
Namespace CrmCore.AddressUtilities
  Public Class ComboBoxItem
    Public Property Code As String
    Public Property Display As String
    Public Property ShowCode As Boolean

    Public Overrides Function ToString() As String
      If ShowCode Then
        Return Display & " (" & Code & ")"
      Else
        Return Display
      End If
    End Function
  End Class
End Namespace
