' Builds the HTML pieces of a status email from live memory readings and from ODBC queries whose
' SQL text comes from the project resources. GetSubject measures physical memory and stores the
' warning and critical results in the shared ServiceRobustness flags. GetRamUsage later reads
' those flags to colour its line, so the colour follows the last GetSubject call and not its own
' reading. GetRunSummary reports problems through its ByRef flag, the same kind of value
' GetRunsTable takes as ab_hadErrors to redden late rows and add a warning heading. Each fragment
' is built with XML literals, so values embedded through <%= %> are escaped, and each is returned
' as a string for the caller to join.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Net.Mail

Public Class EmailBuilder

    Public Shared Function GetSubject(ByVal as_subject As String, ByVal ao_config As MonitorConfig) As String
        Dim totalMemory As ULong = My.Computer.Info.TotalPhysicalMemory
        Dim availableMemory As ULong = My.Computer.Info.AvailablePhysicalMemory
        ' Used memory is total minus available, both in bytes. Both thresholds receive the same
        ' used and total pair.
        Dim usedram As ULong = totalMemory - availableMemory

        ' These shared flags outlive the call, and GetRamUsage reads them instead of testing the
        ' thresholds again.
        ServiceRobustness.IsWarning = ao_config.MemoryWarning.IsOverThreshold(usedram, totalMemory)
        ServiceRobustness.IsCritical = ao_config.MemoryCritical.IsOverThreshold(usedram, totalMemory)

        ' Critical is checked first, so when both thresholds are exceeded only the stronger tag is
        ' appended; for example "Daily report" becomes "Daily report - Memory CRITICAL".
        If ServiceRobustness.IsCritical Then
            as_subject += " - Memory CRITICAL"
        ElseIf ServiceRobustness.IsWarning Then
            as_subject += " - Memory Warning"
        End If

        Return as_subject
    End Function

    Public Shared Function GetRunsTable(ByVal ao_connection As OdbcConnection, ByVal ab_hadErrors As Boolean) As String
        ' The connection must already be open for ExecuteReader. The column names read below
        ' (runstatus, start, end, errorcount and the rest) must match what the ScheduleRunSQL
        ' resource returns.
        Using command = New OdbcCommand(My.Resources.ScheduleRunSQL, ao_connection)
            Using reader = command.ExecuteReader
                Dim output = ""

                ' With no rows only the h3 line is returned, without the report title, and without
                ' the error heading even when ab_hadErrors is set.
                If Not reader.HasRows Then
                    output = "<h3>No schedules run in the last 12 hours</h3>"
                Else
                    ' {ROWS} is a text placeholder. The literal is rendered to a string once, and
                    ' the rows are spliced in later by string replacement.
                    Dim table = <table cellspacing="10">
                                    <thead>
                                        <tr style="border-bottom: 1px solid black; font-weight: bold">
                                            <td>Schedule ID</td>
                                            <td>Schedule Name</td>
                                            <td>Extension Name</td>
                                            <td>Run ID</td>
                                            <td>Start</td>
                                            <td>End</td>
                                            <td>Errors</td>
                                            <td>Status</td>
                                        </tr>
                                    </thead>
                                    <tbody>
                                         {ROWS}
                                     </tbody>
                                </table>

                    output = table.ToString()

                    While reader.Read()
                        Dim state = reader("runstatus").ToString.ToLower
                        Dim isLate As Boolean

                        ' A run is late when it took, or has so far taken, more than 3 hours.
                        ' Completed runs ("c", compared in lower case) use end minus start, so
                        ' 01:00 to 04:30 is 3.5 hours and late; other runs use now minus start.
                        ' Dates are parsed from the column text, so an empty or unparsable value
                        ' throws out of the method.
                        If state = "c" Then
                            isLate = DateTime.Parse(reader("end").ToString).Subtract(DateTime.Parse(reader("start").ToString)).TotalHours > 3
                        Else
                            isLate = DateTime.Now.Subtract(DateTime.Parse(reader("start").ToString)).TotalHours > 3
                        End If

                        ' errorcount is converted implicitly to Integer, so a null value fails
                        ' here and the exception leaves the method.
                        Dim errors As Integer = reader("errorcount")

                        ' Each row replaces the placeholder with itself followed by a fresh
                        ' {ROWS}, so rows keep query order and the marker stays at the end.
                        ' AndAlso binds tighter than OrElse, so a row turns red when it has
                        ' errors, or when it is late and ab_hadErrors is set.
                        output = output.Replace("{ROWS}", <tr style=<%= If(ab_hadErrors AndAlso isLate OrElse errors > 0, "color:red", "") %>>
                                                              <td><%= reader("scheduleid").ToString %></td>
                                                              <td><%= reader("schedulename").ToString %></td>
                                                              <td><%= reader("extension").ToString %></td>
                                                              <td><%= reader("runid").ToString %></td>
                                                              <td><%= reader("start").ToString %></td>
                                                              <td><%= reader("end").ToString %></td>
                                                              <td><%= errors.ToString %></td>
                                                              <td><%= If(state = "c", "Completed", "Not completed") + If(errors > 0, " with errors", "") %></td>
                                                          </tr>.ToString & "{ROWS}")

                    End While

                    ' Drops the marker left behind after the last row.
                    output = output.Replace("{ROWS}", "")

                    ' The error heading goes above the table, and the report title is then put
                    ' above both.
                    If ab_hadErrors Then output = "<h2 style=""color:red"">Potential Automation Manager schedule errors detected in the last 12h</h2>" & Environment.NewLine & output
                    output = "<h1>Automation Monitor Run Report</h1>" & Environment.NewLine & Environment.NewLine & output
                End If

                Return output
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns one div with used and total memory in GB and the percentage. Any exception raised
    ''' while building it is turned into a plain message, so nothing propagates to the caller.
    ''' </summary>
    Public Shared Function GetRamUsage() As String
        Try
            Dim totalMemory As ULong = My.Computer.Info.TotalPhysicalMemory
            Dim availableMemory As ULong = My.Computer.Info.AvailablePhysicalMemory
            Dim usedram As ULong = totalMemory - availableMemory

            Dim csscolor = ""
            Dim message = ""
            ' Call GetSubject first so that these flags match the reading taken here.
            If ServiceRobustness.IsCritical Then
                message = " CRITICAL"
                csscolor = "color: red; font-weight: bold"
            ElseIf ServiceRobustness.IsWarning Then
                message = " warning"
                csscolor = "color: orange; font-weight: bold"
            End If

            ' ULong divided by ULong gives a Double, and CInt rounds half to even; for example 6
            ' GB used of 16 GB gives 37.5, shown as 38%.
            Dim perc = CInt((usedram / totalMemory) * 100)

            Return <div style=<%= csscolor %>>
                       Memory usage <%= message %>: <%= Threshold.BytesToGBs(usedram).ToString %>/<%= Threshold.BytesToGBs(totalMemory).ToString %> GB (<%= perc %>%)
                   </div>.ToString
        Catch ex As Exception
            Return "Could not load RAM info (" & ex.Message & ")"
        End Try
    End Function

    ''' <summary>
    ''' Groups rows into one block per opco code and, inside that, one block per schedule. Only a
    ''' change between consecutive rows starts a new block, so the query must return rows ordered by
    ''' opco and then by schedule. ao_hadErrors is only ever set to True here (late or slow runs, or
    ''' a failing row) and never cleared, so otherwise the caller's value is kept.
    ''' </summary>
    Public Shared Function GetRunSummary(ByVal ao_connection As OdbcConnection, ByVal ao_profile As MonitorProfile, ByRef ao_hadErrors As Boolean) As String
        Using command = New OdbcCommand(My.Resources.RunSummarySQL, ao_connection)
            Using reader = command.ExecuteReader
                ' An empty result gives an empty string, with no heading.
                If Not reader.HasRows Then
                    Return ""
                End If

                Dim output = <h3>Run status for <%= DateTime.Now.ToString %></h3>.ToString
                Dim opco = ""
                Dim scheduleid = -1
                Dim ls_opcoTemplate as String = ""
                Dim ls_schedTemplate as String = ""
                ' ls_opcoTemplate holds the open opco block with a {RUNS} marker, and
                ' ls_schedTemplate holds the open schedule block with {LAST} and {CURRENT}
                ' markers. Neither reaches output until the opco changes or the loop ends.
                Dim lb_isLast As Boolean = True

                While reader.Read
                    Try
                        Dim ls_opco As String = reader("opco_code")

                        ' On a new opco, the finished previous block is appended with its pending
                        ' schedule filling {RUNS}. On the first row ls_opcoTemplate is empty, so
                        ' nothing is added.
                        If ls_opco <> opco Then
                            opco = ls_opco
                            output &= ls_opcoTemplate.Replace("{RUNS}", ls_schedTemplate)
                            ls_schedTemplate = ""

                            ls_opcoTemplate = <div>
                                                  <h2><%= ao_profile.GetOpcoDescription(ls_opco) %> (<%= ls_opco %>)</h2>
                                                  <div>{RUNS}</div>
                                              </div>.ToString
                        End If

                        Dim ll_scheduleid As Integer = reader("scheduleid")
                        Dim ls_schedname As String = reader("displayname")
                        Dim lo_extension As Object = reader("extension")
                        ' A null extension is shown as <Unknown>, and the XML literal escapes its
                        ' angle brackets.
                        Dim ls_extension As String = If(IsDBNull(lo_extension), "<Unknown>", lo_extension.ToString)
                        Dim ls_time As String = ""
                        Dim ldt_time As DateTime = DateTime.MinValue
                        ' An empty or unparsable end time leaves ls_time empty, and the state
                        ' messages below treat that as having no date.
                        Try
                            ldt_time = DateTime.Parse(reader("endtime"))
                            ls_time = ldt_time.ToString("dd MMM yyyy 'at' HH:mm")
                        Catch ex As Exception
                            'Ignore any errors due to empty dates
                        End Try
                        Dim ls_state As String = reader("state")

                        ' On a new schedule, the previous schedule's HTML moves into the opco
                        ' block ahead of a fresh {RUNS} marker, which keeps schedules in row
                        ' order. A schedule's first row fills {LAST} and later rows target
                        ' {CURRENT}. That marker is gone after the second row, so a third row
                        ' changes nothing.
                        If ll_scheduleid <> scheduleid Then
                            scheduleid = ll_scheduleid
                            ls_opcoTemplate = ls_opcoTemplate.Replace("{RUNS}", ls_schedTemplate & "{RUNS}")

                            ls_schedTemplate = <div>
                                                      <b>Schedule <%= ls_schedname %> (<%= ll_scheduleid %>) <%= ls_extension %></b>
                                                      <ul style="margin-top: 3px; margin-bottom: 3px">
                                                          <li>{LAST}</li>
                                                          <li>{CURRENT}</li>
                                                      </ul>
                                                  </div>.ToString
                            lb_isLast = True
                        Else
                            lb_isLast = False
                        End If

                        Dim ls_templateItem As String = If(lb_isLast, "{LAST}", "{CURRENT}")
                        Dim ls_content As String = ""

                        ' Any state other than these five leaves ls_content empty, so the marker
                        ' is replaced with nothing. LATE and SLOW flag the run as having errors.
                        Select Case ls_state
                            Case "DONE"
                                If ls_time = "" Then
                                    ls_content &= "Schedule has never completed"
                                Else
                                    ls_content &= "Last run completed on {TIME}"
                                End If

                            Case "LATE"
                                If ls_time = "" Then
                                    ls_content &= "<span style='color:red'>Schedule is not set to run on any days, if this is correct it should be disabled</span>"
                                Else
                                    ls_content &= "<span style='color:red'>Next run is currently late, it was expected to start on {TIME}</span>"
                                End If

                                ao_hadErrors = True
                            Case "NEXT"
                                If ls_time = "" Then
                                    ls_content &= "<span style='color:red'>Schedule is not set to run on any days, if this is correct it should be disabled</span>"
                                Else
                                    ls_content &= "Next run is scheduled to start on {TIME}"
                                End If
                            Case "SLOW"
                                ls_content &= "<span style='color:red'>Current run is taking longer than expected, it was estimated to complete on {TIME}</span>"
                                ao_hadErrors = True
                            Case "EXPT"
                                If ls_time = "" Then
                                    ls_content &= "Schedule has started"
                                Else
                                    ' With a date, "was" is used when the estimated completion has
                                    ' already passed; an estimate of 10:00 read at 11:00 gives
                                    ' "was".
                                    ls_content &= "Current run " & If(ldt_time < DateTime.Now, "was", "is") & " estimated to complete on {TIME}"
                                End If
                        End Select

                        ' {TIME} is filled in after the message is chosen, so every message uses
                        ' the same "dd MMM yyyy at HH:mm" text.
                        ls_schedTemplate = ls_schedTemplate.Replace(ls_templateItem, ls_content.Replace("{TIME}", ls_time))
                    Catch ex As Exception
                        ' A failing row goes straight into output as a red list item, so it
                        ' appears ahead of the opco block still being built. The row's id and name
                        ' are read again, and if that also fails a generic message with the first
                        ' exception is used. The full exception then goes to the event log.
                        ao_hadErrors = True

                        Try
                            Dim ll_scheduleid As Integer = reader("scheduleid")
                            Dim ls_schedname As String = reader("displayname")
                            output &= "<li style='color:red'>Error loading information for " & ls_schedname & " (" & ll_scheduleid & ") - " & ex.Message & "</li>"
                        Catch ex2 As Exception
                            output &= "<li style='color:red'>Error loading summary information - " & ex.Message & "</li>"
                        End Try

                        Logger.LogEvent("Error loading missing and late runs: " & ex.ToString(), EventLogEntryType.Error, 1)
                    End Try
                End While

                ' Flushes the last opco block with its last schedule, since the loop only flushes
                ' when the opco changes.
                output &= ls_opcoTemplate.Replace("{RUNS}", ls_schedTemplate)

                Return output
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds a two-column table of names and versions. The fixed executables come first, then one
    ''' row per version found for the import library, then rows for each extension listed by
    ''' ExtensionsSQL. VersionInfo.ResetDLLs runs before any lookup.
    ''' </summary>
    Public Shared Function GetComponentVersions(ByVal ao_connection As OdbcConnection) As String
        VersionInfo.ResetDLLs()

        Dim ls_components As String = "<h4>Component versions</h4><table cellspacing=""10""><tbody>"
        Dim ls_commonFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) & "\WeldaVan Shared"

        Dim ls_row As String = "<tr><td>{0}</td><td>{1}</td></tr>"
        ls_components &= String.Format(ls_row, "ZalbeZa.exe", VersionInfo.FromAppPaths("ZalbeZa.exe"))
        ls_components &= String.Format(ls_row, "AutomationMonitor.exe", VersionInfo.FromAppPaths("AutomationMonitor.exe"))
        ls_components &= String.Format(ls_row, "Integration.exe", VersionInfo.FromPath(ls_commonFiles & "\Automation\Manager\Integration.exe"))
        ' FromGAC32 may yield several versions, each getting its own row, or none, giving no row.
        For Each ls_version As String In VersionInfo.FromGAC32("WeldaVan.Import.dll")
            ls_components &= String.Format(ls_row, "WeldaVan.Import.dll", ls_version)
        Next

        ls_components &= "<tr><td colspan=""2""><b>Extensions</b></td></tr>"

        ' Only the extension query is guarded here. Its failure becomes an error row and the table
        ' is still closed, while failures in the fixed lookups above propagate to the caller.
        Try
            Using command = New OdbcCommand(My.Resources.ExtensionsSQL, ao_connection)
                Using reader = command.ExecuteReader
                    If Not reader.HasRows Then
                        ls_components &= "<tr><td colspan=""2"">No extensions found</td></tr>"
                    Else
                        While reader.Read
                            Dim ls_name As String = reader("description").ToString
                            For Each ls_version In VersionInfo.FromExtension(reader("initobject").ToString)
                                ' Nothing entries are skipped, so an extension whose lookups all
                                ' return Nothing gets no row.
                                If ls_version Is Nothing Then Continue For
                                ls_components &= String.Format(ls_row, reader("description"), ls_version)
                            Next
                        End While
                    End If
                End Using
            End Using
        Catch ex As Exception
            ls_components &= "<tr><td colspan=""2"">Error loading extensions:<br/>" & ex.Message & "</td></tr>"
        End Try

        ls_components &= "</tbody></table>"

        Return ls_components
    End Function

    ''' <summary>
    ''' Shows both configured thresholds using their own ToString text, escaped by the XML literal.
    ''' </summary>
    Public Shared Function GetMemoryThresholds(ByVal ao_config As MonitorConfig) As String
        Return <div>
                    Memory warning threshold: <%= ao_config.MemoryWarning.ToString %>
                   <br/>
                    Memory critical threshold: <%= ao_config.MemoryCritical.ToString %>
               </div>.ToString
    End Function
End Class
