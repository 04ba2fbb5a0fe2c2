' Base class for imports that sets the source connection module and reads source column values,
' always returning them as numeric strings.
Imports System.IO.File
Imports WeldaVan.Database
Imports WeldaVan.Import
Imports WeldaVan.Core
Imports WeldaVan.Configuration

Public MustInherit Class AccessImportItem

    Inherits ImportItem

    Public Sub New(appObject As App, ao_moduleConnection As ConnectionModule)
        MyBase.New(appObject)
        Me.SourceConnectionModule = ao_moduleConnection
    End Sub


    ' cast the value as a string - a numeric zero if not numeric
    Protected Function PBCast(as_value As String) As String

        ' Non-numeric input, including Nothing, becomes "0"; e.g. "12.5" is kept, "abc" gives "0".
        If Not IsNumeric(as_value) Then
            PBCast = 0
        Else
            PBCast = as_value
        End If

    End Function

    Protected Function GetPBSourceValue(ai_sourceRow As Integer, as_column As String) As String

        Return PBCast(Me.GetSourceColumnValue(ai_sourceRow, as_column))

    End Function

    Public Shared Function GetLibraryLocation() As String
        Return $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)}\WeldaVan Shared\Automation\Accounts Import\dimensions.pbd"
    End Function

End Class
