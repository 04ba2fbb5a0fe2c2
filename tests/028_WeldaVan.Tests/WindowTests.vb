' Reaches CRM's non-public nested Window type through reflection. Sheet wraps a new form's handle
' in a Window and sets its PBClassName. SelectAndPressF5 stores that window in CRM's private
' static _selectedWindow, then invokes its Refresh. Every form and window made is kept in _made
' and disposed in Dispose. The static selection is reset first, so no later test finds a disposed
' window selected.
Imports System.Reflection

''' <summary>
''' The frame program's sheets as the shell holds them (CRM.Window), and F5 on the selected one.
''' </summary>
Public Class WindowTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    ''' <summary>
    ''' GetNestedType with only NonPublic finds Window only while it is declared non-public. The
    ''' lookup is shared because it is the same for every test.
    ''' </summary>
    Private Shared ReadOnly WindowType As Type = GetType(WeldaVan.CrmCore.Application.CRM).GetNestedType("Window", BindingFlags.NonPublic)
    Private ReadOnly _made As New List(Of IDisposable)

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    ''' <summary>A sheet the shell has learnt of, with the class name the frame program gave it (Nothing: none yet).</summary>
    Private Function Sheet(className As String) As Object
        Dim form As New Form()
        Dim window = Activator.CreateInstance(WindowType, form.Handle)
        WindowType.GetProperty("PBClassName").SetValue(window, className)
        _made.Add(form)
        ' The form and its window are both queued for disposal, so each sheet's handle is released
        ' in Dispose.
        _made.Add(CType(window, IDisposable))
        Return window
    End Function

    Private Shared Sub SelectAndPressF5(window As Object)
        ' The field is set before Refresh is invoked, so the window being refreshed is also the
        ' selected one.
        GetType(WeldaVan.CrmCore.Application.CRM).GetField("_selectedWindow", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, window)
        WindowType.GetMethod("Refresh").Invoke(window, Nothing)
    End Sub

    <Fact>
    Public Sub F5_OnASheetWithNoClassNameYet_DoesNothing_ASheetSaysWhetherItIsASearchForItself()
        ' A sheet whose class name is Nothing is selected and refreshed first. That step passes as
        ' long as the call throws nothing.
        SelectAndPressF5(Sheet(Nothing))
        Dim list = Sheet("w_sheet_list_contact")
        SelectAndPressF5(Sheet("w_sheet_dotnetsearch"))
        Assert.False(CBool(WindowType.GetProperty("IsDotNetSearch").GetValue(list)))
    End Sub

    <Fact>
    Public Sub F5_OnADetailBeforeAnyRibbonClick_HandsTheDetailTheRefresh()
        Dim detail = Sheet("w_sheet_detail_contact")
        Dim contact As New WeldaVan.UI.CRM.Detail.ContactDetail()
        _made.Add(contact)
        ' SetDetail is a non-public instance method, hence the binding flags. It attaches the
        ' ContactDetail before F5, so Refresh runs with a detail present.
        WindowType.GetMethod("SetDetail", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(detail, {contact})
        SelectAndPressF5(detail)
        TestApp.AssertNoErrorDialogs()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GetType(WeldaVan.CrmCore.Application.CRM).GetField("_selectedWindow", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        For Each made In _made
            made.Dispose()
        Next
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
