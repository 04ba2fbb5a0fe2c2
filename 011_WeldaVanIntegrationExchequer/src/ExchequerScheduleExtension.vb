Imports WeldaVan.VbLib.Utility

Public Class ExchequerScheduleExtension
    Inherits WeldaVan.Integration.ScheduleExtension
    Public Sub New(ByVal appObject As Global.WeldaVan.App)
        MyBase.New(appObject)
    End Sub
    Public Overrides Function GetFriendlyName() As String
        Return "WeldaVan Exchequer Integration"
    End Function

    Public Overrides Function GetAssemblyName() As String
        ' The fully qualified name of this class. GetPluginName returns the same value.
        Return "WeldaVan.Integration.Exchequer.ExchequerScheduleExtension"
    End Function

    Public Overrides Function GetNewScheduleItemInstance() As WeldaVan.Integration.ScheduleItem
        Return New ExchequerScheduleItem(AppObject)
    End Function
    ''' <summary>Gets the plug-in description</summary>
    ''' <remarks>Typically this would return the assembly name</remarks>
    Public Overrides Function GetPluginName() As String
        Return GetAssemblyName()
    End Function

    ''' <summary>Gets the plug-in version</summary>
    ''' <remarks>Typically this would return the function GetPluginVersion in IntegrationExtension</remarks>
    Public Overrides Function GetPluginVersion() As String
        ' Only major.minor is reported, unlike the integration extension, which reports all
        ' four parts.
        Return My.Application.Info.Version.ToString(2)
    End Function

    ''' <summary>Defines the list of operating companies that will have schedule items assigned to them</summary>
    ''' <returns>List of opcos that need schedule items</returns>
    Public Overrides Function GetOperatingCompanyList() As System.Collections.Generic.IEnumerable(Of String)
        ' A temporary integration extension supplies the operating company list and is
        ' disposed when the Using block ends.
        Using toolkit As New ExchequerIntegrationExtension(AppObject)
            Return toolkit.GetOperatingCompanies()
        End Using
    End Function

    Public Overrides Function GetDeveloperName() As String
        Return "WeldaVan"
    End Function
End Class
