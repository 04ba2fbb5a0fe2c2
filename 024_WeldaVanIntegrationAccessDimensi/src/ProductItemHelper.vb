' Fills the parameters of a stock-record insert or edit procedure from a ProductItem.
' GenerateBlank registers every parameter with a starting value in the base class's Fields store,
' and the public properties are views onto those entries. Map copies the product's identifier,
' prices, notes, description, warranty, barcode, bin and obsolete flag, then fills the four sort
' and user keys from the product first and from template rows second. SetUpsert sets insert_flag
' from the create-or-edit choice, and GetOperatingCompany takes the company code from the product.
' Each property key matches a name registered in GenerateBlank, which is how the writes in Map and
' SetUpsert land on procedure parameters.
Imports WeldaVan.Integration.Models
Imports WeldaVan.Database

Namespace Common.Helper
''' <summary>
''' Fills the parameters of the AA_STK_RECORD_INSERT_EDIT_S stock-record procedure from a
''' ProductItem, for creating or editing stock items.
''' </summary>
Public Class ProductItemHelper
    Inherits AbstractHelper(Of ProductItem)

    ''' <summary>
    ''' The value comes from _ProcedureName, which only the constructor sets.
    ''' </summary>
    Protected Overrides ReadOnly Property ProcedureName As String
        Get
            Return _ProcedureName
        End Get
    End Property
    Private _ProcedureName As String

    ''' <summary>
    ''' opco is handed to the base class, and the procedure name is fixed for every instance.
    ''' </summary>
    Public Sub New(ByVal app As WeldaVan.App, opco As String)
        ' The base class gets app and opco exactly as passed in. This constructor checks neither
        ' value, so a Nothing argument goes straight through to the base.
        MyBase.New(app, opco)
        ' This is assigned after MyBase.New returns, so anything the base constructor reads
        ' through ProcedureName sees Nothing.
        _ProcedureName = "AA_STK_RECORD_INSERT_EDIT_S"

    End Sub
    ''' <summary>
    ''' Copies the product onto the procedure parameters: direct fields first, then any sort and
    ''' user keys still blank are taken from the template product.
    ''' </summary>
    Protected Overrides Sub Map(item As ProductItem, connection As ConnectionManager)
        ' Whatever UserId returns for this connection replaces the Nothing seeded in user_id, so
        ' any value a caller set on User_Id before Map runs is lost.
        User_Id = UserId(connection)
        ' GenerateBlank marks stock_code as NOT NULL, so the product must carry a ProductItemId.
        Stock_Code = item.ProductItemId
        ' Only the decimal forms of the product's prices are used, for sell_price and cost_price
        ' (both noted decimal (14)). Standard_cost is left unset.
        Sell_Price = item.DecimalSellingPrice
        ' InternalNotes goes to notes, noted text (4000). Map leaves append_notes at Nothing, so
        ' these notes replace rather than add.
        Notes = item.InternalNotes
        ' The cost price is set independently of the selling price. A product with a cost but no
        ' selling price still sends its cost, and the other parameter gets whatever the product
        ' holds.
        Cost_Price = item.DecimalCostPrice
        ' Values are passed on without trimming to the lengths noted in GenerateBlank, such as 50
        ' characters for description, 18 for sort and 30 for user1 to user3.
        Description = item.Description


        ' These four assignments must stay ahead of the template block below. That block only
        ' fills keys left blank here, so running it first would let the product's blank values
        ' overwrite the template's.
        Sort = item.AlternateReference1
        ' The references shift down by one: AlternateReference2 goes to user1, AlternateReference3
        ' to user2 and AlternateReference4 to user3. So user N takes reference N plus 1.
        User1 = item.AlternateReference2
        User2 = item.AlternateReference3
        User3 = item.AlternateReference4

        ' item.Warranty goes to warrantycode, noted with length 40 in GenerateBlank. WarrantyCode
        ' uses a fixed lowercase key rather than lowercasing its name.
        WarrantyCode = item.Warranty

        ' WarrantyTracked takes the product's WarrantyDefault value as it is.
        WarrantyTracked = item.WarrantyDefault

        ' Barcode is assigned on every Map call, even when the product's barcode is empty.
        ' Whatever the product holds, including Nothing, replaces the seeded value.
        Barcode = item.Barcode
        ' BinLocation feeds bin, noted varchar (15). Like the other direct copies, it is not
        ' checked here.
        Bin = item.BinLocation
        ' This replaces the 0 set in GenerateBlank with the product's Obsolete value.
        ExcludeFromLists = item.Obsolete

        ' The template lookup runs only when the product names a template. Otherwise blank keys go
        ' to the procedure as they are.
        If Not String.IsNullOrWhiteSpace(item.TemplateProductItemId) Then
            ' Example: AlternateReference1 = "A1" and AlternateReference2 blank, with a template
            ' row where STK_SORT_KEY = "T0" and STK_SORT_KEY1 = "T1", gives Sort = "A1" and User1
            ' = "T1". SQL_PRODUCTDATA must return columns named STK_SORT_KEY to STK_SORT_KEY3,
            ' because GetOrdinal fails on a column name it cannot find.
            Using reader As IDataReader = connection.ExecuteReader(My.Resources.SQL_PRODUCTDATA, item.TemplateProductItemId)
                ' Every template row is visited, but a key is only written while it is still
                ' blank. With several rows, the first non-blank value for each key wins and later
                ' rows cannot replace it. With no rows, the keys keep whatever the product
                ' supplied.
                While reader.Read
                    ' Whitespace counts as blank, so a product key made only of spaces is replaced
                    ' by the template value.
                    If String.IsNullOrWhiteSpace(Sort) AndAlso Not reader.IsDBNull(reader.GetOrdinal("STK_SORT_KEY")) Then
                        ' The template's key columns are read with GetString, which does not turn
                        ' a database NULL into Nothing, so a NULL column is skipped and the key
                        ' keeps its current value.
                        Sort = reader.GetString(reader.GetOrdinal("STK_SORT_KEY"))
                    End If
                    ' User1, User2 and User3 follow the same rule as Sort but read STK_SORT_KEY1
                    ' to STK_SORT_KEY3. The template's numbered sort keys land in user1 to user3,
                    ' not in sort.
                    If String.IsNullOrWhiteSpace(User1) AndAlso Not reader.IsDBNull(reader.GetOrdinal("STK_SORT_KEY1")) Then
                        ' Example: User1 is blank after the direct copies. The first row has
                        ' STK_SORT_KEY1 = NULL and the second has "T1". The IsDBNull test skips
                        ' the first row, so User1 becomes "T1" from the second.
                        User1 = reader.GetString(reader.GetOrdinal("STK_SORT_KEY1"))
                    End If
                    ' Each test reads User2 back from Fields through its getter. A value written
                    ' by an earlier row therefore makes the test false for every later row.
                    If String.IsNullOrWhiteSpace(User2) AndAlso Not reader.IsDBNull(reader.GetOrdinal("STK_SORT_KEY2")) Then
                        ' GetOrdinal is looked up twice per key on every row, once for the null
                        ' test and once for the read. A schema change that renames a column fails
                        ' at the first lookup.
                        User2 = reader.GetString(reader.GetOrdinal("STK_SORT_KEY2"))
                    End If
                    ' User3 is the last key checked. The loop has no early exit, so it keeps
                    ' reading rows even after all four keys are filled.
                    If String.IsNullOrWhiteSpace(User3) AndAlso Not reader.IsDBNull(reader.GetOrdinal("STK_SORT_KEY3")) Then
                        ' The template text is stored exactly as read, with no whitespace or
                        ' length handling, and ends up in user3, noted varchar (30).
                        User3 = reader.GetString(reader.GetOrdinal("STK_SORT_KEY3"))
                    End If
                End While
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Marks the call as an insert when creating (insert_flag 1) or an edit of an existing stock
    ''' record (insert_flag 0).
    ''' </summary>
    Protected Overrides Function SetUpsert(creating As Boolean) As Boolean
        ' VB's If operator yields the Integer 1 when creating is True and 0 when it is False. That
        ' replaces the Nothing that GenerateBlank put in insert_flag.
        Insert_Flag = If(creating, 1, 0)
    End Function

    ''' <summary>
    ''' The operating company comes from the product record itself, not from the opco passed to the
    ''' constructor.
    ''' </summary>
    Protected Overrides Function GetOperatingCompany(item As ProductItem) As String
        ' When the product's OperatingCompanyCode is Nothing or empty, that value is returned as
        ' it is. The opco given to the constructor is not used as a fallback here.
        Return item.OperatingCompanyCode
    End Function


    ''' <summary>
    ''' Registers every procedure parameter under its lowercase name with its starting value. Map
    ''' and SetUpsert overwrite only some of them. The trailing comments note the type and length on
    ''' the procedure side.
    ''' </summary>
    Protected Overrides Sub GenerateBlank()
        ' default_string and source are the only fields seeded with an empty string. Every other
        ' starting value here is Nothing, 0 or 1.
        AddField("default_string", "") '---- varchar (30)
        ' insert_flag stays Nothing until SetUpsert runs. Its trailing note says varchar (30),
        ' while SetUpsert stores an Integer.
        AddField("insert_flag", Nothing) '---- varchar (30)
        ' Starts at 0, and nothing in this class changes it.
        AddField("validate_only", 0) '---- integer
        ' user_id and stock_code both start as Nothing. Map writes both on every call, so their
        ' starting values never reach the procedure once Map has run.
        AddField("user_id", Nothing) '---- varchar (8)
        AddField("stock_code", Nothing) '---- varchar (15) , --NOT NULL
        ' sa_template and the six char (1) fields after it have properties, but Map assigns none
        ' of them. They keep Nothing unless a caller sets them.
        AddField("sa_template", Nothing) '---- varchar (20)
        AddField("description", Nothing) '---- varchar (50)
        AddField("sub_analysis", Nothing) '---- char (1)
        AddField("serial_tracked", Nothing) '---- char (1)
        AddField("assembly", Nothing) '---- char (1)
        AddField("component", Nothing) '---- char (1)
        AddField("template", Nothing) '---- char (1)
        AddField("enable_rtp", Nothing) '---- char (1)
        ' These four are the only keys that Map fills from the product and then, when still blank,
        ' from the template rows.
        AddField("sort", Nothing) '---- varchar (18)
        AddField("user1", Nothing) '---- varchar (30)
        AddField("user2", Nothing) '---- varchar (30)
        AddField("user3", Nothing) '---- varchar (30)
        ' minimum and maximum, both decimal (14), are not touched by Map.
        AddField("minimum", Nothing) '---- decimal (14)
        AddField("maximum", Nothing) '---- decimal (14)
        ' bin and notes are filled by Map from BinLocation and InternalNotes. append_notes and
        ' superseded keep Nothing.
        AddField("bin", Nothing) '---- varchar (15)
        AddField("notes", Nothing) '---- text (4000)
        AddField("append_notes", Nothing) '---- text (4000)
        AddField("superseded", Nothing) '---- text (4000)
        ' level, pic_loc and the buy and sell weights and descriptions all start as Nothing, and
        ' no method in this class assigns them.
        AddField("level", Nothing) '---- smallint
        AddField("pic_loc", Nothing) '---- varchar (255)
        AddField("buy_weight", Nothing) '---- decimal (14)
        AddField("buy_desc", Nothing) '---- varchar (20)
        AddField("sell_weight", Nothing) '---- decimal (14)
        AddField("sell_desc", Nothing) '---- varchar (20)
        ' sell_price and cost_price are overwritten by Map. standard_cost, registered right after
        ' them, is not.
        AddField("sell_price", Nothing) '---- decimal (14)
        AddField("cost_price", Nothing) '---- decimal (14)
        AddField("standard_cost", Nothing) '---- decimal (14)
        AddField("web", Nothing) '---- varchar (32)
        ' special_date is noted varchar (6) here, not a date type, unlike the user_date fields.
        AddField("special_date", Nothing) '---- varchar (6)
        AddField("mass", Nothing) '---- decimal (14)
        AddField("origin", Nothing) '---- varchar (20)
        AddField("comm_code", Nothing) '---- varchar (20)
        ' supp_units is noted integer but seeded with Nothing, not 0.
        AddField("supp_units", Nothing) '---- integer
        ' user_char1 to user_char6 carry varchar (20) notes. The later user_char7 to user_char20
        ' are registered without length notes.
        AddField("user_char1", Nothing) '---- varchar (20)
        AddField("user_char2", Nothing) '---- varchar (20)
        AddField("user_char3", Nothing) '---- varchar (20)
        AddField("user_char4", Nothing) '---- varchar (20)
        AddField("user_char5", Nothing) '---- varchar (20)
        AddField("user_char6", Nothing) '---- varchar (20)
        ' user_date1 to user_date3 are noted timestamp (10). Map writes no dates at all.
        AddField("user_date1", Nothing) '---- timestamp (10)
        AddField("user_date2", Nothing) '---- timestamp (10)
        AddField("user_date3", Nothing) '---- timestamp (10)
        ' The first three user flags start at 0, unlike user_flag4 to user_flag10, which start as
        ' Nothing.
        AddField("user_flag1", 0) '---- smallint
        AddField("user_flag2", 0) '---- smallint
        AddField("user_flag3", 0) '---- smallint
        ' user_number1 to user_number3 are decimal (14) and start as Nothing, like user_number4 to
        ' user_number20 further down.
        AddField("user_number1", Nothing) '---- decimal (14)
        AddField("user_number2", Nothing) '---- decimal (14)
        AddField("user_number3", Nothing) '---- decimal (14)

        ' primary_key starts at 0 and source at an empty string rather than Nothing.
        AddField("primary_key", 0) '---- integer
        ' source starts as an empty string, not Nothing. Code that tests Source for Nothing will
        ' not treat the starting value as missing.
        AddField("source", "") '---- varchar (8)

        ' No property in this class exposes these analysis fields, nor defaultbomaction,
        ' defaultroute, defaultroutelink, bomnotes, bomcertificate or reversevatapplies. They keep
        ' the value given here unless something reaches them through Fields.
        AddField("pop_analysis", Nothing)
        ' The four analysis fields from pop_analysis to stock_out_analysis are registered but have
        ' no property.
        AddField("sop_analysis", Nothing)
        AddField("stock_in_analysis", Nothing)
        AddField("stock_out_analysis", Nothing)

        ' barcode is registered among the analysis fields but has its own fixed-key property, and
        ' Map always writes it.
        AddField("barcode", Nothing)
        ' The works-order analysis fields from here down do have properties, unlike the four
        ' analysis fields above them. Map still assigns none of them.
        AddField("worksorderissueanalysis", Nothing)
        AddField("worksorderwriteoffanalysis", Nothing)
        AddField("worksorderscrapanalysis", Nothing) '30
        AddField("worksorderfinishedanalysis", Nothing) '30
        AddField("reversevatapplies", Nothing) '1
        ' defaultbomaction and the other property-less fields in this group keep their starting
        ' value.
        AddField("defaultbomaction", Nothing) '75
        ' Both quantities start at 1 rather than Nothing, and Map does not change them.
        AddField("minimumbuildquantity", 1) '14
        AddField("batchquantity", 1) '14
        ' defaultroutelink and defaultroute have no property and start as Nothing.
        AddField("defaultroutelink", Nothing) '15
        AddField("defaultroute", Nothing) '20
        ' worksorderduration starts at 0 and has a property, but Map does not assign it.
        AddField("worksorderduration", 0) '4
        AddField("bomnotes", Nothing) '4000
        AddField("bomcertificate", Nothing) '45
        ' Map assigns excludefromlists, warrantytracked, warrantycode and barcode, so the defaults
        ' here for those four are replaced whenever Map runs.
        AddField("excludefromlists", 0)
        ' warrantytracked and warrantycode are seeded with Nothing and then replaced by
        ' WarrantyDefault and Warranty when Map runs.
        AddField("warrantytracked", Nothing) '1
        AddField("warrantycode", Nothing) '40
        ' service starts at 0 like excludefromlists, but unlike that field it is never assigned by
        ' Map.
        AddField("service", 0)
        ' user_char7 to user_char20 start as Nothing and are reachable only through their own
        ' properties.
        AddField("user_char7", Nothing)
        AddField("user_char8", Nothing)
        AddField("user_char9", Nothing)
        AddField("user_char10", Nothing)
        AddField("user_char11", Nothing)
        AddField("user_char12", Nothing)
        AddField("user_char13", Nothing)
        AddField("user_char14", Nothing)
        AddField("user_char15", Nothing)
        AddField("user_char16", Nothing)
        AddField("user_char17", Nothing)
        AddField("user_char18", Nothing)
        AddField("user_char19", Nothing)
        AddField("user_char20", Nothing)
        ' user_number4 to user_number20 start as Nothing, and nothing in this class writes them.
        AddField("user_number4", Nothing)
        AddField("user_number5", Nothing)
        AddField("user_number6", Nothing)
        AddField("user_number7", Nothing)
        AddField("user_number8", Nothing)
        AddField("user_number9", Nothing)
        AddField("user_number10", Nothing)
        AddField("user_number11", Nothing)
        AddField("user_number12", Nothing)
        AddField("user_number13", Nothing)
        AddField("user_number14", Nothing)
        AddField("user_number15", Nothing)
        AddField("user_number16", Nothing)
        AddField("user_number17", Nothing)
        AddField("user_number18", Nothing)
        AddField("user_number19", Nothing)
        AddField("user_number20", Nothing)
        ' user_date4 to user_date10 follow the same pattern: Nothing to start, with a property
        ' each and no assignment here.
        AddField("user_date4", Nothing)
        AddField("user_date5", Nothing)
        AddField("user_date6", Nothing)
        AddField("user_date7", Nothing)
        AddField("user_date8", Nothing)
        AddField("user_date9", Nothing)
        AddField("user_date10", Nothing)
        ' user_flag4 to user_flag10 close the list. They are the last fields registered, and each
        ' has a matching property further down.
        AddField("user_flag4", Nothing)
        AddField("user_flag5", Nothing)
        AddField("user_flag6", Nothing)
        AddField("user_flag7", Nothing)
        AddField("user_flag8", Nothing)
        AddField("user_flag9", Nothing)
        AddField("user_flag10", Nothing)

    End Sub

    ''' <summary>
    ''' Each property reads and writes Fields under its own name lowercased, so "Stock_Code" becomes
    ''' "stock_code". That key must match a name added in GenerateBlank, so renaming either side
    ''' changes which parameter the property reaches.
    ''' </summary>
    Public Property Default_String As Object
        Get
            ' The key is built from the literal on every access. ToLowerInvariant gives the same
            ' result under any culture, so "Default_String" always becomes "default_string".
            Return Fields("Default_String".ToLowerInvariant)
        End Get
        Set(value As Object)
            ' This setter overwrites the empty string seeded in GenerateBlank. Map never calls it.
            Fields("Default_String".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Insert_Flag holds Nothing from GenerateBlank until SetUpsert stores 1 for a create or 0 for
    ''' an edit.
    ''' </summary>
    Public Property Insert_Flag As Object
        Get
            Return Fields("Insert_Flag".ToLowerInvariant)
        End Get
        Set(value As Object)
            ' SetUpsert writes through this setter, so this key is what ties the create-or-edit
            ' choice to the insert_flag parameter.
            Fields("Insert_Flag".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Validate_Only reads 0 unless a caller uses this public setter.
    ''' </summary>
    Public Property Validate_Only As Object
        Get
            Return Fields("Validate_Only".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Validate_Only".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Id is written at the very start of Map, before any product value is copied.
    ''' </summary>
    Public Property User_Id As Object
        Get
            Return Fields("User_Id".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Id".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Stock_Code is replaced on each Map call with item.ProductItemId. Its key must remain
    ''' "stock_code" to reach the parameter noted NOT NULL.
    ''' </summary>
    Public Property Stock_Code As Object
        Get
            Return Fields("Stock_Code".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Stock_Code".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' SA_Template keeps Nothing. Despite its name, the template lookup in Map never writes it.
    ''' </summary>
    Public Property SA_Template As Object
        Get
            Return Fields("SA_Template".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("SA_Template".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Description takes item.Description in Map, so Nothing on the product leaves this parameter
    ''' Nothing.
    ''' </summary>
    Public Property Description As Object
        Get
            Return Fields("Description".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Description".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Sub_Analysis, Serial_Tracked, Assembly, Component, Template and Enable_RTP are all char (1)
    ''' parameters that Map leaves at Nothing.
    ''' </summary>
    Public Property Sub_Analysis As Object
        Get
            Return Fields("Sub_Analysis".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Sub_Analysis".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Serial_Tracked As Object
        Get
            Return Fields("Serial_Tracked".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Serial_Tracked".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Assembly As Object
        Get
            Return Fields("Assembly".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Assembly".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Component As Object
        Get
            Return Fields("Component".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Component".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Template is the char (1) template parameter. Map never sets it; the product named by
    ''' item.TemplateProductItemId only supplies sort and user keys.
    ''' </summary>
    Public Property Template As Object
        Get
            Return Fields("Template".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Template".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Enable_RTP As Object
        Get
            Return Fields("Enable_RTP".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Enable_RTP".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Sort is both read and written inside Map's template loop. The getter returns the current
    ''' Fields entry, so a value set by one row is seen by the blank test on the next.
    ''' </summary>
    Public Property Sort As Object
        Get
            Return Fields("Sort".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Sort".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User1 is filled first from AlternateReference2 and, if still blank, from the template's
    ''' STK_SORT_KEY1 column.
    ''' </summary>
    Public Property User1 As Object
        Get
            Return Fields("User1".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User1".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User2 takes AlternateReference3 first and falls back to STK_SORT_KEY2.
    ''' </summary>
    Public Property User2 As Object
        Get
            Return Fields("User2".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User2".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User3 takes AlternateReference4 first and falls back to STK_SORT_KEY3. It is the last of the
    ''' four keys Map can take from a template.
    ''' </summary>
    Public Property User3 As Object
        Get
            Return Fields("User3".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User3".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Minimum and Maximum are decimal (14) parameters that keep Nothing, since Map assigns no
    ''' stock levels.
    ''' </summary>
    Public Property Minimum As Object
        Get
            Return Fields("Minimum".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Minimum".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Maximum As Object
        Get
            Return Fields("Maximum".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Maximum".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Bin receives item.BinLocation in Map.
    ''' </summary>
    Public Property Bin As Object
        Get
            Return Fields("Bin".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Bin".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Notes carries item.InternalNotes. Append_Notes, below, is a separate parameter that Map
    ''' leaves unset.
    ''' </summary>
    Public Property Notes As Object
        Get
            Return Fields("Notes".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Notes".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Append_Notes As Object
        Get
            Return Fields("Append_Notes".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Append_Notes".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Superseded, Level and Pic_Loc have properties but no assignment anywhere in this class.
    ''' </summary>
    Public Property Superseded As Object
        Get
            Return Fields("Superseded".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Superseded".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Level As Object
        Get
            Return Fields("Level".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Level".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Pic_Loc As Object
        Get
            Return Fields("Pic_Loc".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Pic_Loc".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Buy_Weight, Buy_Desc, Sell_Weight and Sell_Desc keep their Nothing starting values through
    ''' Map.
    ''' </summary>
    Public Property Buy_Weight As Object
        Get
            Return Fields("Buy_Weight".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Buy_Weight".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Buy_Desc As Object
        Get
            Return Fields("Buy_Desc".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Buy_Desc".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Sell_Weight As Object
        Get
            Return Fields("Sell_Weight".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Sell_Weight".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Sell_Desc As Object
        Get
            Return Fields("Sell_Desc".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Sell_Desc".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Sell_Price and Cost_Price are the only price parameters Map sets. Standard_Cost stays
    ''' Nothing.
    ''' </summary>
    Public Property Sell_Price As Object
        Get
            Return Fields("Sell_Price".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Sell_Price".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Cost_Price As Object
        Get
            Return Fields("Cost_Price".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Cost_Price".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Standard_Cost As Object
        Get
            Return Fields("Standard_Cost".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Standard_Cost".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Web and Special_Date start as Nothing. A caller must supply any value they need.
    ''' </summary>
    Public Property Web As Object
        Get
            Return Fields("Web".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Web".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Special_Date As Object
        Get
            Return Fields("Special_Date".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Special_Date".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Mass, Origin, Comm_Code and Supp_Units are left at Nothing by Map.
    ''' </summary>
    Public Property Mass As Object
        Get
            Return Fields("Mass".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Mass".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Origin As Object
        Get
            Return Fields("Origin".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Origin".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Comm_Code As Object
        Get
            Return Fields("Comm_Code".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Comm_Code".ToLowerInvariant) = value
        End Set
    End Property

    Public Property Supp_Units As Object
        Get
            Return Fields("Supp_Units".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Supp_Units".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Char1 to User_Char6 form the first block of user text fields. User_Char7 onward sit
    ''' later in the class but use the same key pattern.
    ''' </summary>
    Public Property User_Char1 As Object
        Get
            Return Fields("User_Char1".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char1".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char2 As Object
        Get
            Return Fields("User_Char2".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char2".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char3 As Object
        Get
            Return Fields("User_Char3".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char3".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char4 As Object
        Get
            Return Fields("User_Char4".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char4".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char5 As Object
        Get
            Return Fields("User_Char5".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char5".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char6 As Object
        Get
            Return Fields("User_Char6".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char6".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Date1 to User_Date3 hold whatever a caller sets, and Nothing otherwise.
    ''' </summary>
    Public Property User_Date1 As Object
        Get
            Return Fields("User_Date1".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date1".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date2 As Object
        Get
            Return Fields("User_Date2".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date2".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date3 As Object
        Get
            Return Fields("User_Date3".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date3".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Flag1 to User_Flag3 map to smallint parameters. Map does not touch them, so a caller's
    ''' value survives Map.
    ''' </summary>
    Public Property User_Flag1 As Object
        Get
            Return Fields("User_Flag1".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag1".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag2 As Object
        Get
            Return Fields("User_Flag2".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag2".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag3 As Object
        Get
            Return Fields("User_Flag3".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag3".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Number1 to User_Number3 are decimal (14) parameters left at Nothing.
    ''' </summary>
    Public Property User_Number1 As Object
        Get
            Return Fields("User_Number1".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number1".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number2 As Object
        Get
            Return Fields("User_Number2".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number2".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number3 As Object
        Get
            Return Fields("User_Number3".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number3".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Primary_Key reads the 0 seeded in GenerateBlank unless a caller sets it. Map and SetUpsert
    ''' leave it alone, even when SetUpsert marks an edit.
    ''' </summary>
    Public Property Primary_Key As Object
        Get
            Return Fields("Primary_Key".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Primary_Key".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Source reads an empty string by default. Only a caller's write changes it.
    ''' </summary>
    Public Property Source As Object
        Get
            Return Fields("Source".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Source".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' None of the four works-order analysis properties is assigned in this class. They exist for
    ''' callers.
    ''' </summary>
    Public Property WorksOrderIssueAnalysis As Object
        Get
            Return Fields("WorksOrderIssueAnalysis".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("WorksOrderIssueAnalysis".ToLowerInvariant) = value
        End Set
    End Property

    Public Property WorksOrderWriteOffAnalysis As Object
        Get
            Return Fields("WorksOrderWriteOffAnalysis".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("WorksOrderWriteOffAnalysis".ToLowerInvariant) = value
        End Set
    End Property

    Public Property WorksOrderScrapAnalysis As Object
        Get
            Return Fields("WorksOrderScrapAnalysis".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("WorksOrderScrapAnalysis".ToLowerInvariant) = value
        End Set
    End Property

    Public Property WorksOrderFinishedAnalysis As Object
        Get
            Return Fields("WorksOrderFinishedAnalysis".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("WorksOrderFinishedAnalysis".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' MinimumBuildQuantity lowercases to "minimumbuildquantity", with no underscores, matching the
    ''' spelling in GenerateBlank exactly.
    ''' </summary>
    Public Property MinimumBuildQuantity As Object
        Get
            Return Fields("MinimumBuildQuantity".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("MinimumBuildQuantity".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' BatchQuantity, like MinimumBuildQuantity, keeps its seeded value through Map.
    ''' </summary>
    Public Property BatchQuantity As Object
        Get
            Return Fields("BatchQuantity".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("BatchQuantity".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' WorksOrderDuration holds 0 until a caller sets it. Map does not touch it.
    ''' </summary>
    Public Property WorksOrderDuration As Object
        Get
            Return Fields("WorksOrderDuration".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("WorksOrderDuration".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' "ExcludeFromLists" lowercases to "excludefromlists", the exact key registered in
    ''' GenerateBlank. A rename that changes any letter, not just case, breaks the link.
    ''' </summary>
    Public Property ExcludeFromLists As Object
        Get
            Return Fields("ExcludeFromLists".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("ExcludeFromLists".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' Service starts at 0 and is not tied to any ProductItem value.
    ''' </summary>
    Public Property Service As Object
        Get
            Return Fields("Service".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("Service".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Char7 to User_Char20 work exactly like the earlier user text properties.
    ''' </summary>
    Public Property User_Char7 As Object
        Get
            Return Fields("User_Char7".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char7".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char8 As Object
        Get
            Return Fields("User_Char8".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char8".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char9 As Object
        Get
            Return Fields("User_Char9".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char9".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char10 As Object
        Get
            Return Fields("User_Char10".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char10".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char11 As Object
        Get
            Return Fields("User_Char11".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char11".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char12 As Object
        Get
            Return Fields("User_Char12".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char12".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char13 As Object
        Get
            Return Fields("User_Char13".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char13".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char14 As Object
        Get
            Return Fields("User_Char14".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char14".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char15 As Object
        Get
            Return Fields("User_Char15".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char15".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char16 As Object
        Get
            Return Fields("User_Char16".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char16".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char17 As Object
        Get
            Return Fields("User_Char17".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char17".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char18 As Object
        Get
            Return Fields("User_Char18".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char18".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char19 As Object
        Get
            Return Fields("User_Char19".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char19".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Char20 As Object
        Get
            Return Fields("User_Char20".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Char20".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Number4 to User_Number20 use the same lowercase-key pattern, and Map leaves them all at
    ''' Nothing.
    ''' </summary>
    Public Property User_Number4 As Object
        Get
            Return Fields("User_Number4".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number4".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number5 As Object
        Get
            Return Fields("User_Number5".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number5".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number6 As Object
        Get
            Return Fields("User_Number6".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number6".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number7 As Object
        Get
            Return Fields("User_Number7".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number7".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number8 As Object
        Get
            Return Fields("User_Number8".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number8".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number9 As Object
        Get
            Return Fields("User_Number9".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number9".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number10 As Object
        Get
            Return Fields("User_Number10".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number10".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number11 As Object
        Get
            Return Fields("User_Number11".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number11".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number12 As Object
        Get
            Return Fields("User_Number12".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number12".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number13 As Object
        Get
            Return Fields("User_Number13".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number13".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number14 As Object
        Get
            Return Fields("User_Number14".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number14".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number15 As Object
        Get
            Return Fields("User_Number15".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number15".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number16 As Object
        Get
            Return Fields("User_Number16".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number16".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number17 As Object
        Get
            Return Fields("User_Number17".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number17".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number18 As Object
        Get
            Return Fields("User_Number18".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number18".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number19 As Object
        Get
            Return Fields("User_Number19".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number19".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Number20 As Object
        Get
            Return Fields("User_Number20".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Number20".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Date4 to User_Date10 are caller-only, with Nothing as their starting value.
    ''' </summary>
    Public Property User_Date4 As Object
        Get
            Return Fields("User_Date4".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date4".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date5 As Object
        Get
            Return Fields("User_Date5".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date5".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date6 As Object
        Get
            Return Fields("User_Date6".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date6".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date7 As Object
        Get
            Return Fields("User_Date7".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date7".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date8 As Object
        Get
            Return Fields("User_Date8".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date8".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date9 As Object
        Get
            Return Fields("User_Date9".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date9".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Date10 As Object
        Get
            Return Fields("User_Date10".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Date10".ToLowerInvariant) = value
        End Set
    End Property

    ''' <summary>
    ''' User_Flag4 to User_Flag10 are the last properties that lowercase their own names. The three
    ''' that follow use fixed keys instead.
    ''' </summary>
    Public Property User_Flag4 As Object
        Get
            Return Fields("User_Flag4".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag4".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag5 As Object
        Get
            Return Fields("User_Flag5".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag5".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag6 As Object
        Get
            Return Fields("User_Flag6".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag6".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag7 As Object
        Get
            Return Fields("User_Flag7".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag7".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag8 As Object
        Get
            Return Fields("User_Flag8".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag8".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag9 As Object
        Get
            Return Fields("User_Flag9".ToLowerInvariant)
        End Get
        Set(value As Object)
            Fields("User_Flag9".ToLowerInvariant) = value
        End Set
    End Property

    Public Property User_Flag10 As Object
        Get
            Return Fields("User_Flag10".ToLowerInvariant)
        End Get
        Set(value As Object)
            ' A value written to User_Flag10 survives Map, since Map does not assign any user
            ' flag.
            Fields("User_Flag10".ToLowerInvariant) = value
        End Set
    End Property
    ''' <summary>
    ''' These three use literal lowercase keys, the same strings ToLowerInvariant would give from
    ''' their names.
    ''' </summary>
    Public Property WarrantyCode As Object
        Get
            ' This getter returns whatever Map or a caller stored last, starting from the Nothing
            ' seeded in GenerateBlank.
            Return Fields("warrantycode")
        End Get
        Set(value As Object)
            Fields("warrantycode") = value
        End Set
    End Property

    Public Property WarrantyTracked As Object
        Get
            ' warrantytracked gets item.WarrantyDefault in Map, replacing the seeded Nothing.
            Return Fields("warrantytracked")
        End Get
        Set(value As Object)
            Fields("warrantytracked") = value
        End Set
    End Property

    Public Property Barcode As Object
        Get
            ' Barcode reads the barcode entry registered among the analysis fields in
            ' GenerateBlank.
            Return Fields("barcode")
        End Get
        Set(value As Object)
            ' Map assigns barcode unconditionally, so a value set here before Map runs is lost.
            Fields("barcode") = value
        End Set
    End Property
End Class
End Namespace
