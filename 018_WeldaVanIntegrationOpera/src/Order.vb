' Holds one order header as plain auto-implemented properties, with its detail rows kept in the
' lines list of OrderLine. There are no methods or checks, so values pass through exactly as
' callers set them. Any property left unset keeps its type's default: Nothing for strings and the
' list, 0 for Decimal and Int32, False for Boolean, and Date.MinValue for Date.
Imports WeldaVan.Integration

Public Class Order

    Public Property ih_doc As String
    Public Property ih_account As String
    Public Property ih_name As String
    Public Property ih_addr1 As String
    Public Property ih_addr2 As String
    Public Property ih_addr3 As String
    Public Property ih_addr4 As String
    Public Property ih_addpc As String
    Public Property ih_postacc As String

    ''' <summary>
    ''' Marked with OperaVersion(3). Only this property and ih_delcountry carry the attribute, so
    ''' code that reads it can treat these two apart from every untagged property.
    ''' </summary>
    <OperaVersion(3)>
    Public Property ih_delname As String

    Public Property ih_delad1 As String
    Public Property ih_delad2 As String
    Public Property ih_delad3 As String
    Public Property ih_delad4 As String
    Public Property ih_delad5 As String

    ''' <summary>
    ''' Tagged with OperaVersion(3) in the same way as ih_delname.
    ''' </summary>
    <OperaVersion(3)>
    Public Property ih_delcountry As String
    Public Property ih_deladpc As String

    Public Property ih_custref As String
    Public Property ih_narr1 As String
    Public Property ih_narr2 As String
    Public Property ih_quotat As String

    ''' <summary>
    ''' Date is a value type. An unset date holds 1 January 0001, not Nothing, so an empty date can
    ''' only be detected by comparing it with Date.MinValue.
    ''' </summary>
    Public Property ih_date As Date
    Public Property ih_desp As String
    Public Property ih_ignore As String

    ''' <summary>
    ''' Decimal amounts that are never assigned read as 0, which looks the same as an explicit zero.
    ''' </summary>
    Public Property ih_odisc As Decimal
    Public Property ih_orddate As Date
    Public Property ih_quodate As Date
    Public Property ih_sdays1 As Decimal
    Public Property ih_sdays2 As Decimal
    Public Property ih_sdis1 As Decimal
    Public Property ih_sdis2 As Decimal
    Public Property ih_overval As Decimal
    Public Property ih_loc As String
    Public Property ih_docstat As String
    Public Property ih_priorty As Decimal

    Public Property ih_region As String
    Public Property ih_terrtry As String
    Public Property ih_route As String
    Public Property ih_analsys As String

    Public Property ih_due As Date
    Public Property ih_revord As String
    Public Property ih_revquo As String
    Public Property ih_revpro As String
    Public Property ih_revdel As String
    Public Property ih_revinv As String
    Public Property ih_revcrn As String
    Public Property ih_prtstat As String

    Public Property ih_dcontr As Decimal
    Public Property ih_scontr As Date
    Public Property ih_econtr As Date
    Public Property ih_fcurr As String
    Public Property ih_fcdec As Decimal
    Public Property ih_fcrate As Decimal
    Public Property ih_delt As String
    Public Property ih_ntrn As String
    Public Property ih_mtrn As String
    ''' <summary>
    ''' Flags that are never set read as False.
    ''' </summary>
    Public Property ih_fcmult As Boolean
    Public Property ih_edi As Boolean
    Public Property ih_editx As Decimal
    Public Property ih_edivn As Decimal
    Public Property ih_raised As String

    ''' <summary>
    ''' This list is Nothing until assigned. Callers must set a new List(Of OrderLine) before adding
    ''' rows, or the first Add raises a NullReferenceException.
    ''' </summary>
    Public Property lines As List(Of OrderLine)

    Public Property ih_samnt1 As Decimal
    Public Property ih_samnt2 As Decimal
    Public Property ih_fcval As String
    Public Property ih_fcvat As String
    Public Property ih_exvat As Decimal

    Public Property ih_vat As Decimal
    Public Property ih_prodate As Date
    Public Property ih_credate As Date
    Public Property ih_invdate As Date
    Public Property ih_deldate As Date
    Public Property ih_proform As String
    Public Property ih_invoice As String
    Public Property ih_credit As String
    Public Property ih_deliv As String
    Public Property ih_sorder As String
    Public Property ih_memo As String

    Public Property sq_user As String

    Public Property ih_ccard As String
    Public Property ih_expiry As String
    Public Property ih_cauth As String
    Public Property ih_cname As String
    Public Property ih_project As String

    Public Property ih_job As String
    Public Property ih_taxpoin As Date
    Public Property ih_revchrg As Boolean
    Public Property ih_validto As Date

    ''' <summary>
    ''' Integer IDs that are never set read as 0.
    ''' </summary>
    Public Property ih_contid As Int32
    Public Property ih_ownerid As Int32
    Public Property ih_sprojid As String
    Public Property ih_status As String
    Public Property ih_prospec As Boolean

End Class
