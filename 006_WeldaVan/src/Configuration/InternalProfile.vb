' Turns a profile name and a path kind into a folder, file or key path for that profile. The
' obsolete string overload maps a legacy name to a ProfileString value through the OldName
' attributes, found by reflection in EnumFromString, and then calls the enum overload. The enum
' overload works recursively: each case combines the result of a parent case with a fixed folder
' or file name. The chains are rooted either at the installation's AppDataPath or at its
' UserAppKey, both read through InstallationShared.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Reflection
Imports WeldaVan.Configuration

Namespace Configuration
    REM These objects are unique to the client!
    Friend NotInheritable Class InternalProfile

        ''' <summary>
        ''' Discovers the internal profile enumeration value from the string passed in.
        ''' </summary>
        ''' <param name="as_oldName">The old name of the profile enumeration.  Used to translate between eBusiness versions.</param>
        ''' <returns>The new enumeration if found or None if not.</returns>
        Private Shared Function EnumFromString(ByVal as_oldName As String) As ProfileString
            Dim t As Type = GetType(ProfileString)
            Dim members As FieldInfo() = t.GetFields()

            REM Check all the members of the Enum and see if they match.
            For Each member As FieldInfo In members
                ' GetFields also returns the enum's value__ backing field, which is typed Integer
                ' rather than ProfileString; this check skips it.
                If member.FieldType Is t Then
                    ' A member may carry several OldName attributes, so ProfileReportsPath matches
                    ' both "ProfileReportPath" and "ProfileReportsPath".
                    For Each att As OldNameAttribute In DirectCast(member.GetCustomAttributes(GetType(OldNameAttribute), False), OldNameAttribute())
                        ' The match ignores case because both sides are lowered; as_oldName must
                        ' not be Nothing, or ToLower throws.
                        If att.OldName.ToLower() = as_oldName.ToLower() Then
                            ' Enum members are shared fields, so GetValue takes Nothing as its
                            ' target.
                            Return CType(member.GetValue(Nothing), ProfileString)
                        End If
                    Next
                End If
            Next

            REM If it comes to here, then we didn't find a match.
            REM Return the default of None.
            Return ProfileString.None
        End Function

        <Obsolete("This method is obsolete. Use GetInstallationString with the InstallationString Enum.")> _
        Public Shared Function GetProfileString(ByVal profileName As String, ByVal value As String) As String
            ' A name with no matching OldName resolves to None, which makes the enum overload
            ' return an empty string.
            Return GetProfileString(profileName, EnumFromString(value))
        End Function

        Public Shared Function GetProfileString(ByVal profileName As String, ByVal value As ProfileString) As String

            ' This check runs before every case, so even ProfileListPath, which never uses
            ' profileName, returns an empty string for a blank name.
            If String.IsNullOrEmpty(profileName) Then
                Return String.Empty
            End If

            REM Returns the profile's string 
            Select Case value

                Case ProfileString.ProfileListPath
                    Return System.IO.Path.Combine(InstallationShared.GetInstallationString(InstallationString.AppDataPath), "Profiles")

                Case ProfileString.ProfileDataPath
                    ' For profile "Sales" this gives <AppDataPath>\Profiles\Sales, and it is the
                    ' parent of every per-profile folder below.
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileListPath), profileName)

                Case ProfileString.ProfileSettingsPath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Settings")

                Case ProfileString.ProfileDatabasePath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Database")

                Case ProfileString.ProfileReportsPath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Reports")

                Case ProfileString.ProfileDocsPath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Documents")

                Case ProfileString.ProfileLogsPath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Logs")

                Case ProfileString.ProfileAdvSearchPath
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileDataPath), "Advanced Search")

                Case ProfileString.ProfileIni
                    ' This resolves through three levels, Settings, then Data, then List, e.g.
                    ' <AppDataPath>\Profiles\Sales\Settings\pscrmprofile.ini.
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileSettingsPath), "pscrmprofile.ini")

                Case ProfileString.ProfileOfflineIni
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileSettingsPath), "pscrmprofileoffline.ini")

                Case ProfileString.ProfileVersionIni
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileSettingsPath), "version.ini")

                Case ProfileString.ProfileKey
                    ' The inner Combine builds "Profiles\<profileName>" first, giving
                    ' <UserAppKey>\Profiles\<profileName>; ProfileUserKey then appends "User
                    ' Settings".
                    Return System.IO.Path.Combine(InstallationShared.GetInstallationString(InstallationString.UserAppKey), System.IO.Path.Combine("Profiles", profileName))

                Case ProfileString.ProfileUserKey
                    Return System.IO.Path.Combine(GetProfileString(profileName, ProfileString.ProfileKey), "User Settings")

                Case ProfileString.None
                    Return String.Empty

                Case Else
                    Return String.Empty

            End Select

        End Function

        ''' <summary>
        ''' None is 0 and ProfileDataPath is 1, and each later member counts up in declaration
        ''' order, so ProfileListPath is 2 even though it is the root folder; reordering members
        ''' changes their numeric values.
        ''' </summary>
        Public Enum ProfileString

            ''' <summary>
            ''' The empty OldName lets EnumFromString("") return None through the match loop rather
            ''' than the fallback.
            ''' </summary>
            <OldName("")>
            None = 0

            <OldName("ProfileDataPath")>
            ProfileDataPath = 1

            <OldName("ProfileListPath")>
            ProfileListPath

            <OldName("ProfileSettingsPath")>
            ProfileSettingsPath

            <OldName("ProfileDatabasePath")>
            ProfileDatabasePath

            <OldName("ProfileReportPath"), OldName("ProfileReportsPath")>
            ProfileReportsPath

            <OldName("ProfileDocPath"), OldName("ProfileDocsPath")>
            ProfileDocsPath

            <OldName("ProfileLogsPath")>
            ProfileLogsPath

            <OldName("ProfileAdvSearchPath")>
            ProfileAdvSearchPath

            <OldName("ProfileIni"), OldName("ProfileUserIni")>
            ProfileIni

            <OldName("ProfileOfflineIni")>
            ProfileOfflineIni

            <OldName("ProfileVersionIni")>
            ProfileVersionIni

            <OldName("ProfileKey")>
            ProfileKey

            <OldName("ProfileUserKey")>
            ProfileUserKey
        End Enum

    End Class
End Namespace
