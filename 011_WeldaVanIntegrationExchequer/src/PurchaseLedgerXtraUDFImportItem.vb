' Imports user-defined field values from Exchequer supplier accounts into "pledger" and
' "pledger_xtra", matching "pledgerid" against "acCode" over a Sybase connection. Unlike the stock
' UDF import, the CRM column name comes from two mapping columns, table and field, so MapToTable
' is added to the configuration columns that GetCrmField later reads.
Option Explicit On

Imports Enterprise04
Imports WeldaVan.Database
Imports WeldaVan.Database.SqlAnywhere
Imports WeldaVan.StringFunctions

#Region "PurchaseLedgerXtraUDFImportItem"
Public Class PurchaseLedgerXtraUDFImportItem
    Inherits UserDefinedFieldsImportItem(Of Enterprise04.IAccount)

#Region "Constructors"
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "Overridden Properties"
    Protected Overloads Overrides ReadOnly Property TableName() As String
        Get
            Return "pledger"
        End Get
    End Property
    Protected Overloads Overrides ReadOnly Property XtraTableName() As String
        Get
            Return "pledger_xtra"
        End Get
    End Property
    Protected Overloads Overrides ReadOnly Property OpCoColumnName() As String
        Get
            Return "opco"
        End Get
    End Property

    Protected Overloads Overrides Function GetCrmPrimaryKeyColumn() As String
        Return "pledgerid"
    End Function
    Protected Overloads Overrides Function GetExchPrimaryKeyColumn() As String
        Return "acCode"
    End Function
    Protected Overloads Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return ConnectionModule.SybaseADO
    End Function

#End Region

#Region "Overridden Methods"

    Public Overrides Function GetTitle() As String
        Return "Purchase Ledgers (UDF)"
    End Function
    Protected Overloads Overrides Function GetNewExchequerObject() As Object
        Dim ao_object As Object = ExchequerToolkit.Supplier
        ' This file does not turn on Option Strict, so setting index on an Object is late-bound
        ' and resolved at run time.
        ao_object.index = 0
        Return ao_object
    End Function

    Protected Overrides Function GetMaxTypeByVersion(ByVal versionNo As Integer) As Integer
        ' For example, version 700 gives 4 and version 800 or above gives 99.
        If versionNo < 800 Then : Return 4
        Else : Return 99
        End If
    End Function
    Protected Overrides Function GetConfigTableColumns() As List(Of String)
        Dim retList As List(Of String) = MyBase.GetConfigTableColumns()
        ' Adds MapToTable to the inherited column list so that each mapping row has the table
        ' value that GetCrmField joins.
        retList.Add(Me.MapToTable)
        Return retList
    End Function

    Protected Overrides Function GetCrmField(ao_report As WeldaVan.DataWindow.DataStore, ai_row As Integer) As String
        ' For example, table "pledger_xtra" and field "region" give "pledger_xtra_region".
        Return ao_report.GetItem(ai_row, Me.MapToTable) & "_" & ao_report.GetItem(ai_row, Me.MapToField)
    End Function

    Protected Overloads Overrides Function FindFirstRecord(ByVal ao_object As Enterprise04.IAccount) As Integer
        Return ao_object.GetFirst()
    End Function

    Protected Overrides Function GetMappingsReport() As String
        Using lo_Table As New Table(Me.AppObject)
            Return If(lo_Table.DoesTableExist("int_udfmapping"), "d_accimp_exch_udf_int_udfmapping_by_tablename", "d_accimp_exch_udf_x_rber_exch_mapping_by_tablename")
        End Using

    End Function
#End Region

End Class
#End Region
