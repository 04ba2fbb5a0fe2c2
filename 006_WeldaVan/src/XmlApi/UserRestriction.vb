' Reads the current database user's access level for one account manager at one record level
' directly from dba.mv_userrestriction, without an internal object. A hierarchy level, or a detail
' name mapped to one, chooses which status column is read. The two Shared mappers convert between
' level and name, and both reject anything outside the seven defined levels. The column value
' becomes a UserRestrictionAccessLevel, with null or non-numeric results treated as NoAccess.
Namespace XmlApi
Public Class UserRestriction
    Inherits BaseObject

#Region "Constructors"
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' Returns Nothing because this class has no internal object and works only through the
    ''' connection manager.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function


#End Region

#Region "Functions"
    ''' <summary>
    ''' Gets the access status for a given account manager/user restriction hierarchy
    ''' </summary>
    ''' <param name="accountManager">The account manager who owns the restricted data</param>
    ''' <param name="hierarchyLevel">The hierarchy level to check</param>
    ''' <returns>The user restriction access level for the specified account manager and hierarchy level</returns>
    Public Function GetAccessStatus(ByVal accountManager As String, _
                                    ByVal hierarchyLevel As UserRestrictionHierarchyLevel) As UserRestrictionAccessLevel

        Dim sql As String
        ' The column name comes only from the fixed mapping; for example, Contact gives
        ' "contactstatus". The account manager is bound to the ? parameter, and current user
        ' limits the row to the connected user.
        sql = "select " & GetStatusFieldName(hierarchyLevel) & " From dba.mv_userrestriction where usercode = current user and acctmgr = ?"

        Dim status As Object
        status = AppObject.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql, New Object() {accountManager})

        ' A null column yields NoAccess.
        If IsDBNull(status) Then
            Return UserRestrictionAccessLevel.NoAccess
        Else
            If IsNumeric(status) Then
                ' The value is cast without range checking. For example, 2 gives OpenAndModify,
                ' while an out-of-range value such as 5 comes back as an unnamed enum value.
                Return CType(CInt(status), UserRestrictionAccessLevel)
            Else
                Return UserRestrictionAccessLevel.NoAccess
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets the access status for a given account manager/user restriction hierarchy
    ''' </summary>
    ''' <param name="accountManager">The account manager who owns the restricted data</param>
    ''' <param name="detailName">The string representation of the hierarchy to check</param>
    ''' <returns>The user restriction access level for the specified account manager and hierarchy level</returns>
    Public Function GetAccessStatus(ByVal accountManager As String, _
                                    ByVal detailName As String) As UserRestrictionAccessLevel
        ' The name is mapped without regard to case first, so "Quote" reads quotestatus. An
        ' unknown name throws before any query runs.
        Return GetAccessStatus(accountManager, GetHierachyLevelByDetailName(detailName))
    End Function

    ''' <summary>
    ''' Appends "status" to the level's name; for example, Lead gives "leadstatus".
    ''' </summary>
    Public Shared Function GetStatusFieldName(hierarchyLevel As UserRestrictionHierarchyLevel) As String
        Return GetDetailNameFromHierarchyLevel(hierarchyLevel) & "status"
    End Function
    Public Shared Function GetDetailNameFromHierarchyLevel(hierarchyLevel As UserRestrictionHierarchyLevel) As String
        ' Inverse of GetHierachyLevelByDetailName for the seven levels. Although the values are
        ' powers of two, a combined value such as 3 (Company plus Division) matches no case and
        ' throws ArgumentException, whose message shows the number 3.
        Select Case hierarchyLevel
            Case UserRestrictionHierarchyLevel.Company
                Return "company"
            Case UserRestrictionHierarchyLevel.Contact
                Return "contact"
            Case UserRestrictionHierarchyLevel.Division
                Return "division"
            Case UserRestrictionHierarchyLevel.Document
                Return "document"
            Case UserRestrictionHierarchyLevel.Lead
                Return "lead"
            Case UserRestrictionHierarchyLevel.Problem
                Return "problem"
            Case UserRestrictionHierarchyLevel.Quote
                Return "quote"
            Case Else
                Throw New ArgumentException("The hierarchy level " & hierarchyLevel & " is not valid.")
        End Select
    End Function
    Public Shared Function GetHierachyLevelByDetailName(detailName As String) As UserRestrictionHierarchyLevel
        ' LCase makes the match case-insensitive, so "COMPANY" and "company" both give Company.
        Select Case LCase(detailName)
            Case "company"
                Return UserRestrictionHierarchyLevel.Company
            Case "division"
                Return UserRestrictionHierarchyLevel.Division
            Case "contact"
                Return UserRestrictionHierarchyLevel.Contact
            Case "lead"
                Return UserRestrictionHierarchyLevel.Lead
            Case "problem"
                Return UserRestrictionHierarchyLevel.Problem
            Case "quote"
                Return UserRestrictionHierarchyLevel.Quote
            Case "document"
                Return UserRestrictionHierarchyLevel.Document
            Case Else
                Throw New ArgumentException("The detail name " & detailName & " is not a valid user restriction hierarchy level.")
        End Select
    End Function
#End Region

#Region "Enums"
    ''' <summary>
    ''' Values rise from 0 to 3. AllowNewRecords is another name for 3, so it and
    ''' OpenModifyAndCreate compare equal and convert to the same number.
    ''' </summary>
    Public Enum UserRestrictionAccessLevel As Integer
        NoAccess = 0
        [ReadOnly] = 1
        OpenAndModify = 2
        OpenModifyAndCreate = 3
        AllowNewRecords = OpenModifyAndCreate
    End Enum

    ''' <summary>
    ''' Each level is a distinct power of two, but the enum has no Flags attribute and both mappers
    ''' accept only single levels.
    ''' </summary>
    Public Enum UserRestrictionHierarchyLevel As Integer
        Company = 1
        Division = 2
        Contact = 4
        Lead = 8
        Problem = 16
        Quote = 32
        Document = 64
    End Enum
#End Region
End Class
End Namespace
