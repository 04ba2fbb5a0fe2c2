' Gives .NET and COM callers system-level lookups: system and XML API options, next primary
' numbers, module connection names, parameters and extension ids, module licensing, operating
' companies and record links. Several lookups branch on the installation scenario. A local CRM
' client reads cached DataStore reports through the cache manager and filters them in memory,
' while other scenarios run SQL through the App object's connection manager. The option, XML API
' option and licensed-module reports are built on first use, kept in fields and released in
' Dispose. Both setters update the database directly and leave those cached reports as they were.
Imports WeldaVan.Configuration
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.ErrorHandling

''' <summary>
''' The ComClass attribute uses the three GUID constants below as the COM class, interface and
''' events identifiers, so changing any of them changes what COM clients bind to.
''' </summary>
<Microsoft.VisualBasic.ComClass(PsSystem.ClassId, PsSystem.InterfaceId, PsSystem.EventsId)> _
Public Class PsSystem
	Inherits BaseObject


#Region "COM GUIDs"
	Public Const ClassId As String = "0e1fe9fb-5fce-41eb-bc97-b47d9a8094ac"
	Public Const InterfaceId As String = "4288fd90-273d-45a5-829a-6792df8ad3e0"
	Public Const EventsId As String = "a2af56ee-7721-49c6-bde8-94e61fe94133"
#End Region

	''' <summary>
	''' Licensed-module list, created and retrieved once by GetModuleListReport and reused by every
	''' IsModuleLicensed call until Dispose.
	''' </summary>
	Private _modulesList As DataStore

	''' <summary> Which sections to load from the server for the connection cache</summary>
	''' <remarks>This is potentially called very often so we need it to be as efficient as possible</remarks>
	Private _connectionCacheSections As String() = New String() {"datavalues\system_moduleconnections", "datavalues\system_dbsystem", "datavalues\system_dbconnections"}
	''' <summary> Which sections to load from the server for the system option cache</summary>
	''' <remarks>This is potentially called very often so we need it to be as efficient as possible</remarks>
	Private _systemOptionsCacheSections As String() = New String() {"datavalues\options", "datavalues\options_homecurrency"}
	''' <summary>
	''' Cached system options report, built lazily by SystemOptionsReport under
	''' _syncLockCacheReport.
	''' </summary>
	Private _systemOptionsReport As DataStore
	''' <summary>
	''' Guards the creation of _systemOptionsReport and is also held during each cached system
	''' option or XML API option search.
	''' </summary>
	Private _syncLockCacheReport As New Object
	''' <summary>
	''' Cached XML API options report, built lazily by XmlApiOptionsReport under its own lock object
	''' below.
	''' </summary>
	Private _systemOptionsXmlApiReport As DataStore
	Private _syncLockCacheXmlApiReport As New Object

	''' <summary>
	''' The parameterless constructor lets COM create the object; it binds to the shared App
	''' instance.
	''' </summary>
	Public Sub New()
		Me.New(App.SharedInstance)
	End Sub
	''' <param name="appObject">The App object that owns this object.</param>
	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject, False)
	End Sub
	''' <summary>
	''' No inner object is created; all work goes through AppObject.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return Nothing
	End Function

    'This form of overload is here to provide backwards compatibility
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Function GetSystemOption(ByVal optionName As String) As String
        ' Passes an empty operating company, so on a local CRM client both cache searches end up
        ' matching rows whose opco_code is blank.
        Return GetSystemOption(optionName, "")
    End Function


    'This form of overload is here to provide backwards compatibility
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Function GetSystemOption(ByVal optionName As String, ByVal opco As String) As String
		' Fills in the App's current user id; if none is set, the three-argument overload throws
		' on the non-local path.
		Return GetSystemOption(optionName, opco, AppObject.GetUserID)
	End Function

	''' <summary>
	''' This method will retrieve a system option for the settings of 
	''' the supplied user id and operating company
	''' </summary>
	''' <param name="optionName">Name of the system option or preference</param>
	''' <param name="opco">Operating company to get the setting for</param>
	''' <param name="userId">User id to get the setting for</param>
	''' <returns></returns>
	''' <remarks>
	''' This method should only be used server side.  It is intended that the client code will use the 
	''' DataStoreLite component to obtain information from the [d_cache_systemoptions] object which will 
	''' provide an already filtered set of rows representing the supplied options and opco.
    ''' </remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Overloads Function GetSystemOption(ByVal optionName As String, ByVal opco As String, ByVal userId As String) As String
        ' On a local CRM client userId is not used; the value comes from the cached options
        ' report, matched only by option name and operating company.
        If InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
            Return CStr(GetCachedSystemOption(optionName, opco))
        Else
            ' The user check applies only to the database path, because the server function takes
            ' the user as its third argument.
            If userId Is Nothing Then
                Throw New Exception("Unable to get system option when no user has been specified, use App.ImpersonateUser to set a user id")
            End If
            Dim res As Object
            Dim sql As String
            sql = "select dba.admin_get_option(?,?,?)"

            ' Values bind in placeholder order: option name, operating company, then user id.
            res = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql, optionName, opco, userId)

            ' A database NULL becomes an empty string, so callers never receive DBNull from this
            ' method.
            If TypeOf res Is DBNull Then
                Return ""
            Else
                Return CStr(res)
            End If
        End If
	End Function

	''' <summary>
	''' This method will retrieve a system XML API option
	''' </summary>
	''' <param name="optionName">Name of the XML API system option</param>     
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Overloads Function GetXmlApiOption(ByVal optionName As String) As String
        ' A local CRM client reads the cached XML API options report instead of querying the
        ' table.
        If InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
            Return CStr(GetCachedXmlApiOption(optionName))
        Else

            Dim res As Object
            Dim sql As String

            sql = "select optionvalue from dba.xmlapioptions where xmlapioption = ?"
            res = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql, optionName)

            ' A NULL option value is returned as an empty string, the same as the cached path
            ' returns for a missing option.
            If TypeOf res Is DBNull Then
                Return ""
            Else
                Return CStr(res)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the number of rows updated; the statement never inserts, so 0 means no row had that
    ''' option name.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SetXmlApiOption(optionName As String, value As String) As Integer

        Dim affectedCount As Integer
        Dim sql As String

        sql = "update ""dba"".""xmlapioptions"" set ""optionvalue"" = ? where ""xmlapioption"" = ?"

        Dim conMgr = AppObject.GetConnectionFactory().GetConnectionManager()
        ' Arguments follow placeholder order: the new value first, then the option name from the
        ' where clause.
        affectedCount = conMgr.ExecuteNonQuery(sql, value, optionName)

        Return affectedCount

    End Function

    ''' <summary>
    ''' Asks the database function for the next number of the named increment. A NULL result and a
    ''' real 0 both end as 0, which is rejected, so callers never receive a zero key.
    ''' </summary>
    Public Overloads Function GetNextPrimary(ByVal incrementName As String) As Integer
		Dim sql As String
		Dim res As Object
		sql = "select dba.getnextprimary(?)"

		res = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql, incrementName)

		Dim nextPrimary As Integer = 0

		' NULL leaves nextPrimary at 0 so it reaches the same exception as a zero result.
		If Not IsDBNull(res) Then
			nextPrimary = CInt(res)
		End If

		If nextPrimary = 0 Then
			Throw New ApplicationException("Get next primary for increment '" & incrementName & "' returned zero.  This generally indicates that you haven't got any increment numbers available or your increment name is not valid.")
		End If

		Return nextPrimary

	End Function


	Public Overloads Function GetConnectionParameters(ByVal connectionName As String) As String
		Dim sql As String
		' On a local client the connections cache report is loaded, reused while its sections are
		' unchanged, and filtered by connection name ignoring case; Using disposes the copy after
		' each call.
		If InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
			Using systemConnections As DataStore = GetCacheManager.LoadCachedReport("d_system_cache_connections", "", CacheManager.LoadCachedMode.WhenUnchanged, _connectionCacheSections)
				systemConnections.SetFilter("lower(connection_name) = '" & LCase(connectionName) & "'")
				systemConnections.Filter()
				If systemConnections.RowCount > 0 Then
					' DataStore rows are numbered from 1, so row 1 is the first row left after
					' filtering; with duplicates only that first one counts.
					Return systemConnections.GetItem(1, "parameters")
				Else
					Return ""
				End If
			End Using
		Else
			' The non-local path compares the name exactly as the database does, with no
			' lower-casing.
			sql = "select parameters from dba.system_dbconnections where connection_name = ?"
			Return CStr(AppObject.GetConnectionFactory().GetConnectionManager.ExecuteScalar(sql, connectionName))
		End If
	End Function


	<System.Runtime.InteropServices.ComVisible(False)> _
	Public Overloads Function GetConnectionName(ByVal operatingCompany As String, ByVal moduleConnection As ConnectionModule) As String
		' Converts the enum to its module code with GetConnectionModuleName; an unmapped member
		' gives an empty module name, which is then searched for as is.
		Return GetConnectionName(operatingCompany, GetConnectionModuleName(moduleConnection))
	End Function
	''' <summary>Get the name of a connection to use for a given operating company and module.</summary>
	''' <param name="operatingCompany">Code for the operating company.</param>
	''' <param name="moduleName">The ConnectionModule to get a connection for.</param>
	<System.Runtime.InteropServices.ComVisible(True)> _
	Public Overloads Function GetConnectionName(ByVal operatingCompany As String, ByVal moduleName As String) As String
		Dim sql As String
		If InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
			Using systemConnections As DataStore = GetCacheManager.LoadCachedReport("d_system_cache_connections", "", CacheManager.LoadCachedMode.WhenUnchanged, _connectionCacheSections)
				' Both operating company and module are compared in lower case on the cached path,
				' so 'UK' and 'uk' find the same row.
				systemConnections.SetFilter("lower(opco) = '" & LCase(operatingCompany) & "' AND lower(module) = '" & LCase(moduleName) & "'")
				systemConnections.Filter()
				If systemConnections.RowCount > 0 Then
					Return systemConnections.GetItem(1, "connection_name")
				Else
					Return ""
				End If
			End Using
		Else
			' The module is bound before the operating company here, matching the placeholder
			' order rather than the parameter order of the method.
			sql = "select connection_name from dba.system_moduleconnections where module = ? and opco = ?"
			Return CStr(AppObject.GetConnectionFactory().GetConnectionManager.ExecuteScalar(sql, moduleName, operatingCompany))
		End If

	End Function

	''' <summary>
	''' Maps each ConnectionModule to the module code stored in the connection tables.
	''' GetConnectionModule reverses it, but 'proditem' and 'prodcatg' both map back to
	''' ProductsAndPricing, which maps forward only to 'proditem'.
	''' </summary>
	Public Function GetConnectionModuleName(ByVal ao_connectionModule As ConnectionModule) As String
		Select Case ao_connectionModule
			Case ConnectionModule.SalesLedger
				Return "sledger"
			Case ConnectionModule.PurchaseLedger
				Return "pledger"
			Case ConnectionModule.ProductsAndPricing
				Return "proditem"
			Case ConnectionModule.SalesOrderProcessing
				Return "quotation_sop"
			Case ConnectionModule.SalesHistory
				Return "sales_history"
			Case ConnectionModule.PurchaseHistory
				Return "purchase_history"
			Case Else
				Return ""
		End Select
	End Function

	Public Function GetConnectionModule(ByVal as_moduleName As String) As ConnectionModule
		Select Case as_moduleName
			Case "sledger"
				Return ConnectionModule.SalesLedger
			Case "pledger"
				Return ConnectionModule.PurchaseLedger
			' Two module codes share one enum member, so this mapping does not round-trip for
			' 'prodcatg'.
			Case "proditem", "prodcatg"
				Return ConnectionModule.ProductsAndPricing
			Case "quotation_sop"
				Return ConnectionModule.SalesOrderProcessing
			Case "sales_history"
				Return ConnectionModule.SalesHistory
			Case "purchase_history"
				Return ConnectionModule.PurchaseHistory
            Case Else
                ' Unknown names do not throw; they return -1 converted to ConnectionModule, and
                ' callers must check for that value.
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Same cached-or-SQL split as GetConnectionParameters, but it reads the extension id of the
    ''' connection's database system.
    ''' </summary>
    Public Overloads Function GetExtensionID(ByVal connectionName As String) As String
        Dim sql As String
        If InstallationShared.GetInstallationScenario = InstallationScenario.LocalCrmClient Then
            Using systemConnections As DataStore = GetCacheManager.LoadCachedReport("d_system_cache_connections", "", CacheManager.LoadCachedMode.WhenUnchanged, _connectionCacheSections)
                systemConnections.SetFilter("lower(connection_name) = '" & LCase(connectionName) & "'")
                systemConnections.Filter()
                If systemConnections.RowCount > 0 Then
                    Return systemConnections.GetItem(1, "extensionid")
                Else
                    Return ""
                End If
            End Using
        Else
            ' The join links the connection's dbsystem column to the system row, whose extensionid
            ' is returned.
            sql = "select extensionid from dba.system_dbconnections join dba.system_dbsystem on system_dbconnections.dbsystem = systemcode where connection_name = ?"
            Return CStr(AppObject.GetConnectionFactory().GetConnectionManager.ExecuteScalar(sql, connectionName))
        End If
    End Function

    Public Overloads Function GetExtensionID(ByVal operatingCompany As String, ByVal moduleConnection As ConnectionModule) As String
		' Resolves the connection name first, so the extension id always comes from whatever
		' connection the opco and module pair maps to.
		Return GetExtensionID(GetConnectionName(operatingCompany, moduleConnection))
	End Function

	''' <summary>
	''' Retrieves the licensed-module list on the first call and keeps it, so licence changes made
	''' after that are not seen by this object.
	''' </summary>
	Private Function GetModuleListReport() As DataStore
		If _modulesList Is Nothing Then

            _modulesList = New DataStore("d_list_licensing_usedmodules", Me.AppObject)
            _modulesList.Retrieve()

        End If
        Return _modulesList
	End Function

	''' <summary>
	''' Maps each PscrmModules member to its licensing module code and checks that code. Members
	''' with no case here return False without any lookup.
	''' </summary>
	Public Overloads Function IsModuleLicensed(ByVal crmModule As PscrmModules) As Boolean
		Select Case crmModule
			Case PscrmModules.AdvancedRelationships
				Return IsModuleLicensed("relationships")
			Case PscrmModules.CampaignManager
				Return IsModuleLicensed("campaign_manager")
			Case PscrmModules.ContactManagerB2B
				Return IsModuleLicensed("contact_manager_b2b")
			Case PscrmModules.ContactManagerB2C
				Return IsModuleLicensed("contact_manager_b2c")
			Case PscrmModules.DocumentManager
				Return IsModuleLicensed("document_manager")
			Case PscrmModules.E_CRM
				Return IsModuleLicensed("e-prospect")
			Case PscrmModules.InfobaseSearching
				Return IsModuleLicensed("problem_infobase")
			Case PscrmModules.InventoryRegister
				Return IsModuleLicensed("inventory_register")
			Case PscrmModules.ProblemAnalysisMatrix
				Return IsModuleLicensed("problem_analysis")
			Case PscrmModules.ProblemTracker
				Return IsModuleLicensed("problem_tracker")
			Case PscrmModules.ProductsAndPricing
				Return IsModuleLicensed("proditem")
			Case PscrmModules.PurchaseHistory
				Return IsModuleLicensed("purchase_history")
			Case PscrmModules.PurchaseLedger
				Return IsModuleLicensed("pledger")
			Case PscrmModules.QuotationEngine
				Return IsModuleLicensed("quotation_engine")
			Case PscrmModules.RealTimeDataTunnel
				Return IsModuleLicensed("data_tunnel")
			Case PscrmModules.ReportWriterAndToolkit
				Return IsModuleLicensed("reporter")
			Case PscrmModules.SalesHistory
				Return IsModuleLicensed("sales_history")
			Case PscrmModules.SalesLeadTracker
				Return IsModuleLicensed("sales_cycle")
			Case PscrmModules.SalesLedgerIntegration
				Return IsModuleLicensed("sledger")
			Case PscrmModules.SalesOrderProcessing
				Return IsModuleLicensed("quotation_sop")
			Case PscrmModules.ScreenCustomiser
				Return IsModuleLicensed("screen_editor")
			Case PscrmModules.ServiceContracts
				Return IsModuleLicensed("problem_contracts")
			Case PscrmModules.Job
				Return IsModuleLicensed("job")
			Case Else
				Return False
		End Select
	End Function

	Public Overloads Function IsModuleLicensed(ByVal moduleName As String) As Boolean

		Dim modules As DataStore
		Dim row As Integer
		modules = GetModuleListReport()
		' FindRow returns the matching row number, so any positive result means the module is
		' listed; the comparison ignores case.
		row = modules.FindRow("lower(module) = """ & LCase(moduleName) & """", 0, modules.RowCount)
		If row > 0 Then
			Return True
		Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Base disposal runs first, then the three reports owned by this object are disposed and
    ''' cleared; connection reports need no cleanup here because each lookup disposes its own.
    ''' </summary>
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing Then
            If Not _systemOptionsReport Is Nothing Then
                _systemOptionsReport.Dispose()
                _systemOptionsReport = Nothing
            End If

            If Not _modulesList Is Nothing Then
                _modulesList.Dispose()
                _modulesList = Nothing
            End If

            If Not _systemOptionsXmlApiReport Is Nothing Then
                _systemOptionsXmlApiReport.Dispose()
                _systemOptionsXmlApiReport = Nothing
            End If
        End If
    End Sub


    ''' <summary>
    ''' This method will set a system option for the settings of 
    ''' the supplied user id and operating company
    ''' </summary>
    ''' <param name="optionName">Name of the system option or preference</param>     
    ''' <param name="value">New value of the option</param>     
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Overloads Function SetSystemOption(ByVal optionName As String, ByVal value As String) As Integer
        ' An empty operating company sends the update to the shared options table rather than the
        ' per-company table.
        Return SetSystemOption(optionName, "", value)
    End Function

    ''' <summary>
    ''' This method will set a system option for the 
    ''' supplied operating company
    ''' </summary>
    ''' <param name="optionName">Name of the system option or preference</param>     
    ''' <param name="value">New value of the option</param>     
    ''' <param name="operatingCompany">Operating company to set the option for. If NULL, then it will use the home currency operating company</param> 
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Overloads Function SetSystemOption(ByVal optionName As String, ByVal operatingCompany As String, ByVal value As String) As Integer

        Dim affectedCount As Integer
        Dim sql As String

        ' VB treats Nothing as equal to an empty string, so Nothing, "" and whitespace all update
        ' the options table; any other value updates only that opco's options_homecurrency row.
        If Trim(operatingCompany) = "" Then
            sql = "update ""dba"".""options"" set ""value"" = ? where ""option"" = ?"
            Dim conMgr = AppObject.GetConnectionFactory().GetConnectionManager()
            affectedCount = conMgr.ExecuteNonQuery(sql, value, optionName)
        Else
            sql = "update ""dba"".""options_homecurrency"" set ""value"" = ? where ""option"" = ? and ""opco_code"" = ?"
            Dim conMgr = AppObject.GetConnectionFactory().GetConnectionManager()
            affectedCount = conMgr.ExecuteNonQuery(sql, value, optionName, operatingCompany)
        End If
        ' Returns rows updated; a missing option is not inserted, so 0 means nothing matched.
        Return affectedCount
    End Function

    ''' <summary>
    ''' Double-checked locking: the outer check skips the lock once the report exists, and the inner
    ''' check stops two threads that both saw Nothing from loading it twice.
    ''' </summary>
    Private ReadOnly Property SystemOptionsReport() As DataStore
        Get
            If _systemOptionsReport Is Nothing Then
                SyncLock _syncLockCacheReport
                    If _systemOptionsReport Is Nothing Then
                        ' Loaded through the cache manager with the CRM library list for this
                        ' version folder, and reused while the options and options_homecurrency
                        ' data are unchanged.
                        _systemOptionsReport = Me.AppObject.GetCacheManager.LoadCachedReport("d_cache_systemoptions", Configuration.InstallationShared.GetCrmLibraryList(Me.AppObject.VersionSetup.FolderFullPath), CacheManager.LoadCachedMode.WhenUnchanged, {"datavalues\options", "datavalues\options_homecurrency"}.ToList())
                    End If
                End SyncLock
            End If
            Return _systemOptionsReport
        End Get
    End Property

	''' <summary>
	''' Same double-checked pattern as SystemOptionsReport, using its own lock object and the
	''' xmlapioptions section.
	''' </summary>
	Private ReadOnly Property XmlApiOptionsReport() As DataStore
		Get
			If _systemOptionsXmlApiReport Is Nothing Then
				SyncLock _syncLockCacheXmlApiReport
					If _systemOptionsXmlApiReport Is Nothing Then
						_systemOptionsXmlApiReport = Me.AppObject.GetCacheManager.LoadCachedReport("d_cache_xmlapioptions", Configuration.InstallationShared.GetCrmLibraryList(Me.AppObject.VersionSetup.FolderFullPath), CacheManager.LoadCachedMode.WhenUnchanged, {"datavalues\xmlapioptions"}.ToList())
					End If
				End SyncLock
			End If
			Return _systemOptionsXmlApiReport
		End Get
	End Property

    ''' <summary>
    ''' Tries an opco-specific row first, then the company-wide row with a blank opco_code. For
    ''' example, option 'X' with opco 'UK' returns the UK value if present, otherwise the blank-opco
    ''' value, otherwise an empty string.
    ''' </summary>
    Private Function GetCachedSystemOption(ByVal optionname As String, ByVal opco As String)
        SyncLock _syncLockCacheReport
            Dim report As DataStore
            Dim row As Integer

            report = SystemOptionsReport
            ' FindRow searches rows 1 to RowCount and returns a number below 1 when nothing
            ' matches, which triggers the fallback search.
            row = report.FindRow("lower(option) = '" & LCase(optionname) & "' and lower(opco_code) = '" & LCase(opco) & "'", 1, report.RowCount)
            If row < 1 Then
                row = report.FindRow("lower(option) = '" & LCase(optionname) & "' and opco_code = ''", 1, report.RowCount)
            End If
            If row < 1 Then
                Return ""
            Else
                Return report.GetItem(row, "value")
            End If
        End SyncLock
    End Function

	Private Function GetCachedXmlApiOption(ByVal optionname As String)
		' Holds the same lock object as GetCachedSystemOption while searching, so the two cached
		' lookups never run at the same time on this object.
		SyncLock _syncLockCacheReport
			Dim report As DataStore
			Dim row As Integer

			report = XmlApiOptionsReport
			' Matches the option name ignoring case; a missing option returns an empty string
			' rather than throwing.
			row = report.FindRow("lower(xmlapioption) = '" & LCase(optionname) & "'", 1, report.RowCount)

			If row < 1 Then
				Return ""
			Else
				Return report.GetItem(row, "optionvalue")
			End If
		End SyncLock
	End Function

    ''' <summary>
    ''' Reads the operating company drop-down data through the cache manager; GetOperatingCompanies
    ''' disposes the returned report after reading it.
    ''' </summary>
    Public Function GetOperatingCompanyReport() As WeldaVan.DataWindow.DataStoreLite
        Return Me.GetCacheManager.GetDataStoreLite("d_ddl_opco", "datavalues\homecurrency")
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Function GetOperatingCompanies() As System.Collections.Generic.List(Of OperatingCompany)
        ' The report is disposed once the list is built; the returned list holds the code and
        ' description read from each row.
        Using ds = Me.GetOperatingCompanyReport
            Return Me.GetOperatingCompanies(ds)
        End Using
    End Function
    <System.Runtime.InteropServices.ComVisible(False)> 
    Private Function GetOperatingCompanies(report As DataStoreLite) As System.Collections.Generic.List(Of OperatingCompany)
        Dim opco As OperatingCompany
        Dim list As New System.Collections.Generic.List(Of OperatingCompany)
        Dim indexes As New System.Collections.Generic.Dictionary(Of String, Integer)
        Dim row As Integer
        ' Rows are numbered from 1, and an empty report gives an empty list; rows keep the
        ' report's order.
        For row = 1 To report.RowCount
            opco = New OperatingCompany
            opco.Code = report.GetItem(row, "opco_code")
            opco.Description = report.GetItem(row, "opco_desc")
            list.Add(opco)
        Next row
        Return list
    End Function

    ''' <summary>
    ''' Open a web client to the given record
    ''' </summary>
    ''' <param name="type">Record type</param>
    ''' <param name="objecttype">Object type</param>
    ''' <param name="objectid">Object id</param>
    ''' <remarks>
    ''' Valid record types
    '''	CRM Detail screens		'webcrm'
    '''	PowerBuilder screens	'desktop'
    ''' valid object types
    '''	Account				A
    '''	Cases				C
    '''	Contact				N
    '''	Email				K
    '''	Individual			I
    '''	Letter				L
    '''	Opportunity			O
    '''	Person				P
	'''	Problems			Q
	'''	Quotes				M
    '''	Task				T
    '''	Document			D
    ''' </remarks>
	Public Enum RecordLinkType
		Desktop
		WebCRM
		''' <summary>
		''' The aliases share the underlying values, so System behaves exactly like Desktop and Web
		''' exactly like WebCRM in the Select Case below.
		''' </summary>
		[System] = Desktop
		Web = WebCRM
	End Enum

	''' <summary>
	''' Returns the database link function's result unchanged as Object. Only the two defined values
	''' reach a branch; any other number cast to RecordLinkType throws NotSupportedException.
	''' </summary>
	Public Function GetOpenRecordLink(ByVal type As RecordLinkType, ByVal objecttype As String, ByVal objectid As String)
		Select Case type
			Case RecordLinkType.WebCRM
				Return AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar("SELECT DBA.detail_getweblink(?, ?)", objecttype, objectid)
			Case RecordLinkType.Desktop
				Return AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar("SELECT DBA.detail_getdesktoplink(?, ?)", objecttype, objectid)
			Case Else
				Throw New NotSupportedException("Record link type: " & type.ToString & " is not supported.")
		End Select

	End Function

End Class
