''' <summary>
''' Removes a registry settings section with DeleteSetting, and any error it raises is swallowed.
''' </summary>
Module modRegistryHelper
    '
    ' Delete registry section
    '
    Public Function deleteRegSection(ByVal as_regAppName As String, ByVal as_regSectionName As String) As Object
        On Error GoTo Err_Out

        DeleteSetting(as_regAppName, as_regSectionName)

Err_Out:
    End Function
End Module
