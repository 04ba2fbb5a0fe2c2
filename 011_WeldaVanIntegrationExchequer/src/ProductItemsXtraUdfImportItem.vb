' Imports user-defined field values from Exchequer stock records into the "proditem" table and its
' "proditem_xtra" table, keyed on "prodref" against the toolkit's "stCode". Rows are read by
' starting from GetFirst on the toolkit Stock object. Group-type stock records are refused. Two
' fields get special handling before the base class is consulted: notes are gathered from every
' note type and can be limited to starred lines, and the description is built from one or all six
' description lines. Both behaviours are controlled by system options that are read once, when the
' instance is constructed.
Option Strict On
Option Explicit On
Imports Enterprise04
Imports System.Text
Imports WeldaVan.Database
Imports WeldaVan.Database.SqlAnywhere

#Region "ProductItemsXtraUdfImportItem"
Public Class ProductItemsXtraUdfImportItem
    Inherits UserDefinedFieldsImportItem(Of Enterprise04.IStock)

#Region "Class Level Variables"
    ''' <summary>
    ''' Read during construction, after the base constructor has run, so later changes to the option
    ''' do not affect an existing instance; it is true only when the option text is exactly "1".
    ''' </summary>
    Private ib_importStarredNotesOnly As Boolean = (Me.AppObject.GetPsSystem.GetSystemOption("rber_epfStarNoteOnly") = "1")
    ''' <summary>
    ''' This raw option text is parsed in GetProductDescription, where "0" joins all six lines, "1"
    ''' to "6" picks one line, and any other value throws.
    ''' </summary>
    Private is_prodDescLine As String = Me.AppObject.GetPsSystem.GetSystemOption("rber_epfProdDescLine")
#End Region
#Region "Constructors"
    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub
#End Region
#Region "Overridden Properties"
    ' Overridden Properties
    Protected Overloads Overrides ReadOnly Property TableName() As String
        Get
            Return "proditem"
        End Get
    End Property
    Protected Overloads Overrides ReadOnly Property OpCoColumnName() As String
        Get
            Return "opco_code"
        End Get
    End Property
    Protected Overloads Overrides ReadOnly Property XtraTableName() As String
        Get
            Return "proditem_xtra"
        End Get
    End Property
    Protected Overloads Overrides Function GetCrmPrimaryKeyColumn() As String
        Return "prodref"
    End Function
    Protected Overloads Overrides Function GetExchPrimaryKeyColumn() As String
        Return "stCode"
    End Function
    Protected Overloads Overrides Function GetConnectionModule() As WeldaVan.Database.ConnectionModule
        Return ConnectionModule.FirebirdADO
    End Function

#End Region

#Region "Overridden Methods"
    ' Overridden Methods
    Public Overrides Function GetTitle() As String
        Return "Product Items (UDF)"
    End Function

    ' Non Stock Items not allowed to be catalogued in CRM
    Protected Overloads Overrides Function CanProcessRow(ByVal current As Enterprise04.IStock) As Boolean
        ' Only group-type records are rejected; every other stock type is accepted.
        If current.stType = TStockType.stTypeGroup Then
            Return False
        Else
            Return True
        End If
    End Function

    ' Skip Notes if Starred Notes Only is selected
    Protected Overrides Function CanProcessField(ByVal exchequerField As String, ByVal current As Enterprise04.IStock, ByRef result As String) As Boolean
        ' The two special fields put their text into result and return False; every other field
        ' name is left to the base implementation.
        Select Case exchequerField
            Case "stNotes"
                result = GetProductNotes(current)
                Return False
            Case "stDesc"
                ' CRM only has one field for CommonDescription, but Exchequer has 6 Descriptions per Stock
                ' Need to import this one record to a unique column in CRM (also called stDesc). The 6 descriptions need to be concatenated before being added to the CRM column.
                result = GetProductDescription(current)
                Return False
            Case Else
                Return MyBase.CanProcessField(exchequerField, current, result)
        End Select
    End Function

    Private Function GetProductNotes(ByVal stock As Enterprise04.IStock) As String
        Dim ls_output As New StringBuilder
        ' Walks every member of TNotesType in turn, so notes of all types end up in one string in
        ' enum order; with no notes at all the result is an empty string.
        For Each nt As Enterprise04.TNotesType In DirectCast(System.Enum.GetValues(GetType(Enterprise04.TNotesType)), Enterprise04.TNotesType())
            ' The note type has to be set before GetFirst because it decides which set of notes
            ' the GetFirst/GetNext walk goes through.
            stock.stNotes.ntType = nt
            Dim rtn As Integer = stock.stNotes.GetFirst()
            Do While rtn = 0
                Dim notesText As String = stock.stNotes.ntText
                ' With the starred-only option on, Nothing and any line not starting with "*" are
                ' skipped; with it off, a Nothing line is appended as an empty line.
                If Not ib_importStarredNotesOnly OrElse (notesText IsNot Nothing AndAlso notesText.StartsWith("*")) Then
                    ls_output.AppendLine(notesText)
                End If
                rtn = stock.stNotes.GetNext
            Loop
        Next

        Return ls_output.ToString()
    End Function
    Private Function GetProductDescription(ByVal stock As Enterprise04.IStock) As String
        Dim stockDescIndex As Byte
        ' TryParse fails for negative or non-numeric text, and 7 to 255 parse but match no Case,
        ' so both fall through to the throw below.
        If Byte.TryParse(is_prodDescLine, stockDescIndex) Then
            Select Case stockDescIndex
                Case 0 ' Concatenate all stock descriptions into 1 multi-line string
                    ' For example, lines "A", "B" and four blanks give "A" CrLf "B" followed by
                    ' four more CrLf separators, because blank lines are kept.
                    Return String.Join(vbCrLf, Enumerable.Range(1, 6).Select(Function(i) stock.stDesc(i)).ToArray)
                Case 1 To 6 ' Get single SKU value
                    Return stock.stDesc(stockDescIndex)
            End Select
        End If
        Throw New Exception("Product Description Line value is not valid. Should be an integer of 0 - 6 inclusive. Actual value was: " & is_prodDescLine)
    End Function
    Protected Overloads Overrides Function GetNewExchequerObject() As Object
        Return ExchequerToolkit.Stock
    End Function
    Protected Overloads Overrides Function GetCrmField(ByVal ao_report As WeldaVan.DataWindow.DataStore, ByVal ai_row As Integer) As String
        ' The DataStore column is named by joining the report table and the mapped field with an
        ' underscore.
        Return ao_report.GetItem(ai_row, Me.ReportTable & "_" & Me.MapToField)
    End Function
    Protected Overloads Overrides Function FindFirstRecord(ByVal ao_object As Enterprise04.IStock) As Integer
        Return ao_object.GetFirst()
    End Function

    Protected Overrides Function GetMappingsReport() As String
        Using lo_Table As New Table(Me.AppObject)
            ' Chooses the mapping report according to whether the int_udfmapping table exists; the
            ' Using block disposes the Table even though the Return is inside it.
            Return If(lo_Table.DoesTableExist("int_udfmapping"), "d_accimp_exch_udf_int_udfmapping_by_tablename", "d_accimp_exch_udf_x_rber_epudf_mappings_by_tablename")
        End Using

    End Function
#End Region
End Class
#End Region
