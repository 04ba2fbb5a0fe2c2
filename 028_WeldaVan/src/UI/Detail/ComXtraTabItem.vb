' Exposes one detail tab to COM as read-only properties that pass straight through to the wrapped
' BaseDetailXtraTabItem. SetInteralXtraTabItem must be called before any property is read, because
' every getter reads _item.
Imports WeldaVan.UI.CRM.Detail

Namespace UI.Detail

  ''' <summary>
  ''' COM view of one extra tab of a detail screen (ComDetail.GetTabItems).
  ''' </summary>
  <ComClass(ComXtraTabItem.ClassId, ComXtraTabItem.InterfaceId, ComXtraTabItem.EventsId)>
  Public Class ComXtraTabItem
    ''' <summary>
    ''' These three GUIDs give ComClass the fixed COM identities of the class, its interface and its
    ''' event interface.
    ''' </summary>
    Public Const ClassId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e21"
    Public Const InterfaceId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e22"
    Public Const EventsId As String = "5b0c2d38-4f0e-4a55-9a2e-6d1c3a1f7e23"

    Private _item As BaseDetailXtraTabItem

    ''' <summary>
    ''' Hidden from COM, so only .NET code can attach the item.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Sub SetInteralXtraTabItem(item As BaseDetailXtraTabItem)
      _item = item
    End Sub

    Public ReadOnly Property TabName As String
      Get
        Return _item.TabName
      End Get
    End Property
    Public ReadOnly Property TabPosition As Integer
      Get
        Return _item.TabPosition
      End Get
    End Property
    Public ReadOnly Property ReportName As String
      Get
        Return _item.ReportName
      End Get
    End Property
    Public ReadOnly Property CreateObjectType As String
      Get
        Return _item.CreateObjectType
      End Get
    End Property
    Public ReadOnly Property TabType As String
      Get
        Return _item.TabType
      End Get
    End Property
  End Class

End Namespace
