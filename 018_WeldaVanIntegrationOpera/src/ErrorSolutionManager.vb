''' <summary>
''' Error help for the solution ids the Opera items attach to their errors (ErrorObject.SolutionID), as
''' OperaIntegrationExtension.GetErrorSolutionDetails hands it out. An unknown id gives Nothing, as the base does.
''' </summary>
Friend Class ErrorSolutionManager
    Private ReadOnly _solutions As New Dictionary(Of String, Dictionary(Of String, String)) From {
        {OperaProductItems.ERROR_SQL_193, New Dictionary(Of String, String) From {
            {"Problem", "A product with the same reference already exists in the CRM (SQL code -193)."},
            {"Solution", "Remove or rename the duplicate product in the CRM or Opera, then run the product import again."}}}}

    Public Function GetErrorSolutionDetails(as_solutionId As String) As Dictionary(Of String, String)
        Dim details As Dictionary(Of String, String) = Nothing
        If as_solutionId IsNot Nothing Then _solutions.TryGetValue(as_solutionId, details)
        Return details
    End Function
End Class
