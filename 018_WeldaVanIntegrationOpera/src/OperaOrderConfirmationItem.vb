' Runs one batch pass that confirms pending quotes as sales orders in Opera. Start first reads,
' over one database connection, the eligible quote numbers for the operating company, the Opera
' connection string and two admin options. It then hands each quote to a single
' SalesOrderConfirmation, with CheckUpdateInternalOrderNumbers supplying order and document
' numbers first when internal numbering is on. Progress flows through the Status property, whose
' StatusUpdated event drives the matching control. Per-quote failures go to ScheduleItem and
' whole-run failures to OnError.
Imports WeldaVan.Database
Imports WeldaVan.Core
Imports WeldaVan.CoreUI
Imports WeldaVan.Integration.Opera.ODataExceptions

Public Class OperaOrderConfirmationItem
    Inherits BatchIntegrationItem

    ''' <summary>
    ''' Passed on to the SalesOrderConfirmation that Start creates.
    ''' </summary>
    Private _integrationExtension As IntegrationExtension

    Public Sub New(ByVal appObject As App, ByVal integrationExtension As IntegrationExtension)
        MyBase.New(appObject)
        Me._integrationExtension = integrationExtension

    End Sub

    Public Overrides Sub Start()
        Dim quoteNumbers As List(Of Integer)
        Dim sql As String
        Dim connectionString As String = ""
        Dim useInternalOrderNumber As String = ""
        Dim altcustomer As String = ""
        Dim confirmationSender As SalesOrderConfirmation

        Try
            UpdateStatus("Loading quotes...")

            quoteNumbers = New List(Of Integer)

            ' One connection serves all four setup queries and is closed before any quote is
            ' confirmed.
            Using adoManager As ConnectionManager = MyBase.AppObject.GetConnectionFactory.GetConnectionManager
                ' Eligible quotes have status 'A', are temporary orders, are not on hold, have no
                ' plugin hold and match the operating company.
                sql = "SELECT quoteno " & _
                       "FROM dba.quotehdr " & _
                       "WHERE statusflag = 'A' " & _
                            "AND temporder = 1 " & _
                            "AND onhold = 0 " & _
                            "AND pluginonhold IS NULL " & _
                            "and opco_code = ?;"
                Using adoReader As IDataReader = adoManager.ExecuteReader(sql, Me.OperatingCompany)
                    While adoReader.Read
                        quoteNumbers.Add(adoReader.GetInt32(0))
                    End While
                End Using

                ' Only the first Opera connection whose parameters are not commented out with a
                ' leading '#' is used; finding none aborts the whole run through the outer Catch.
                sql = "SELECT parameters " & _
                      "FROM dba.system_dbconnections " & _
                           "JOIN dba.system_moduleconnections " & _
                                "ON system_dbconnections.connection_name = system_moduleconnections.connection_name " & _
                      "WHERE parameters NOT LIKE '#%' " & _
                           "AND dbsystem = 'operaii' " & _
                           "AND opco = ?;"
                Using adoReader As IDataReader = adoManager.ExecuteReader(sql, Me.OperatingCompany)
                    If adoReader.Read Then
                        connectionString = adoReader.GetString(0)
                    Else
                        Throw New Exception("Unable to find valid opera connection for operating company " & Me.OperatingCompany)
                    End If
                End Using

                ' The option must return a row, or the run aborts; its text decides whether the
                ' internal-numbering step below runs.
                sql = "SELECT ""DBA"".""admin_get_option""('Use internal numbering for online orders', ?) FROM sys.dummy"
                Using adoReader As IDataReader = adoManager.ExecuteReader(sql, Me.OperatingCompany)
                    If adoReader.Read Then
                        useInternalOrderNumber = adoReader.GetString(0)
                    Else
                        Throw New Exception("Unable to find Option for operating company " & Me.OperatingCompany)
                    End If
                End Using

                ' Optional: a missing row or NULL leaves altcustomer empty rather than failing.
                sql = "SELECT ""DBA"".""admin_get_option""('sopfactory temp customer name', ?) FROM sys.dummy"
                Using adoReader As IDataReader = adoManager.ExecuteReader(sql, Me.OperatingCompany)
                    If adoReader.Read AndAlso Not adoReader.IsDBNull(0) Then
                        altcustomer = adoReader.GetString(0)
                    End If
                End Using

            End Using

            UpdateStatus(quoteNumbers.Count & " quote(s) to confirm")

            confirmationSender = New SalesOrderConfirmation(connectionString, _integrationExtension, Me.AppObject)
            ' Each quote has its own Try, so one failure is recorded and the loop moves on to the
            ' next.
            For quoteIndex As Integer = 0 To quoteNumbers.Count - 1
                Dim quoteNumber As Integer = quoteNumbers(quoteIndex)
                Try
                    UpdateStatus("Confirming quote " & quoteNumber & " (" & (quoteIndex + 1) & "/" & quoteNumbers.Count & ")")
                    ' The string option is compared numerically, so a value such as "1" turns
                    ' internal numbering on.
                    If useInternalOrderNumber = 1 Then
                        Dim spinTask As Task(Of String)
                        ' Both numbers are resolved before the fix call;
                        ' CheckUpdateInternalOrderNumbers returns an empty string when it keeps an
                        ' existing order number.
                        Dim orderNumber = CheckUpdateInternalOrderNumbers(quoteNumber, "ordernumber")
                        Dim documentref = CheckUpdateInternalOrderNumbers(quoteNumber, "documentref")
                        spinTask = confirmationSender.FixInternalOrderNumber(quoteNumber, orderNumber, documentref)
                        ' Result blocks until the task ends; an exception inside the task surfaces
                        ' here wrapped and lands in the per-quote Catch.
                        Dim spinResult As String = spinTask.Result
                        ' A failed fix is recorded and reported, but the quote still goes on to
                        ' confirmation below.
                        If spinResult <> "Success" Then
                            MyBase.ScheduleItem.HandleOrderConfirmationFailure(quoteNumber, spinResult)
                            MyBase.OnError(New Exception(spinResult))
                        End If
                    End If

                    Dim confirmationTask As Task(Of String)
                    confirmationTask = confirmationSender.ConfirmOrder(quoteNumber)
                    Dim confirmationResult As String = confirmationTask.Result
                    ' Any result other than the exact text "Success" counts as a failure, recorded
                    ' against the quote and reported.
                    If confirmationResult <> "Success" Then
                        MyBase.ScheduleItem.HandleOrderConfirmationFailure(quoteNumber, confirmationResult)
                        MyBase.OnError(New Exception(confirmationResult))
                    End If


                Catch ex As Exception
                    ' Exceptions, including task failures, are recorded against this quote without
                    ' stopping the batch.
                    MyBase.ScheduleItem.HandleOrderConfirmationFailure(quoteNumber, ex)
                End Try
            Next

            UpdateStatus("Finished")
            ' The count covers every loaded quote, including those that failed.
            MyBase.OnMessage(String.Format("Processed {0} orders.", quoteNumbers.Count))

        Catch ex As Exception
            ' Reports the inner exception when there is one, so a wrapped cause is shown instead
            ' of its wrapper.
            If ex.InnerException IsNot Nothing Then
                MyBase.OnError(ex.InnerException)
            Else
                MyBase.OnError(ex)
            End If
            UpdateStatus("Failed")
            MyBase.OnMessage("Failed processing orders.")

        End Try

    End Sub

    ''' <summary>
    ''' If a quote does not have an internal order number or document reference it will be given the next available number
    ''' </summary>
    ''' <param name="fieldname">ordernumber or documentref</param>
    Private Function CheckUpdateInternalOrderNumbers(ByVal quote As Integer, ByVal fieldname As String) As String
        ' Returns only a newly generated number; when generation is skipped the result is an empty
        ' string, not the stored value.
        Dim quoteOrderNumber As String
        Dim newOrderNumber As String = ""
        Dim numberType As String = ""
        Dim primaryKey As String = ""

        Using adoManager As ConnectionManager = MyBase.AppObject.GetConnectionFactory.GetConnectionManager
            ' fieldname goes straight into the SQL text, so it must be a quotehdr column; ISNULL
            ' turns a NULL column into empty text so GetString does not fail.
            Dim sql As String = "SELECT ISNULL(" + fieldname + ",'') FROM dba.quotehdr WHERE quoteno = ?"
            Using adoReader As IDataReader = adoManager.ExecuteReader(sql, quote)
                If adoReader.Read Then
                    quoteOrderNumber = adoReader.GetString(0)
                Else
                    Throw New Exception("Unable to find Internal " + fieldname + " Number for quote " & quote)
                End If
            End Using

            ' documentref is regenerated every time; ordernumber only when the quote has none.
            If String.IsNullOrEmpty(quoteOrderNumber) Or (fieldname = "documentref") Then
                If fieldname = "ordernumber" Then
                    numberType = "order"
                    primaryKey = "salestrans.inv_orderno"
                Else
                    numberType = "transaction"
                    primaryKey = "salestrans.inv_document"
                End If
                ' Reads the internal number format option and the next key from getnextprimary for
                ' the chosen salestrans column; the quotehdr filter yields a row only if the quote
                ' exists.
                sql = "select (select ""value"" from dba.""options"" where ""option"" = 'Internal " & numberType & " number format'), getnextprimary('" & primaryKey & "') FROM dba.quotehdr WHERE quoteno = ?"
                Using adoReader As IDataReader = adoManager.ExecuteReader(sql, quote)
                    If adoReader.Read Then
                        Dim numberFormat As String = If(adoReader.IsDBNull(0), "", adoReader.GetString(0))
                        Dim nextNumber As String = Convert.ToString(adoReader.GetValue(1))
                        Dim prefix As String = ""
                        ' Leading format characters beyond the number's length become the prefix:
                        ' format "SO000000" (8) and next number "1234" (4) give "SO00" and the
                        ' result "SO001234". If the format is no longer than the number, the
                        ' number is used bare.
                        If numberFormat.Length > nextNumber.Length Then
                            prefix = numberFormat.Substring(0, numberFormat.Length - nextNumber.Length)
                        End If
                        newOrderNumber = prefix & nextNumber
                    Else
                        Throw New Exception("Unable to generate new Internal " & numberType & " Number for quote " & quote)
                    End If
                End Using
            End If
        End Using

        Return newOrderNumber

    End Function

    Private Sub UpdateStatus(ByVal status As String)
        Me.Status = status
    End Sub

    Public Event StatusUpdated As EventHandler

    Private _status As String
    ''' <summary>
    ''' Every assignment raises StatusUpdated on the calling thread, even when the text is
    ''' unchanged; listeners must move to the UI thread themselves.
    ''' </summary>
    Public Property Status As String
        Get
            Return Me._status
        End Get
        Set(value As String)
            Me._status = value
            RaiseEvent StatusUpdated(Me, EventArgs.Empty)
        End Set
    End Property

    Public Overrides Function GetTitle() As String
        Return "Order Confirmation"
    End Function

    ''' <summary>
    ''' Supplies the control that shows this item's status.
    ''' </summary>
    Protected Overrides Function GetNewVisualComponent() As IntegrationItemControl
        Return New OperaOrderConfirmationControl
    End Function

End Class
