''' <summary>
''' The invoice and credit headers of the Sage company, read through Sage Data Objects (the SDO workspace of an
''' SdoHelper): the current record and the sales-transaction values the imports take from it.
''' </summary>
Public Class InvoiceHeader

    ''' <summary>
    ''' DocumentType converts DOCUMENT_TYPE to this enum without a range check, so a stored 3
    ''' becomes DocType 3, which matches neither Invoice nor Credit.
    ''' </summary>
    Public Enum DocType
        Invoice = 1
        Credit = 2
    End Enum

    ''' <summary>
    ''' Each property reads this late-bound object's current record. Nothing is cached, so the
    ''' values follow whichever record the object is on when they are read.
    ''' </summary>
    Public _invoiceRecord As Object

    Public Sub New(helper As SdoHelper)
        _invoiceRecord = helper.Workspace.CreateObject("InvoiceRecord")
    End Sub

    ''' <summary>
    ''' The SDO field lookup is by name and resolved at run time. A name the record lacks only fails
    ''' when the property is read.
    ''' </summary>
    Private Function Field(name As String) As Object
        Return _invoiceRecord.Fields.Item(name).Value
    End Function

    Public Function MoveFirst() As Boolean
        ' The SDO result is returned unchanged. The properties below read the record this move
        ' positions on.
        Return _invoiceRecord.MoveFirst()
    End Function

    Public ReadOnly Property DocumentType As DocType
        Get
            ' CInt comes first so that the field's value, whatever its type, is an Integer before
            ' the enum cast.
            Return CType(CInt(Field("DOCUMENT_TYPE")), DocType)
        End Get
    End Property

    Public ReadOnly Property AccountRef As String
        Get
            Return CStr(Field("ACCOUNT_REF"))
        End Get
    End Property

    Public ReadOnly Property CustomerRef As String
        Get
            Return CStr(Field("CUSTOMER_REF"))
        End Get
    End Property

    Public ReadOnly Property CurrencyCode As String
        Get
            Return CStr(Field("CURRENCY_CODE"))
        End Get
    End Property

    Public ReadOnly Property InvoiceDate As Date
        Get
            Return CDate(Field("INVOICE_DATE"))
        End Get
    End Property

    Public ReadOnly Property DeliveryAddress5 As String
        Get
            Return CStr(Field("DELIVERY_ADDRESS_5"))
        End Get
    End Property

    ''' <summary>The header's value for a salestrans column: inv_document, invoiceno or inv_orderno.</summary>
    Public Function GetSalesTransField(salesTransColumn As String) As String
        ' LCase makes the column match ignore case, so "InvoiceNo" reads INVOICE_NUMBER. LCase of
        ' Nothing gives "", which falls to the exception.
        Select Case LCase(salesTransColumn)
            Case "inv_document" : Return CStr(Field("DOCUMENT_NUMBER"))
            Case "invoiceno" : Return CStr(Field("INVOICE_NUMBER"))
            Case "inv_orderno" : Return CStr(Field("ORDER_NUMBER"))
            ' Any column other than the three listed throws instead of returning an empty value,
            ' so a misspelt column fails loudly.
            Case Else : Throw New ArgumentException("No invoice header field for " & salesTransColumn, NameOf(salesTransColumn))
        End Select
    End Function
End Class

''' <summary>
''' The lines of an invoice or credit (the records linked to an InvoiceHeader's record), read through Sage Data
''' Objects.
''' </summary>
Public Class InvoiceItem

    Public _invoiceItem As Object
    ''' <summary>
    ''' The helper is kept only for the two system settings below. The line fields come from
    ''' _invoiceItem.
    ''' </summary>
    Private ReadOnly _helper As SdoHelper

    Public Sub New(helper As SdoHelper)
        _helper = helper
        ' This SDO object is created separately from any InvoiceHeader's record. Its fields
        ' describe whichever line it is positioned on.
        _invoiceItem = helper.Workspace.CreateObject("InvoiceItem")
    End Sub

    Private Function Field(name As String) As Object
        Return _invoiceItem.Fields.Item(name).Value
    End Function

    Public ReadOnly Property StockCode As String
        Get
            Return CStr(Field("STOCK_CODE"))
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return CStr(Field("DESCRIPTION"))
        End Get
    End Property

    Public ReadOnly Property NominalCode As String
        Get
            Return CStr(Field("NOMINAL_CODE"))
        End Get
    End Property

    Public ReadOnly Property ItemNumber As Integer
        Get
            Return CInt(Field("ITEM_NUMBER"))
        End Get
    End Property

    Public ReadOnly Property OrderQty As Decimal
        Get
            Return CDec(Field("ORDER_QTY"))
        End Get
    End Property

    Public ReadOnly Property Price As Decimal
        Get
            Return CDec(Field("PRICE"))
        End Get
    End Property

    Public ReadOnly Property LineValue As Decimal
        Get
            Return CDec(Field("LINE_VALUE"))
        End Get
    End Property

    Public ReadOnly Property ValueGross As Decimal
        Get
            Return CDec(Field("VALUE_GROSS"))
        End Get
    End Property

    Public ReadOnly Property BaseValue As Decimal
        Get
            Return CDec(Field("BASE_VALUE"))
        End Get
    End Property

    Public ReadOnly Property BaseGrossValue As Decimal
        Get
            Return CDec(Field("BASE_GROSS_VALUE"))
        End Get
    End Property

    ''' <summary>The company's quantity decimal places (Sage setup).</summary>
    Public ReadOnly Property QtyDecimals As Integer
        Get
            ' The setting is fetched from the helper on every read, not stored. Callers in a loop
            ' pay that lookup each time.
            Return CInt(_helper.GetSageSystemSetting("QTY_DECIMALS"))
        End Get
    End Property

    ''' <summary>The company's unit price decimal places (Sage setup).</summary>
    Public ReadOnly Property SellDecimals As Integer
        Get
            ' SellDecimals reads the PRICE_DECIMALS setting. The property name and the key differ.
            Return CInt(_helper.GetSageSystemSetting("PRICE_DECIMALS"))
        End Get
    End Property
End Class
