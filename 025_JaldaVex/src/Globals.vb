''' <summary>
''' Shared settings of the profiling plug-in: the library its DataWindows are read from, the
''' record levels a category can apply to, and who may change the categories and profiles.
''' </summary>
Module Globals

    Public Const IMPLEMENTATION_LIBRARY As String = "jaldavex.pbd"

    ''' <summary>Level code (the objecttype stored with categories and memberships) to its name.</summary>
    Public ReadOnly AllCategoryLevels As New Dictionary(Of String, String) From {
        {"COMPANY", "Company"}, {"DIVISION", "Division"}, {"CONTACT", "Contact"}, {"LEAD", "Lead"},
        {"PROBLEM", "Problem"}, {"CAMPAIGN", "Campaign"}, {"CAMPAIGNACTIVITY", "Campaign Activity"}}

    ''' <summary>The level each level sits under: a division under its company, a contact under its division.</summary>
    Private ReadOnly io_parentLevels As New Dictionary(Of String, String) From {
        {"DIVISION", "COMPANY"}, {"CONTACT", "DIVISION"}, {"CAMPAIGNACTIVITY", "CAMPAIGN"}}

    ''' <summary>
    ''' The given level and the levels above it, top first. An unknown level gives all levels.
    ''' </summary>
    Public Function GetCategoryLevelsForThisAndAbove(ByVal as_level As String) As Dictionary(Of String, String)
        Dim ls_level As String = UCase(Trim(as_level))
        If Not AllCategoryLevels.ContainsKey(ls_level) Then Return AllCategoryLevels
        Dim lo_levels As New List(Of String)
        Do
            lo_levels.Insert(0, ls_level)
        Loop While io_parentLevels.TryGetValue(ls_level, ls_level)
        Return lo_levels.ToDictionary(Function(ls_code) ls_code, Function(ls_code) AllCategoryLevels(ls_code))
    End Function

    ''' <summary>Only CRM administrators may change categories and profiles.</summary>
    Public Function CanUpdateSystem() As Boolean
        Return WeldaVan.App.SharedInstance.HasRole("crm_administrator")
    End Function

End Module
