' Builds the warehouse list that stock levels are imported against. The first row is always a
' "*NOTSET*" placeholder named "Not Set". When Exchequer locations are enabled, every location
' follows in code order with its name, or its code when the name is blank; otherwise one "---" row
' named "Total Stock" is added, matching the code StockByWarehouseImportItem uses for item-level
' rows. CanDeleteRow marks unmatched warehouses obsolete rather than deleting them.
Option Strict On

Imports System.Runtime.InteropServices
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import

''' <summary>
''' Exchequer Stock Warehouse loader.
''' </summary>
Public Class WarehouseImportItem
	Inherits ExchequerImportItem

       Public Sub New(ByVal appObject As App)
           MyBase.New(appObject)

       End Sub

#Region " Report Related "

       Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
           Return New DataStore("d_accimp_exch_warehouse", GetLibraryLocation(), AppObject)
       End Function

       Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
           Return New DataStore("d_accimp_exch_warehouse", GetLibraryLocation(), AppObject)
       End Function

       Public Overrides Function GetTitle() As String
           Return "Warehouse"
       End Function

#End Region

#Region " Integration Item Configuration "


       Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
           Return Database.ConnectionModule.Exchequer
       End Function


#End Region

#Region " Loading Source From Exchequer "

       ''' <summary>
       ''' Returns the row number of the last inserted row, or 1 on a stop request. It returns -1
       ''' when locations are enabled but none exist, in which case the placeholder row remains in
       ''' the report without ResetUpdateStatus; other toolkit errors are thrown.
       ''' </summary>
       Protected Overrides Function LoadSourceFromExchequer() As Long
           Dim ls_errorstring As String
           Dim ll_rowsprocessed, ll_evremRet, ll_insertedRows As Integer
           Dim lb_useWarehouses As Boolean

           Dim io_exchlocation As Enterprise04.ILocation = Nothing

           Try
               io_exchlocation = Me.ExchequerToolkit.Location
               ll_insertedRows = 0
               Me.ExchequerToolkit.SystemSetup.Refresh()

               lb_useWarehouses = Me.ExchequerToolkit.SystemSetup.ssUseLocations

               SourceReport.Reset()


               ' The placeholder row is inserted before the locations setting is checked, so it is
               ' present in every outcome.
               ll_insertedRows = SourceReport.InsertRow()

               If ll_insertedRows < 1 Then
                   Throw New ApplicationException("Error while inserting rows.")
               End If

               SourceReport.SetItem(ll_insertedRows, "warehousecode", "*NOTSET*")
               SourceReport.SetItem(ll_insertedRows, "warehousename", "Not Set")
               If lb_useWarehouses Then
                   ' Indexing by code makes the location walk run in ascending code order.
                   io_exchlocation.Index = Enterprise04.TLocationIndex.loIdxCode
                   ll_evremRet = io_exchlocation.GetFirst
                   If ll_evremRet = 0 Then ' OK. An exchlocationlevels was found
                       Do While ll_evremRet = 0 And lb_useWarehouses
                           If ScheduleItem IsNot Nothing AndAlso ScheduleItem.StopRequested Then
                               Return 1
                           End If

                           ll_insertedRows = SourceReport.InsertRow()
                           If ll_insertedRows < 1 Then
                               Throw New ApplicationException("Error while inserting rows.")
                           End If

                           SourceReport.SetItem(ll_insertedRows, "warehousecode", io_exchlocation.loCode)
                           SourceReport.SetItem(ll_insertedRows, "warehousename", io_exchlocation.loName)
                           ' The name is written first and then overwritten with the code when it
                           ' is blank. Or evaluates both sides, and Trim of Nothing returns an
                           ' empty string, so a missing name still takes this branch without an
                           ' error.
                           If io_exchlocation.loName Is Nothing Or Trim(io_exchlocation.loName) = "" Then
                               SourceReport.SetItem(ll_insertedRows, "warehousename", io_exchlocation.loCode)
                           End If
                           ' Garbage is collected after every location.
                           System.GC.Collect()
                           ll_rowsprocessed += 1
                           ll_evremRet = io_exchlocation.GetNext
                       Loop

                   Else
                       ls_errorstring = Me.ExchequerToolkit.LastErrorString
                       If LCase(ls_errorstring).Contains("end of file reached") Then
                           OnMessage("No warehouses found in the Exchequer data.")
                       Else
                           Throw New ApplicationException(ls_errorstring)
                       End If
                       Return -1
                   End If
               Else
                   ' The "---" code must stay in step with the pseudo-warehouse
                   ' StockByWarehouseImportItem writes when locations are off.
                   ll_insertedRows = SourceReport.InsertRow()

                   If ll_insertedRows < 1 Then
                       Throw New ApplicationException("Error while inserting rows.")
                   End If

                   SourceReport.SetItem(ll_insertedRows, "warehousecode", "---")
                   SourceReport.SetItem(ll_insertedRows, "warehousename", "Total Stock")

               End If

               SourceReport.ResetUpdateStatus()
               Return ll_insertedRows
           Finally
               If io_exchlocation IsNot Nothing Then
                   Marshal.FinalReleaseComObject(io_exchlocation)
                   io_exchlocation = Nothing
               End If
               System.GC.Collect()
           End Try
       End Function

#End Region

#Region " Deleting Target Warehouses "

       ''' <summary>
       ''' Always returns False, so warehouses are never physically deleted. When the base would
       ''' allow deletion and the row is not yet obsolete, the warehouse for this operating company
       ''' is marked obsolete with a parameterised update.
       ''' </summary>
       Protected Overrides Function CanDeleteRow(ByVal ai_targetRow As Integer) As Boolean
           If MyBase.CanDeleteRow(ai_targetRow) Then
               If TargetReport.GetItem(ai_targetRow, "obsolete") <> "1" Then
                   Dim ls_whcode As String = TargetReport.GetItem(ai_targetRow, "warehousecode")
                   Dim ls_updatestring As String = "update dba.warehouse set obsolete = 1 where opco = ? and warehousecode = ?"
                   AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_updatestring, New Object() {OperatingCompany, ls_whcode})
               End If
           End If
           Return False
       End Function

#End Region
   End Class
