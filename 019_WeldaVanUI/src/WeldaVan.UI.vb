''' <summary>
''' Decides whether a ribbon button for one detail is enabled and visible by combining a set of
''' conditional rules into a single state. Each rule names a property condition and the state to
''' apply when it matches. Evaluate groups the rules by property and tests each one against the data
''' source through a caller-supplied async getter. Any matching rule can turn enablement or
''' visibility off. A separate drill-down service overrides both drill-down entry points so that
''' they ignore the call.
''' </summary>
Public Class RibbonButtonConfiguration
    Public Property DetailName As String
    Public Property ButtonCode As String
    Public Property WhenProperty As String
    Public Property WhenValue As Object
    Public Property State As RibbonButtonState

    Public Sub New(detailName As String, buttonCode As String, [property] As String, value As Object, enabled As Boolean, visible As Boolean)
        Me.DetailName = detailName
        Me.ButtonCode = buttonCode
        Me.WhenProperty = [property]
        Me.WhenValue = value
        Me.State = New RibbonButtonState(enabled, visible)
    End Sub

    ''' <summary>
    ''' The result starts enabled and visible, and a match can only clear these flags. For example,
    ''' with (Status="A", disabled) and (Status "$else", hidden), a Status of "A" matches the first
    ''' rule, so the "$else" rule is skipped and the result is disabled but visible.
    ''' </summary>
    Public Shared Async Function Evaluate(Of TDataSource)(modifying As Boolean, app As App, dataSource As TDataSource, propertyGetter As Func(Of TDataSource, String, Task(Of Object)), ParamArray configuration() As RibbonButtonConfiguration) As Task(Of RibbonButtonState)
        If configuration.Length = 0 Then
            Return Nothing
        End If

        ' The rules must share one detail and one button code because they collapse into a single
        ' state.
        If Not configuration.All(Function(c) c.ButtonCode = configuration(0).ButtonCode AndAlso c.DetailName = configuration(0).DetailName) Then
            Throw New ArgumentException("All state configuration objects must be for the same detail/action")
        End If

        Dim isVisible As Boolean = True
        Dim isEnabled As Boolean = True

        For Each grouping In configuration.GroupBy(Function(c) c.WhenProperty)
            ' The sort is stable and puts "$else" rules last in each property group, so they match
            ' only when no earlier rule in that group matched.
            Dim ordered = From g In grouping Order By If(g.WhenValue?.ToString = "$else", 1, 0)

            Dim elseMatched As Boolean = False
            For Each detail In ordered
                Dim matches As Boolean = False

                If detail.WhenValue?.ToString = "$else" Then
                    matches = Not elseMatched
                ElseIf detail.WhenProperty = "" Then
                    matches = True
                ElseIf detail.WhenProperty = "$modify" Then
                    ' The value is converted to Boolean and compared with the caller's modifying
                    ' flag.
                    matches = (modifying = Convert.ToBoolean(detail.WhenValue))
                ElseIf detail.WhenProperty.StartsWith("$restriction") Then
                    Dim parts = detail.WhenProperty.Split(":"c)

                    Dim userRestriction = propertyGetter(dataSource, "UserRestriction")

                    If parts.Length = 1 Then

                    End If

                ElseIf detail.WhenProperty.StartsWith("$option") Then
                    ' The key is the text after the first colon: "$option:X" gives "X". Without a
                    ' colon, IndexOf returns -1 and the whole string is kept.
                    Dim optionKey As String = detail.WhenProperty.Substring(detail.WhenProperty.IndexOf(":") + 1)
                    Dim opcoCode As String = CStr(Await propertyGetter(dataSource, "opco"))

                    ' When "opco" is empty, "opco_code" is read instead.
                    If String.IsNullOrEmpty(opcoCode) Then
                        opcoCode = CStr(Await propertyGetter(dataSource, "opco_code"))
                    End If

                    matches = (app.GetPsSystem().GetSystemOption(optionKey, opcoCode) = CStr(detail.WhenValue))
                Else
                    Dim strWhenValue As String = CStr(detail.WhenValue)

                    ' A "$get:Name" value compares against another property's value instead of a
                    ' literal.
                    If strWhenValue IsNot Nothing AndAlso strWhenValue.StartsWith("$get") Then
                        Dim property2 = strWhenValue.Split(":"c)(1)
                        strWhenValue = CStr(Await propertyGetter(dataSource, property2))
                    End If

                    Dim actualValue As String = CStr(Await propertyGetter(dataSource, detail.WhenProperty))
                    matches = (actualValue = strWhenValue)
                End If

                If matches Then
                    elseMatched = True

                    If Not detail.State.Visible Then
                        isVisible = False
                    End If

                    If Not detail.State.Enabled Then
                        isEnabled = False
                    End If
                End If
            Next
        Next

        Return New RibbonButtonState(isEnabled, isVisible)
    End Function
End Class


Public Class DoNothingDrilldown
    Inherits DataWindow.DrillDownService

    Public Overrides Sub DoDrillDown(ByVal row As Integer)
        ' do nothing
    End Sub

    Public Overrides Sub DoDrillDown(ByVal rows() As Integer)
        ' do nothing
    End Sub
End Class
