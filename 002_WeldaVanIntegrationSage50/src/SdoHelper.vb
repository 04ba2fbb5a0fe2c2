' Connects to a Sage 50 company through a late-bound COM SDO engine, picking the engine version
' from the ODBC driver registered for a named connection, and exposes that session's workspace to
' callers. Initialise must run, either directly or through the two-argument constructor, before
' Workspace, GetSageSystemSetting or GetCurrencyCode are used, because they all read the workspace
' it sets. Those lookups create short-lived COM data objects and release them in Finally blocks.
' The engine and workspace are held until Close or Dispose releases them. Currency codes are read
' once and then served from a cached list.
Imports WeldaVan.Integration
Imports System.IO
Imports WeldaVan.Core
Imports WeldaVan.UI.ErrorHandler
Imports Microsoft.Win32
Imports System.Text.RegularExpressions

''' <summary>
''' Provides an abstraction layer around the SDO engine.
''' </summary>
Public Class SdoHelper
    Implements IDisposable

    ''' <summary>
    ''' Created in Initialise and released in Close; declared as Object so every call on it is
    ''' resolved at run time.
    ''' </summary>
    Private io_sdoEngine As Object
    ''' <summary>
    ''' Added to the engine and connected in Initialise; after Close it is Nothing, so Workspace
    ''' returns Nothing until Initialise runs again.
    ''' </summary>
    Private io_workSpace As Object
    Private Const LOG_SECTION = "sageintegration.sdohelper"
    Property AppObject As App
    ''' <summary>
    ''' Currency codes in record order, filled on the first GetCurrencyCode call and only ever added
    ''' to, never cleared.
    ''' </summary>
    Private lo_list As New List(Of String)

    ''' <summary>
    ''' Leaves the engine unset, so Initialise must be called before any lookup that reads
    ''' Workspace.
    ''' </summary>
    Public Sub New(app As App)
        AppObject = app
    End Sub

    Public Sub New(as_connectionName As String, app As App)
        AppObject = app
        Initialise(as_connectionName)
    End Sub

    Public Shared Function HandleSdoError(ByVal ao_sdoEngine As Object) As String
        Select Case ao_sdoEngine.LastError.Code
            Case 2

        End Select

        Return ""
    End Function

    ReadOnly Property Workspace As Object
        Get
            Return io_workSpace
        End Get
    End Property

    ''' <summary>
    ''' Returns 1 on a successful connection and -1 when the DSN has no registered driver; a failed
    ''' Connect, or any other error, is logged and rethrown.
    ''' </summary>
    Public Function Initialise(as_connectionName As String) As Long
        Try
            AppObject.GetLogger.WriteLine("Initialise: " & as_connectionName,
                                             LOG_SECTION)

            ' The first 15 characters of the stored parameter string are dropped, and the rest is
            ' read as semicolon-separated name=value pairs.
            Dim ls_defaultDatabase As String =
                AppObject.GetPsSystem.GetConnectionParameters(as_connectionName).
                Substring(15)

            ' Password values are masked before logging, so "Pwd=secret;" is written as
            ' "Pwd=***;".
            AppObject.GetLogger.WriteLine("Connection Parameters: " &
                                                        Regex.Replace(ls_defaultDatabase, "(?i)(pwd[^=;]*=)[^;]*", "$1***"), LOG_SECTION)

            Dim la_params As String() = Split(ls_defaultDatabase, ";")
            Dim la_param As String()

            Dim ls_odbcDSN As String = ""
            Dim ls_odbcPath As String = ""
            Dim ls_odbcUserID As String = ""
            Dim ls_odbcPassword As String = ""

            For Each ls_param In la_params

                la_param = Split(ls_param, "=")

                ' Entries without an "=" are skipped; a value that itself contains "=" keeps only
                ' the text before its second "=".
                If la_param.Count < 2 Then Continue For

                ' Strip off the beginning to just get attribute name
                Select Case la_param(0).Substring(0, 3).ToLower
                    ' Only the first three letters of the name are compared, case-insensitively,
                    ' so "Database" matches "dat"; a name shorter than three characters throws and
                    ' is rethrown by the Catch below.
                    Case "dsn"
                        ls_odbcDSN = la_param(1)

                    Case "dat"
                        ls_odbcPath = la_param(1)

                    Case "uid"
                        ls_odbcUserID = la_param(1)

                    Case "pwd"
                        ls_odbcPassword = la_param(1)

                End Select
            Next

            ' Obtain the version of our SDO we will use
            Dim ls_odbcDriver As String =
                    Registry.GetValue(
                       "HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" &
                       ls_odbcDSN, "Driver", "Unknown")

            AppObject.GetLogger().WriteLine("ODBC Engine: " & ls_odbcDriver, LOG_SECTION)
            Dim la_driverPath As String() = Split(ls_odbcDriver, "\")

            ' Get version from odbc driver path
            If ls_odbcDriver = "Unknown" Or ls_odbcDriver.Count < 1 Then
                Return -1
            End If
            ' The version is the two characters after the first character of the driver's file
            ' name; for example, a driver file "A12B.DLL" gives "12" and the ProgID
            ' "sdoengine.12".
            Dim ls_version As String = la_driverPath.Last.Substring(1, 2)
            AppObject.GetLogger().WriteLine("Sage Version: " & ls_version, LOG_SECTION)

            io_sdoEngine = CreateObject("sdoengine." & ls_version)
            AppObject.GetLogger.WriteLine("SDO Object Created", LOG_SECTION)

            ' The registration result is only logged; a False result does not stop the connection
            ' attempt.
            Dim lb_registered As Boolean = io_sdoEngine.Register(
                    "SDO_SERIAL_NUMBER", "SDO_ACTIVATION_KEY", "WeldaVan CRM", "WeldaVan Ltd", 17)

            AppObject.GetLogger.WriteLine("Register Successful?: " & lb_registered,
                                          LOG_SECTION)

            io_workSpace = io_sdoEngine.Workspaces.Add("PSCRM")
            AppObject.GetLogger.WriteLine("Got workspace", LOG_SECTION)


            ' This stops the Sage dialogs popping up
            io_workSpace.ui = False
            AppObject.GetLogger.WriteLine("UI turned off", LOG_SECTION)

            AppObject.GetLogger.WriteLine("Sage Data Path:" & ls_odbcPath, LOG_SECTION)
            ' Any pair missing from the connection parameters is passed as an empty string.
            Dim lb_connected As Boolean = io_workSpace.Connect(ls_odbcPath, ls_odbcUserID, ls_odbcPassword,
                                                               "PSCRM")

            If lb_connected Then
                AppObject.GetLogger.WriteLine("Successfully Connected", LOG_SECTION)
                Return 1
            Else
                AppObject.GetLogger.WriteLine("Failed to connect", LOG_SECTION)
                Throw New InvalidOperationException(
                    "An error occurred initialising the Sage 50 connection.")
            End If

        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ExceptionManager.ProcessException(ex).ToString,
                                             LOG_SECTION)
            ' A bare Throw keeps the original exception and stack trace after logging.
            Throw
        End Try
    End Function

    ''' <remarks>The work space is closed and the session handle is removed. If you 
    ''' disconnect from the work space without closing it, you will lose any unsaved data.
    ''' </remarks>
    Public Sub Close()
        ' Disconnect runs first; the Finally still releases the workspace even when Disconnect
        ' throws, and the engine is released only after that.
        Try

            If Not io_workSpace Is Nothing Then
                io_workSpace.Disconnect()
            End If

        Finally
            If Not io_workSpace Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(io_workSpace) Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(io_workSpace)
            End If
            io_workSpace = Nothing
        End Try

        If Not io_sdoEngine Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(io_sdoEngine) Then
            Runtime.InteropServices.Marshal.FinalReleaseComObject(io_sdoEngine)
            io_sdoEngine = Nothing
        End If
    End Sub

    Public Function GetSageSystemSetting(ByVal field As String) As String
        Dim o_systemData As Object = Nothing

        Try
            ' Return the system setting
            o_systemData = Workspace.CreateObject("SetupData")

            ' The value is converted to String through late binding, and the field name must exist
            ' in the SetupData fields.
            Return o_systemData.Fields.Item(field).Value
        Finally
            '' ALWAYS release COM object
            If Runtime.InteropServices.Marshal.IsComObject(o_systemData) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(o_systemData)
            o_systemData = Nothing
        End Try
    End Function

    Public Function GetCurrencyCode(index As Integer) As String

        ' Return the currency code at index
        Dim o_currencyData As Object = Nothing
        Try
            ' Only the first call queries Sage; later calls read the cache, so currencies changed
            ' in Sage afterwards are not seen by this instance.
            If lo_list.Count = 0 Then
                o_currencyData = Workspace.CreateObject("CurrencyData")

                ' Currency IDs in Sage are strings, not numeric numbers.
                o_currencyData.MoveFirst()

                Do
                    lo_list.Add(o_currencyData.Fields.Item("CODE").Value)
                Loop Until Not o_currencyData.MoveNext()
            End If

            ' The index is zero-based in record order; an index past the end makes List.Item throw
            ' ArgumentOutOfRangeException.
            Return lo_list.Item(index)

        Finally
            ' When the codes come from the cache, o_currencyData stays Nothing and nothing is
            ' released.
            If Not o_currencyData Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o_currencyData) Then
                Runtime.InteropServices.Marshal.FinalReleaseComObject(o_currencyData)
                o_currencyData = Nothing
            End If
        End Try

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Close runs whether or not disposing is True, and the flag limits it to the first call.
        If Not Me.disposedValue Then
            If disposing Then
            End If


            Me.Close()
        End If

        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
