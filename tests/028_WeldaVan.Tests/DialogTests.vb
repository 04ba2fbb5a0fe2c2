Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.DataWindow

''' <summary>
''' The dialogs the shell offers the frame program (DialogFactory), as the user answers them.
''' </summary>
Public Class DialogTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    ''' <summary>
    ''' When the dialog of type T opens (inside the call that shows it), runs the user's part on it.
    ''' </summary>
    Private Shared Function Answer(Of T As Form)(userPart As Action(Of T)) As Timer
        Dim driver As New Timer() With {.Interval = 200}
        AddHandler driver.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                    If dialog Is Nothing Then Return
                                    driver.Stop()
                                    userPart(dialog)
                                End Sub
        driver.Start()
        Return driver
    End Function

    <Fact>
    Public Sub DocTypeSelect_ReturnsTheDocumentTypeTheUserPicks()
        _manager.ExecuteNonQuery("insert into dba.doctype (doctypecd, typedesc, email) values ('S028MAIL', 'Shell letter', 1) on conflict do nothing")
        Dim select1 = New WeldaVan.CrmCore.Dialog.DialogFactory().GetDocTypeSelect()
        Using Answer(Of DocumentTypeSelection)(Sub(dialog)
                                                   Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvDocType")
                                                   Dim row = Enumerable.Range(1, viewer.RowCount).First(Function(r) viewer.GetItem(r, "doctypecd") = "S028MAIL")
                                                   viewer.DataWindowControl.SetRow(row)
                                                   TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                               End Sub)
            Assert.Equal("S028MAIL", select1.ShowDocTypeSelect())
        End Using
        Assert.Equal("Shell letter", select1.GetTypeDesc())
        Assert.Equal("1", select1.GetIsEmail())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.doctype where doctypecd like 'S028%'")
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
