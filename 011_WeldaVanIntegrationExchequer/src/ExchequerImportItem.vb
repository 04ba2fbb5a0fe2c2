Imports System.Environment
Imports WeldaVan.Database
Imports WeldaVan.Import

''' <summary>
''' Base of the Exchequer import items. The source is read through the Exchequer toolkit, not a database connection:
''' LoadSource opens the toolkit on the operating company's Exchequer data directory (the parameters of the
''' connection its module is mapped to), fills the source report in LoadSourceFromExchequer and closes the toolkit.
''' </summary>
Public MustInherit Class ExchequerImportItem
    Inherits ImportItem

    Private io_exchToolkit As Enterprise04.Toolkit

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Protected Const LOG_SECTION As String = "exchequerimportitem"

    ''' <summary>Posts a message of this item (the converters and helpers report through their item).</summary>
    Public Shadows Sub OnMessage(ByVal ls_message As String)
        MyBase.OnMessage(ls_message)
    End Sub

    ''' <summary>The module whose connection names the Exchequer data directory.</summary>
    Protected MustOverride Function GetConnectionModule() As ConnectionModule

    ''' <summary>Fills the source report from the open toolkit; a negative result fails the load.</summary>
    Protected MustOverride Function LoadSourceFromExchequer() As Long

    Public ReadOnly Property ExchequerToolkit() As Enterprise04.Toolkit
        Get
            Return io_exchToolkit
        End Get
    End Property

    Public Overrides Function GetSourceConnection(ByVal ab_initialise As Boolean) As ConnectionManager
        Return Nothing
    End Function

    Public Overrides Function LoadSource() As Long
        OnSourceRetrieved("Loading Source...")
        Try
            If ConnectExchequerTransaction() <> 1 Then
                Throw New ApplicationException("Unable to open the Exchequer toolkit: " & ExchequerIntegrationExtension.GetToolkitOpenErrorText(CInt(il_openResult)) & " " & io_exchToolkit.LastErrorString)
            End If
            Return LoadSourceFromExchequer()
        Catch ex As Exception
            OnError(ex)
            Return -1
        Finally
            CloseToolkit()
        End Try
    End Function

    Private il_openResult As Long

    ''' <summary>Opens the toolkit on this item's data directory; 1 when open.</summary>
    Protected Function ConnectExchequerTransaction() As Long
        If io_exchToolkit IsNot Nothing AndAlso io_exchToolkit.Status = Enterprise04.TToolkitStatus.tkStatusOpen Then Return 1
        Dim ls_connName As String = AppObject.GetPsSystem.GetConnectionName(OperatingCompany, GetConnectionModule())
        Dim ls_path As String = AppObject.GetPsSystem.GetConnectionParameters(ls_connName)
        io_exchToolkit = New Enterprise04.Toolkit
        il_openResult = SetupToolkit(io_exchToolkit, ls_path, AppObject)
        Return il_openResult
    End Function

    Protected Sub CloseToolkit()
        If io_exchToolkit IsNot Nothing Then
            io_exchToolkit.CloseToolkit()
            io_exchToolkit = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Points a closed toolkit at the data directory and opens it. Returns 1 once open, otherwise the
    ''' OpenToolkit result (see ExchequerIntegrationExtension.GetToolkitOpenErrorText).
    ''' </summary>
    Public Shared Function SetupToolkit(ByVal ao_toolkit As Enterprise04.Toolkit, ByVal as_path As String, ByVal ao_app As App) As Long
        Dim ll_rc As Long = 0
        If ao_toolkit.Status = Enterprise04.TToolkitStatus.tkStatusClosed Then
            ao_toolkit.Configuration.DataDirectory = as_path
            ll_rc = ao_toolkit.OpenToolkit()
            ao_app.GetLogger.WriteLine("SetupToolkit: '" & as_path & "' opened with " & ll_rc, "exchequerimportitem")
        End If
        If ao_toolkit.Status = Enterprise04.TToolkitStatus.tkStatusOpen Then ll_rc = 1
        Return ll_rc
    End Function

    ''' <summary>The toolkit's version as a number: major * 100 + minor, e.g. "v6.60" gives 660, "v8.00" gives 800.</summary>
    Public Shared Function GetExchVersion(ByVal ao_toolkit As Enterprise04.IToolkit) As Integer
        Dim lo_match = System.Text.RegularExpressions.Regex.Match(ao_toolkit.Version, "(\d+)\.(\d+)")
        If Not lo_match.Success Then Return 0
        Return CInt(lo_match.Groups(1).Value) * 100 + CInt(lo_match.Groups(2).Value)
    End Function

    Public Shared Function GetLibraryLocation() As String
        Return GetFolderPath(SpecialFolder.CommonProgramFiles) & "\WeldaVan Shared\Automation\Accounts Import\exchequer.pbd"
    End Function

End Class
