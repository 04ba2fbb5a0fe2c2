Imports System.Reflection
Imports WeldaVan.STS
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.DataWindow

' The tests show forms and dialogs and share the add-in's App: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CRM side of the tests: the add-in's App behind its login, the database, the add-in's settings, and a CRM frame
''' that takes the window actions the add-in sends.
''' </summary>
Public Module Crm
    Public Const SettingsApp As String = "PSCRMSaveToCRM"

    ''' <summary>
    ''' Starts behind the add-in's login: the App is logged in to profile 1 with the test add-in's registered ids (the
    ''' add-in's own ids are placeholders, which the register check refuses), and the add-in keeps the login it got, as
    ''' after its first sign-in.
    ''' </summary>
    Public Function LogIn() As WeldaVan.App
        ProfileService.EnsureStarted()
        Dim app As WeldaVan.App = WeldaVan.App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        app.SetDeveloperID(ApiLogin.DeveloperId())
        app.SetApplicationID(ApiLogin.AppId())
        Dim rc = app.Initialise()
        If rc < 0 Then Throw New InvalidOperationException("Initialise returned " & rc & ": " & If(app.GetLastException()?.ToString(), ""))
        AddInField("_initInfo").SetValue(Nothing, New ClientInfo With {.Database = New ClientDatabaseInfo With {.DataProfile = 1, .UserId = "dba", .Password = "sql"}})
        Return app
    End Function

    Public Function AddInField(name As String) As FieldInfo
        Return GetType(ThisAddIn).Assembly.GetType("SaveToCRM.HelperFunctions").GetField(name, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
    End Function

    Public Sub Execute(sql As String, ParamArray args As Object())
        WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sql, args)
    End Sub

    Public Function Scalar(sql As String, ParamArray args As Object()) As Object
        Return WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sql, args)
    End Function

    ''' <summary>Starts from the add-in's default settings.</summary>
    Public Sub ResetSettings()
        Try
            DeleteSetting(SettingsApp)
        Catch ex As ArgumentException
        End Try
    End Sub

    ''' <summary>Selects the result row whose column holds the value; True once the search control has it as its current row.</summary>
    Public Function PickRow(search As SearchControl, column As String, value As String) As Boolean
        If search.GetRowCount() = 0 Then Return False
        Dim viewer = Descendants(search).OfType(Of ReportViewer).FirstOrDefault(Function(v) v.Visible AndAlso v.RowCount > 0)
        If viewer Is Nothing Then Return False
        Dim row = Enumerable.Range(1, viewer.RowCount).FirstOrDefault(Function(r) viewer.GetItem(r, column) = value)
        If row = 0 Then Return False
        viewer.DataWindowControl.SetRow(row)
        Return search.CurrentRow() = row
    End Function

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Public Function Descendants(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function
End Module

''' <summary>Plays the CRM's frame for window actions: keeps every action sent to it and answers done.</summary>
Public Class CrmFrame
    Implements IDisposable

    Public ReadOnly Actions As New List(Of String)

    Public Sub New()
        WindowAction.RegisterReceiver(New Control(), Function(action)
                                                        Actions.Add(action.GetAction().ToLower() & " " & action.GetParameterValue("objecttype") & " " & action.GetParameterValue("objectid"))
                                                        Return WindowAction.RESULT_OK
                                                    End Function)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WindowAction.UnregisterReceiver()
    End Sub
End Class
