' Builds job rows and writes them into the Exchequer job-costing ledger through the Enterprise04
' toolkit. GetNewJobDataStore returns an updateable DataStore over zaccounts.exch_jc_job whose
' columns start with the database defaults. A row from such a store is passed by number to
' CreateJob or CreateOrUpdateJob, which look the job up by code and hand a new or locked record to
' UpdateJobFields to copy the columns and save. JobExists and GetNextJobCode use the same
' code-index lookup. Each public toolkit method opens its own per-company connection and
' disconnects it in Finally, so no connection is held between calls.
Imports WeldaVan.DataWindow
Imports WeldaVan.Database

Public Class JobFactory

  Private Const JOB_TABLE_PREFIX = "exch_jc_job_"
  ''' <summary>
  ''' Gives each call access to the connection factory that creates the per-company Exchequer
  ''' connection managers.
  ''' </summary>
  Public Property AppObject As App

  Public Sub New(ByVal appObject As WeldaVan.App)
    Me.AppObject = appObject
  End Sub

  ''' <summary>
  ''' The caller receives the DataStore itself, while the factory used to build it is disposed on
  ''' return.
  ''' </summary>
  Public Function GetNewJobDataStore() As WeldaVan.DataWindow.DataStore

    Using lo_factory As New WeldaVan.DataWindow.DataStoreFactory
      ' We load the data from the exch_jc_job table joined to the exch_jc_job_type table
      ' so that only jobs of a valid type are included.
      ' Next we need an updateable view for the base table exch_jc_job. This version doesn't have to 
      ' be backed by an actual queryable view, so we can use an updateable dw just to represent the data.
      Dim lo_report As DataStore = lo_factory.GenerateDataStoreBySql("SELECT exch_jc_job.* " _
        & "FROM zaccounts.exch_jc_job " _
        & "JOIN zaccounts.exch_jc_job_type " _
        & "ON exch_jc_job.type = exch_jc_job_type.code")
      lo_report.SetSqlSelect("SELECT * FROM zaccounts.exch_jc_job")
      lo_factory.MakeUpdateable(lo_report, "zaccounts", "exch_jc_job")

      ' Above we got the structure of the report but not the default values. Now
      ' for each column which has a default value we apply it as the "Initial" property in the DW.
      ' Note this operation only sets info in the DW object and not
      ' in the database, since that would be disastrous!
      Dim ls_sql As String = "SELECT cname, nulls, default_value " _
        & "FROM SYS.SYSCOLUMNS " _
        & "WHERE creator = 'ZACCOUNTS' " _
        & "AND tname = 'exch_jc_job' " _
        & "AND default_value IS NOT NULL"
      ' Reads the catalog entries for the ZACCOUNTS exch_jc_job columns that have a non-null
      ' default.
      Using lo_defaults As DataStore = lo_factory.GenerateDataStoreBySql(ls_sql)
        lo_defaults.Retrieve()
        ' DataStore rows are 1-based, so the loop runs from 1 to RowCount and does nothing when no
        ' column has a default.
        For i As Integer = 1 To lo_defaults.RowCount
          Dim ls_columnName As String = lo_defaults.GetItem(i, "cname").ToLower()
          Dim ls_defaultValue As String = lo_defaults.GetItem(i, "default_value")

          ' Like "'*'" matches values that already begin and end with a quote; a default of 0
          ' becomes '0', while 'N' is left as it is.
          If Not ls_defaultValue Like "'*'" Then
            ls_defaultValue = String.Format("'{0}'", ls_defaultValue)
          End If

          ' For column STATUS with default 0 this sends "exch_jc_job_status.Initial='0'", which
          ' matches the table_column naming that UpdateJobFields reads.
          lo_report.Modify(String.Format("{0}_{1}.Initial={2}", "exch_jc_job", ls_columnName, ls_defaultValue))
        Next
      End Using

      Return lo_report
    End Using
  End Function

  ''' <summary>
  ''' Returns True only when GetEqual returns 0, so not-found and any other nonzero status both give
  ''' False; Finally still disconnects after the Return.
  ''' </summary>
  Public Function JobExists(ByVal as_opco As String, ByVal as_jobCode As String) As Boolean
    Dim li_result As Integer
    Using lo_exchequerManager As ExchequerConnectionManager = Me.AppObject.GetConnectionFactory.GetConnectionManager(as_opco, ConnectionModule.EXCHEQUER)
      Using lo_connection As Transaction = New Transaction(Me.AppObject)
        Try
          lo_exchequerManager.Connect(lo_connection)
          With lo_exchequerManager.Toolkit.JobCosting.Job
            .Index = Enterprise04.TJobIndex.JobIdxCode
            li_result = .GetEqual(.BuildCodeIndex(as_jobCode))

            'Don't throw an error on job code not found.
            'li_result can be 0 which is success or 4 for record not found

            If li_result = 0 Then
              Return True
            Else
              Return False
            End If
          End With
        Finally
          If lo_exchequerManager IsNot Nothing Then lo_exchequerManager.Disconnect()
        End Try
      End Using
    End Using
  End Function

  ''' <summary>
  ''' Tries prefix1, prefix2, and so on, returning the first code whose lookup is nonzero; with JOB1
  ''' and JOB2 taken, prefix "JOB" gives "JOB3".
  ''' </summary>
  Public Function GetNextJobCode(ByVal as_opco As String, ByVal as_codePrefix As String) As String
    Dim li_result As Integer
    Using lo_exchequerManager As ExchequerConnectionManager = Me.AppObject.GetConnectionFactory.GetConnectionManager(as_opco, ConnectionModule.EXCHEQUER)
      Using lo_connection As Transaction = New Transaction(Me.AppObject)
        Try
          lo_exchequerManager.Connect(lo_connection)
          With lo_exchequerManager.Toolkit.JobCosting.Job
            .Index = Enterprise04.TJobIndex.JobIdxCode

            Dim ls_jobCode As String
            Dim li_counter As Integer = 0
            Do
              li_counter += 1
              ' A candidate longer than 10 characters returns Nothing; a 9-character prefix stops
              ' at counter 10, which makes an 11-character code.
              ls_jobCode = as_codePrefix & li_counter.ToString()

              'abort the looping if the prefix is too long to append the 1 to it
              If ls_jobCode.Length > 10 Then Return Nothing

              ' Any nonzero status, not only not-found, ends the loop and treats the code as free.
              li_result = .GetEqual(.BuildCodeIndex(ls_jobCode))
            Loop While (li_result = 0)

            Return ls_jobCode

          End With
        Finally
          If lo_exchequerManager IsNot Nothing Then lo_exchequerManager.Disconnect()
        End Try
      End Using
    End Using
  End Function

  ''' <summary>
  ''' The opco and job code come from the row itself, and the connection is opened for that opco.
  ''' </summary>
  Public Sub CreateJob(ByVal ao_report As DataStore, ByVal ai_row As Integer)
    Dim ls_opco As String = ao_report.GetItem(ai_row, "exch_jc_job_opco_code")
    Dim ls_jobCode As String = ao_report.GetItem(ai_row, "exch_jc_job_code")
    Using lo_exchequerManager As ExchequerConnectionManager = Me.AppObject.GetConnectionFactory.GetConnectionManager(ls_opco, ConnectionModule.EXCHEQUER)
      Using lo_connection As Transaction = New Transaction(Me.AppObject)
        Try
          lo_exchequerManager.Connect(lo_connection)
          With CType(lo_exchequerManager.Toolkit.JobCosting.Job, Enterprise04.IJob7)
            .Index = Enterprise04.TJobIndex.JobIdxCode
            ' Check for existing job, since GetEqual will set the cursor position to the found record
            If .GetEqual(.BuildCodeIndex(ls_jobCode)) = 0 Then
              Throw New InvalidOperationException("Cannot create job with duplicate code.")
            End If
            UpdateJobFields(lo_exchequerManager.Toolkit.JobCosting.Job.Add(), ao_report, ai_row)
          End With
        Finally
          If lo_exchequerManager IsNot Nothing Then lo_exchequerManager.Disconnect()
        End Try
      End Using
    End Using
  End Sub

  Public Sub CreateOrUpdateJob(ByVal ao_report As DataStore, ByVal ai_row As Integer)
    Dim ls_opco As String = ao_report.GetItem(ai_row, "exch_jc_job_opco_code")
    Dim ls_jobCode As String = ao_report.GetItem(ai_row, "exch_jc_job_code")
    Using lo_exchequerManager As ExchequerConnectionManager = Me.AppObject.GetConnectionFactory.GetConnectionManager(ls_opco, ConnectionModule.EXCHEQUER)
      Using lo_connection As Transaction = New Transaction(Me.AppObject)
        Try
          lo_exchequerManager.Connect(lo_connection)
          With CType(lo_exchequerManager.Toolkit.JobCosting.Job, Enterprise04.IJob7)
            .Index = Enterprise04.TJobIndex.JobIdxCode
            Dim li_result As Integer = .GetEqual(.BuildCodeIndex(ls_jobCode))
            ' Any nonzero lookup takes the Add path, while 0 updates the record that GetEqual has
            ' just positioned the cursor on.
            If li_result <> 0 Then
              ' Record not found; Get a brand new one.
              Dim lo_job As Enterprise04.IJob7 = lo_exchequerManager.Toolkit.JobCosting.Job.Add()
              UpdateJobFields(lo_job, ao_report, ai_row)
            Else
              ' Record found; Make the cursor lock the record for update.
              Dim lo_job = lo_exchequerManager.Toolkit.JobCosting.Job.Update()
              UpdateJobFields(lo_job, ao_report, ai_row)
            End If
          End With
        Finally
          If lo_exchequerManager IsNot Nothing Then lo_exchequerManager.Disconnect()
        End Try
      End Using
    End Using
  End Sub

  ''' <summary>
  ''' Copies one row into the toolkit record and saves it, throwing with the numeric code and its
  ''' text when Save returns nonzero.
  ''' </summary>
  Private Shared Sub UpdateJobFields(ByVal ao_job As Enterprise04.IJob7, ByVal ao_report As DataStore, ByVal ai_row As Integer)
    With ao_job
      ' Code and description are read directly, while the other text fields become Nothing when
      ' their cell is null.
      .jrCode = ao_report.GetItem(ai_row, "exch_jc_job_code")
      .jrDesc = ao_report.GetItem(ai_row, "exch_jc_job_description")
      .jrContact = GetItemOrNull(ao_report, ai_row, "exch_jc_job_contact")
      .jrManager = GetItemOrNull(ao_report, ai_row, "exch_jc_job_manager")
      .jrQSCode = GetItemOrNull(ao_report, ai_row, "exch_jc_job_qs_code")
      .jrParent = GetItemOrNull(ao_report, ai_row, "exch_jc_job_parent_code")
      .jrAltCode = GetItemOrNull(ao_report, ai_row, "exch_jc_job_alt_code")
      .jrJobType = GetItemOrNull(ao_report, ai_row, "exch_jc_job_type_code")
      .jrSORNumber = GetItemOrNull(ao_report, ai_row, "exch_jc_job_sor_number")

      ' The pledger code is preferred, the sledger code is used only when pledger is null, and
      ' Nothing is used when both are null.
      Dim ls_acCode As String = GetItemOrNull(ao_report, ai_row, "exch_jc_job_pledger_code")
      If ls_acCode Is Nothing Then
        ls_acCode = GetItemOrNull(ao_report, ai_row, "exch_jc_job_sledger_code")
      End If
      .jrAcCode = ls_acCode

      .jrUserField1 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf1")
      .jrUserField2 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf2")
      .jrUserField3 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf3")
      .jrUserField4 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf4")
      .jrUserField5 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf5")
      .jrUserField6 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf6")
      .jrUserField7 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf7")
      .jrUserField8 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf8")
      .jrUserField9 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf9")
      .jrUserField10 = GetItemOrNull(ao_report, ai_row, "exch_jc_job_udf10")

      ' These fields require conversion
      .jrType = Convert.ToInt32(ao_report.GetItemDecimal(ai_row, "exch_jc_job_type"))
      .jrCompleted = (ao_report.GetItemDecimal(ai_row, "exch_jc_job_completed") = 1)
      .jrChargeType = Convert.ToInt32(ao_report.GetItemDecimal(ai_row, "exch_jc_job_charge_type"))
      .jrStatus = Convert.ToInt32(ao_report.GetItemDecimal(ai_row, "exch_jc_job_status"))

      ' These fields require formatting
      Dim ld_startDate As Date? = GetItemDateOrNull(ao_report, ai_row, "exch_jc_job_start_date")
      If ld_startDate Is Nothing Then
        ld_startDate = Date.Today
      End If
      .jrStartDate = ld_startDate.Value.ToString("yyyyMMdd")


      Dim ld_endDate As Date? = GetItemDateOrNull(ao_report, ai_row, "exch_jc_job_end_date")
      ' Null end dates are sent as Nothing rather than defaulted.
      If ld_endDate Is Nothing Then
        .jrEndDate = Nothing
      Else
        .jrEndDate = ld_endDate.Value.ToString("yyyyMMdd")
      End If

      Dim ld_reviseEndDate As Date? = GetItemDateOrNull(ao_report, ai_row, "exch_jc_job_revised_end_date")
      If ld_reviseEndDate Is Nothing Then
        .jrRevisedEndDate = Nothing
      Else
        .jrRevisedEndDate = ld_reviseEndDate.Value.ToString("yyyyMMdd")
      End If

      ' The stored price is scaled by 10 to the power of quotedcurrdec, so 12345 with 2 decimals
      ' becomes 123.45.
      Dim ad_quotedPrice As Decimal? = GetItemDecimalOrNull(ao_report, ai_row, "exch_jc_job_quoted_price")
      Dim ac_quotedCurrDec As Integer? = Nothing
      If ad_quotedPrice IsNot Nothing Then
        ac_quotedCurrDec = GetItemIntegerOrNull(ao_report, ai_row, "exch_jc_job_quotedcurrdec")
        If ac_quotedCurrDec IsNot Nothing Then
          Dim ld_convertedAmount As Double? = ad_quotedPrice / Math.Pow(10, ac_quotedCurrDec.Value)
          ad_quotedPrice = ld_convertedAmount
        End If
      End If

      ' If the price is present but the decimal count is null, jrQuotePrice is left unset.
      If ad_quotedPrice IsNot Nothing AndAlso ac_quotedCurrDec IsNot Nothing Then
        ' We cannot assign a null value to IJob7.jrQuotePrice,
        ' but must only assign an actual value if the original value was not null.
        .jrQuotePrice = Convert.ToDouble(ad_quotedPrice.Value)
      End If

      ' A nonzero Save result is turned into text by GetIJobSaveMessage for the exception.
      Dim li_result As Integer = .Save()
      If li_result <> 0 Then
        Throw New InvalidOperationException("Unable to create job in Exchequer. Error: " & li_result.ToString() & " - " & GetIJobSaveMessage(li_result))
      End If
    End With
  End Sub

  ''' <summary>
  ''' Unknown codes fall to Case Else, which embeds the number, so the message is never empty.
  ''' </summary>
  Private Shared Function GetIJobSaveMessage(ByVal returnValue As Integer) As String
    Select Case returnValue
      Case 0 : Return "Record successfully store"
      Case 2 : Return "Database corrupt, unable to store record"
      Case 4 : Return "Update not possible as original version of record not found"
      Case 5 : Return "Duplicate Nominal code exists, record not stored"
      Case 30000 : Return "Invalid storage code, ie must be B_Insert or B_Update"
      Case 30001 : Return "Job Type is changed during editing which is not allowed"
      Case 30002 : Return "Parent Job Category is changed during editing which is not allowed"
      Case 30003 : Return "Empty Job Code"
      Case 30004 : Return "Invalid Job Type, must be K,J"
      Case 30005 : Return "Invalid Currency Code"
      Case 30006 : Return "Invalid Job Parent Code"
      Case 30007 : Return "Invalid VAT Code"
      Case 30008 : Return "Invalid Customer Code"
      Case 30009 : Return "Invalid Start Date"
      Case 30010 : Return "Invalid End Date"
      Case 30011 : Return "Invalid Revised Date"
      Case 30012 : Return "Invalid Job Analysis/Type Code"
      Case Else
        Return String.Format("Unexpected IJob.Save() return value: {0}", returnValue)
    End Select
  End Function

  ''' <summary>
  ''' Returns Nothing for a null cell, so callers such as the account-code fallback can tell a
  ''' missing value from text.
  ''' </summary>
  Private Shared Function GetItemOrNull(ByVal ao_report As DataStore, ByVal ai_row As Integer, ByVal as_column As String) As String
    If ao_report.IsItemNull(ai_row, as_column) Then
      Return Nothing
    Else
      Return ao_report.GetItem(ai_row, as_column)
    End If
  End Function

  Private Shared Function GetItemIntegerOrNull(ByVal ao_report As DataStore, ByVal ai_row As Integer, ByVal as_column As String) As Integer?
    If ao_report.IsItemNull(ai_row, as_column) Then
      Return Nothing
    Else
      ' Reads the value as a decimal and rounds it with Convert.ToInt32, in the same way as the
      ' conversions in UpdateJobFields.
      Return Convert.ToInt32(ao_report.GetItemDecimal(ai_row, as_column))
    End If
  End Function

  Private Shared Function GetItemDecimalOrNull(ByVal ao_report As DataStore, ByVal ai_row As Integer, ByVal as_column As String) As Decimal?
    If ao_report.IsItemNull(ai_row, as_column) Then
      Return Nothing
    Else
      Return ao_report.GetItemDecimal(ai_row, as_column)
    End If
  End Function

  ''' <summary>
  ''' Dates are wrapped as nullable so callers can choose their own default, as the start date does
  ''' with today.
  ''' </summary>
  Private Shared Function GetItemDateOrNull(ByVal ao_report As DataStore, ByVal ai_row As Integer, ByVal as_column As String) As Date?
    If ao_report.IsItemNull(ai_row, as_column) Then
      Return Nothing
    Else
      Return ao_report.GetItemDateTime(ai_row, as_column)
    End If
  End Function
End Class
