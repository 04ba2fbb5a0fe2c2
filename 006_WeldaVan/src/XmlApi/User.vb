' Represents one user record by forwarding the DetailObject data calls to the base class
' unchanged, and adds role checks on top. Load(usercode) remembers the code and drops any cached
' roles. GetUserRoles then retrieves that user's role names through a cached report once and keeps
' the list for later calls. HasRole turns an enum value, or one of a few short legacy names, into
' a full role name and tests whether the list contains it, so Load must come before any role
' query.
Imports System.Runtime.InteropServices
Namespace XmlApi
Public Class User
    Inherits DetailObject

    ''' <summary>
    ''' Set only by Load(usercode); GetUserRoles passes it to the report retrieve, so it stays
    ''' Nothing until the first Load.
    ''' </summary>
    Private _usercode As String
    ''' <summary>
    ''' Filled on the first GetUserRoles call and returned as-is afterwards, so the roles query runs
    ''' at most once per loaded user; Load(usercode) clears it.
    ''' </summary>
    Private _userroles As List(Of String)
    ''' <summary>
    ''' Values are grouped rather than consecutive (1-5, 101-102, 204-215, 301-302). Administrator
    ''' and CrmAdministrator are aliases with value 2, so GetRoleName maps all three names to
    ''' "CRM_ADMINISTRATOR".
    ''' </summary>
    <ComVisible(False)> Public Enum UserRole
        CRM_USER = 1
        CRM_ADMINISTRATOR = 2
        Administrator = CRM_ADMINISTRATOR
        CrmAdministrator = CRM_ADMINISTRATOR
        CRM_DELETE = 3
        CRM_GENERAL = 4
        CRM_READONLY = 5
        CRM_PRINT_DETAILS = 101
        CRM_PRINT_LISTS = 102
        CRM_ADMIN_AUTOMATION = 204
        CRM_ADMIN_CAMPAIGN = 205
        CRM_ADMIN_CONFIG = 206
        CRM_ADMIN_CONTACT = 207
        CRM_ADMIN_CONTRACT = 208
        CRM_ADMIN_DOCUMENT = 209
        CRM_ADMIN_INVENTORY = 210
        CRM_ADMIN_LEAD = 211
        CRM_ADMIN_PROBLEM = 212
        CRM_ADMIN_QUOTE = 213
        CRM_ADMIN_USER = 214
        CRM_ADMIN_WEB_CONFIG = 215
        CRM_ACCOUNTS = 301
        CRM_MMEGROUP = 302
    End Enum

#Region " Constructors "

    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#End Region

#Region " Methods "


    ''' <summary>
    ''' These overrides forward unchanged to DetailObject and carry no DispIds.
    ''' </summary>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' The code is stored and the role cache cleared before the internal load runs, so the next
    ''' GetUserRoles queries the new user even if this load returns an error.
    ''' </summary>
    Public Overloads Function Load(ByVal usercode As String) As Integer
        _usercode = usercode
        _userroles = Nothing
        Return GetInternalObject().load(usercode)
    End Function

    ''' <summary>
    ''' Of String makes LoadFromArray bind AddressOf Load to the Load(usercode As String) overload,
    ''' so array-based loads also reset the role cache.
    ''' </summary>
    <ComVisible(False)> Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return LoadFromArray(Of String)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Supplies the underlying user object from the App's object factory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getuser()
    End Function

#End Region

    <ComVisible(False)> Public Function GetUserRoles() As List(Of String)
        If _userroles Is Nothing Then
            Dim roles As New List(Of String)
            ' Using disposes the DataStore even if Retrieve throws; in that case _userroles stays
            ' Nothing, so the next call tries again.
            Using ds As DataWindow.DataStore = GetCacheManager().LoadCachedReport("d_system_user_roles", "", Configuration.CacheManager.LoadCachedMode.WhenUnchanged, "datavalues\user", New String() {"-1"})
                ds.Retrieve(_usercode)
                Dim rowTotal As Integer = ds.RowCount
                ' DataStore rows are 1-based: with 3 rows the loop reads rows 1, 2 and 3; with 0
                ' rows it adds nothing and an empty list is cached, so a user without roles is not
                ' queried again.
                Dim count As Integer = 1
                Do While count <= rowTotal
                    roles.Add(ds.GetItem(count, "role_name"))
                    count += 1
                Loop
            End Using
            ' Assigned only after every row has been read, so a partly filled list is never
            ' cached.
            _userroles = roles
        End If
        ' Callers receive the cached list itself, so changing it changes what later HasRole calls
        ' see.
        Return _userroles
    End Function

    <ComVisible(False)> Public Function HasRole(ByVal role As UserRole) As Boolean
        ' The enum is turned into its full role name first, e.g. UserRole.Administrator becomes
        ' "CRM_ADMINISTRATOR"; an undefined value throws ArgumentException from GetRoleName.
        Return HasRole(GetRoleName(role))
    End Function

    <ComVisible(False)> Public Function HasRole(ByVal name As String) As Boolean
        'Prospect Windows is Different From Internet
        Select Case name
            Case "ADMIN", "DBA"
                'Check if user has a admin system role
                name = "CRM_ADMINISTRATOR"
            Case "DELETE"
                name = "CRM_DELETE"
            Case "GENERAL"
                name = "CRM_GENERAL"
        End Select
        Return GetUserRoles().Contains(name)
    End Function

    ''' <summary>
    ''' Each name returned equals the spelling of the matching CRM_ member, which is the role_name
    ''' text GetUserRoles collects.
    ''' </summary>
    <ComVisible(False)> Private Function GetRoleName(ByVal role As UserRole) As String
        Select Case role
            Case UserRole.CRM_USER
                Return "CRM_USER"
            Case UserRole.CRM_ADMINISTRATOR
                Return "CRM_ADMINISTRATOR"
            Case UserRole.CRM_DELETE
                Return "CRM_DELETE"
            Case UserRole.CRM_GENERAL
                Return "CRM_GENERAL"
            Case UserRole.CRM_READONLY
                Return "CRM_READONLY"
            Case UserRole.CRM_PRINT_DETAILS
                Return "CRM_PRINT_DETAILS"
            Case UserRole.CRM_PRINT_LISTS
                Return "CRM_PRINT_LISTS"
            Case UserRole.CRM_ADMIN_AUTOMATION
                Return "CRM_ADMIN_AUTOMATION"
            Case UserRole.CRM_ADMIN_CAMPAIGN
                Return "CRM_ADMIN_CAMPAIGN"
            Case UserRole.CRM_ADMIN_CONFIG
                Return "CRM_ADMIN_CONFIG"
            Case UserRole.CRM_ADMIN_CONTACT
                Return "CRM_ADMIN_CONTACT"
            Case UserRole.CRM_ADMIN_CONTRACT
                Return "CRM_ADMIN_CONTRACT"
            Case UserRole.CRM_ADMIN_DOCUMENT
                Return "CRM_ADMIN_DOCUMENT"
            Case UserRole.CRM_ADMIN_INVENTORY
                Return "CRM_ADMIN_INVENTORY"
            Case UserRole.CRM_ADMIN_LEAD
                Return "CRM_ADMIN_LEAD"
            Case UserRole.CRM_ADMIN_PROBLEM
                Return "CRM_ADMIN_PROBLEM"
            Case UserRole.CRM_ADMIN_QUOTE
                Return "CRM_ADMIN_QUOTE"
            Case UserRole.CRM_ADMIN_USER
                Return "CRM_ADMIN_USER"
            Case UserRole.CRM_ADMIN_WEB_CONFIG
                Return "CRM_ADMIN_WEB_CONFIG"
            Case UserRole.CRM_ACCOUNTS
                Return "CRM_ACCOUNTS"
            Case UserRole.CRM_MMEGROUP
                Return "CRM_MMEGROUP"
            Case Else
                ' Reached by a cast integer outside the enum; for example CType(6, UserRole) gives
                ' "The role: 6 is not known."
                Throw New ArgumentException("The role: " & CInt(role) & " is not known.")
        End Select
    End Function

End Class
End Namespace
