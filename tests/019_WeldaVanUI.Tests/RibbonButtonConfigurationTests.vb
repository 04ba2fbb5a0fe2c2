''' <summary>A detail's ribbon button rules, evaluated against the values of its record.</summary>
Public Class RibbonButtonConfigurationTests
    <Fact>
    Public Sub Evaluate_ARuleWithNoValue_MatchesAnEmptyProperty()
        ' The status is Nothing, the empty value the rule must match.
        Dim record As New Dictionary(Of String, Object) From {{"status", Nothing}}
        ' Reads the named value from the record as an already finished task.
        Dim getter As Func(Of Dictionary(Of String, Object), String, Task(Of Object)) = Function(r, name) Task.FromResult(r(name))

        Dim state = RibbonButtonConfiguration.Evaluate(False, Nothing, record, getter,
                                                       New RibbonButtonConfiguration("contact", "Delete", "status", Nothing, False, True)).Result

        ' The rule matched, so the button stays visible but is disabled.
        Assert.False(state.Enabled)
        Assert.True(state.Visible)
    End Sub
End Class
