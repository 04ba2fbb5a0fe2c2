''' <summary>
''' A detail line of an Opera order (Order.lines). Its properties named it_*, sq_* and id are the columns of
''' Opera's itran table: SalesOrderConfirmation.ConfirmLines inserts a line by reflection over them.
''' </summary>
Public Class OrderLine
    Public Property id As Decimal
    Public Property it_doc As String
    Public Property it_recno As Integer
    Public Property it_status As String
    Public Property it_date As Date
    Public Property it_stock As String
    Public Property it_desc As String
    Public Property it_memo As String
    Public Property it_anal As String
    Public Property it_cwcode As String
    Public Property it_quan As Decimal
    Public Property it_price As Decimal
    Public Property it_cost As Decimal
    Public Property it_fundec As Integer
    Public Property it_disc As Decimal
    Public Property it_discval As Decimal
    Public Property it_odisc As Boolean
    Public Property it_sdisc As Boolean
    Public Property it_sett1 As Decimal
    Public Property it_sett2 As Decimal
    Public Property it_exvat As Decimal
    Public Property it_overall As Decimal
    Public Property it_vat As String
    Public Property it_vattyp As String
    Public Property it_vatpct As Decimal
    Public Property it_vatval As Decimal
    Public Property it_lineval As Decimal
    Public Property it_priorty As Decimal
    Public Property it_due As Date
    Public Property it_fcurr As String
    Public Property it_fcrate As Decimal
    Public Property it_fcdec As Decimal
    Public Property it_fcmult As Boolean
    Public Property it_mark As String
    Public Property it_delt As String
    Public Property it_ntrn As String
    Public Property it_mtrn As String
    Public Property it_comcode As String
    Public Property it_supunit As String
    Public Property it_cntorig As String
    Public Property it_ntmass As Decimal
    Public Property it_massut As Decimal
    Public Property it_fromjc As Decimal
    Public Property it_qtyover As Decimal
    Public Property it_qtyorig As Decimal
    Public Property it_qtyallc As Integer
    Public Property it_dteallc As Date

    ''' <summary>
    ''' Decimal places of the line's price (the CRM quote line's SellDecimals); not an itran column.
    ''' </summary>
    Public Property selldecimals As Integer
End Class
