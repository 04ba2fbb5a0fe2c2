Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Database
Imports System.Data.OleDb

Public Class OperaNominal
    Inherits OperaImportItem

    ''' <summary>
    ''' GetColumns splits this list on commas. The select in LoadSource spells out the same names
    ''' separately, so a change to one needs the same change to the other.
    ''' </summary>
    Const columns As String = "nt_acnt,nt_cntr,nt_type,nt_subt,nt_jrnl,nt_ref,nt_inp,nt_trtype,nt_cmnt,nt_trnref,nt_entr,nt_value,nt_year,nt_period,nt_rvrse,nt_prevyr,nt_consol,nt_fcurr,nt_fvalue,nt_fcrate,nt_fcmult,nt_fcdec,nt_srcco,nt_cdesc,id,nt_project,nt_job,nt_posttyp,nt_pstgrp,nt_pstid,nt_srcnlid,nt_recurr,nt_perpost,nt_rectify,nt_recjrnl,nt_vatanal,nt_distrib"
    Public Sub New(appObject As WeldaVan.App)
        MyBase.New(appObject)
        MyBase.PerformCataloguePriorityChecks = False
    End Sub

    Public Overrides Function GetNewSourceReport() As DataStore
        Return GetSourceDataStoreFactory().GetUpdateableReport("zaccounts.opera_ntran", GetColumns(False))
    End Function

    Public Overrides Function GetNewTargetReport() As DataStore
        Return GetSourceDataStoreFactory().GetUpdateableReport("zaccounts.opera_ntran", GetColumns(True))
    End Function

    Public Overrides Function LoadSource() As Long

        Dim connectionString = GetSourceAppObject().GetConnectionFactory().GetConnectionManager(OperatingCompany, ConnectionModule.Nominal).GetConnectionString()
        Dim dt As DataTable = New DataTable()
        Using remoteConn As New OleDbConnection(connectionString)
            remoteConn.Open()
            Dim sql = "select nt_acnt,nt_cntr,nt_type,nt_subt,nt_jrnl,nt_ref,nt_inp,nt_trtype,nt_cmnt,nt_trnref,nt_entr,nt_value,nt_year,nt_period,nt_rvrse,nt_prevyr,nt_consol,nt_fcurr,nt_fvalue,nt_fcrate,nt_fcmult,nt_fcdec,nt_srcco,nt_cdesc,id,nt_project,nt_job,nt_posttyp,nt_pstgrp,nt_pstid,nt_srcnlid,nt_recurr,nt_perpost,nt_rectify,nt_recjrnl,nt_vatanal,nt_distrib from ntran where nt_year >= 2016"

            Using cmd As OleDbCommand = New OleDbCommand(sql, remoteConn)
                Using oleDA As OleDbDataAdapter = New OleDbDataAdapter(cmd)
                    ' The connection is already open, so Fill leaves it open for the Using block
                    ' to close.
                    oleDA.Fill(dt)
                End Using
            End Using
            remoteConn.Close()
        End Using

        SourceReport.RetrieveByDataTable(dt)
        ' Returns 1 regardless of how many rows were loaded.
        Return 1
    End Function
    Private Function GetColumns(incOpco As Boolean) As List(Of String)
        Dim list As New List(Of String)

        If (incOpco) Then
            ' opco is added first, so the target's column order is opco followed by the shared
            ' list.
            list.Add("opco")
        End If
        list.AddRange(Split(columns, ","))
        Return list
    End Function

    Public Overrides Function GetTitle() As String
        Return "Nominal"
    End Function
End Class
