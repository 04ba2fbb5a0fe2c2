' Resolves a product reference by running a shared dedupe search, and falls back to the catalogue
' reference when the search finds nothing.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow

Namespace Common
Public Class ProductItemFactory

    ''' <summary>
    ''' Created on first use and then reused by every call, so each retrieve replaces the rows of
    ''' the one before.
    ''' </summary>
    Private Shared so_productDedupeSearch As DataStore

    Public Shared Function GetProductReference(ByVal as_opco As String, ByVal as_catalogueCode As String, ByVal as_catalogueRef As String) As Object
        ' Short form that passes empty strings for the manufacturer code and reference, barcode,
        ' prefix and postfix.
        Return GetProductReference(as_opco, as_catalogueCode, as_catalogueRef, "", "", "", "", "")
    End Function

    Public Shared Function GetProductReference(ByVal as_opco As String, ByVal as_catalogueCode As String, ByVal as_catalogueRef As String, _
                                               ByVal as_manufacturerCode As String, ByVal as_manufacturerRef As String, ByVal as_barcode As String, _
                                               ByVal as_prefix As String, ByVal as_postfix As String) As Object
        ' Retrieve returns the row count. When it finds at least one match, the prodref of row 1
        ' is returned (rows are 1-based), so among several matches only the first counts.
        If DedupeSearchReport.Retrieve(as_opco, as_catalogueRef, as_catalogueCode, as_catalogueRef, as_manufacturerCode, as_manufacturerRef, as_barcode, as_prefix, as_postfix) > 0 Then
            Return DedupeSearchReport.GetItem(1, "prodref")
        End If

        Return as_catalogueRef
    End Function

    Private Shared Property DedupeSearchReport() As DataStore
        Get
            If so_productDedupeSearch Is Nothing Then
                ' Uses the same data object name as the default of the DedupeReport setting.
                so_productDedupeSearch = New DataStore("d_dlink_proditem_defaultdedupe")
            End If
            Return so_productDedupeSearch
        End Get
        Set(ByVal Value As DataStore)
            so_productDedupeSearch = Value
        End Set
    End Property
End Class
End Namespace
