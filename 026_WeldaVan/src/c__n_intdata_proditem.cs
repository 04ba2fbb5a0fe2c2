/*
 * Loads one product item's detail data into ids_data by operating company and product code, then
 * converts its stored quantity and price columns to and from formatted text. Quantity conversions
 * go through a quantity helper set up from the row's type, decimals, factor and split flag.
 * Currency conversions go through a currency helper whose decimal places come from the sell or
 * cost decimal columns and whose mask comes from the home currency table for the row's operating
 * company. Both helpers live in instance fields and are set up again on each call, so a helper a
 * caller already holds changes when another method runs. load must fill ids_data first: with no
 * rows, most conversion methods return an empty string, null, zero or -1, and the quantity
 * conversions need exactly one row.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using System;
using System.ComponentModel;
using WeldaVan;

[PBGroup("n_intdata_proditem", PBGroupType.NVO, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_proditem : c__n_internaldataobj_detail
{
    
    /// <summary>
    /// Quantity helper created on first use by getquantityobject and reused afterwards; every call
    /// to getquantityobject overwrites its type, decimals, factor and split setting from the
    /// requested row.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_proditemquantity")]
    protected c__n_com_proditemquantity io_proditemquantity;
    
    /// <summary>
    /// Currency helper created on first use by getcurrencyobject and shared by every currency
    /// method here; each caller sets decimals, mask or conversion rate before using it, because
    /// earlier calls leave their own settings behind.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_currencyvalue")]
    protected c__n_com_currencyvalue io_currencyvalue;
    
    [PBFunction(new string[] {
            "string",
            "string"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBLong load(PBString operatingcompany, PBString productcode)
    {
        // Operating company and product code are passed in that order as the two retrieval
        // arguments for ids_data; the integer result of the retrieve wrapper is widened to a long.
        return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {
                        1,
                        2}, false), new PBString[] {
                        operatingcompany,
                        productcode}).ToUnbounded(typeof(PBAny)));
    }
    
    [PBFunction(new string[] {
            "long",
            "long",
            "integer",
            "integer"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBString convertdatabasequantity(PBLong row, PBLong databasequantity, PBInt formatstyle, PBInt roundingstyle)
    {
        PBInt li_decimals = 0;
        PBString is_return = "";
        c__n_com_proditemquantity lnvo_itemquantity = null;
        // The quantity conversion runs only when exactly one detail row is loaded; zero or several
        // rows give an empty string.
        if (this.rowcount() != 1)
        {
            return "";
        }
        lnvo_itemquantity = this.getquantityobject(row);
        // The database quantity is turned into text and parsed with format style 0.
        // convertformattedquantity reads its result back with getquantity(0), so style 0 is the
        // form both methods use for the stored number. A setquantity result of zero or less means
        // the value was rejected, and the method returns an empty string.
        if (lnvo_itemquantity.setquantity(PBSystemFunctions.String(databasequantity), 0, roundingstyle) > 0)
        {
            is_return = lnvo_itemquantity.getquantity(formatstyle);
        }
        else
        {
            is_return = "";
        }
        return is_return;
    }
    
    [PBFunction(new string[] {
            "long",
            "string",
            "integer",
            "integer"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBLong convertformattedquantity(PBLong row, PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
    {
        PBInt li_decimals = 0;
        PBLong ll_return = 0L;
        c__n_com_proditemquantity lnvo_itemquantity = null;
        // Zero rows or more than one row give 0, and so does a rejected quantity, so a caller
        // cannot tell these cases apart from a real quantity of zero.
        if (this.rowcount() != 1)
        {
            return 0;
        }
        lnvo_itemquantity = this.getquantityobject(row);
        if (lnvo_itemquantity.setquantity(formattedquantity, formatstyle, roundingstyle) > 0)
        {
            // The parsed quantity is read back in style 0 and converted to a long, which is the
            // form convertdatabasequantity accepts, so the two methods convert in opposite
            // directions.
            ll_return = PBSystemFunctions.Long(lnvo_itemquantity.getquantity(0));
        }
        else
        {
            ll_return = 0;
        }
        return ll_return;
    }
    
    [PBFunction(new string[] {
            "long"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual c__n_com_currencyvalue getcurrencyobject(PBLong row)
    {
        // The helper is created only when the field does not hold a valid object. The row argument
        // is not used, so every row shares one currency helper.
        if (!PBSystemFunctions.IsValid(this.io_currencyvalue))
        {
            this.io_currencyvalue = this.getappobj().getobjectfactory().getcurrencyvalue();
        }
        return this.io_currencyvalue;
    }
    
    [PBFunction(new string[] {
            "long"}, PBModifier.Protected | PBModifier.Virtual)]
    public virtual c__n_com_proditemquantity getquantityobject(PBLong row)
    {
        PBInt li_decimals = 0;
        PBInt li_factor = 0;
        PBInt li_factor_denom = 0;
        PBBoolean lb_allowsplit = false;
        PBString ls_quantity_type = "";
        if (!PBSystemFunctions.IsValid(this.io_proditemquantity))
        {
            this.io_proditemquantity = this.getappobj().getobjectfactory().getproditemquantity();
        }
        // The quantity type is upper-cased before it is passed on, so lower-case type codes in the
        // row behave the same as upper-case ones.
        ls_quantity_type = PBSystemFunctions.Upper(this.getitem(row, "proditem_qtytype"));
        li_decimals = (PBInt)this.getitemnumber(row, "proditem_qtydecimal");
        li_factor = (PBInt)this.getitemnumber(row, "proditem_qtyfactor");
        // Splitting is allowed only when the flag column equals exactly 1; any other number turns
        // splitting off.
        lb_allowsplit = this.getitemnumber(row, "proditem_allowsplit") == 1;
        this.io_proditemquantity.setquantitytype(ls_quantity_type);
        this.io_proditemquantity.setquantitydecimals(li_decimals);
        this.io_proditemquantity.setquantityfactor(li_factor);
        this.io_proditemquantity.setallowsplit(lb_allowsplit);
        return this.io_proditemquantity;
    }
    
    [PBFunction(new string[] {
            "long",
            "string",
            "string",
            "string",
            "integer",
            "integer"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBInt setitemcurrency(PBLong row, PBString column, PBString currencyvalue, PBString currencycode, PBInt formatstyle, PBInt roundingstyle)
    {
        PBLong ll_detailrow = 0L;
        PBLong li_decimals = 0L;
        PBString ls_configreturn = "";
        c__n_com_currencyvalue lnvo_object = null;
        // Decimal places are always read from the first detail row, while the value is written
        // later to the row argument.
        if (this.rowcount() > 0)
        {
            ll_detailrow = 1;
        }
        else
        {
            return -1;
        }
        // Any non-empty currency code raises an error through the application error object and
        // returns -1 without changing the row.
        if (currencycode != "")
        {
            this.getappobj().geterror().throwerror("Product Item", "The Proditem.SetItemCurrency function does not support foreign currencies");
            return -1;
        }
        column = PBSystemFunctions.Lower(column);
        // Decimal places default to 2. The three selling-price columns use proditem_selldecimals
        // and proditem_prodcost uses proditem_costdecimals. The column name is lower-cased first
        // so these comparisons ignore case.
        li_decimals = 2;
        if ((column == "proditem_prodsell") || (column == "proditem_saleprice") || (column == "proditem_nextprice"))
        {
            li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_selldecimals"));
        }
        if ((column == "proditem_prodcost"))
        {
            li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_costdecimals"));
        }
        lnvo_object = this.getcurrencyobject(row);
        lnvo_object.setcurrencydecimals((PBInt)li_decimals);
        // The value is parsed with the caller's format and rounding style at a conversion rate of
        // 1. It is then read back in style 0 with rounding style 1 and no symbol, and that is the
        // form written to the column.
        lnvo_object.setbaseconversionrate(1, true);
        lnvo_object.setcurrencyvalue(currencyvalue, formatstyle, roundingstyle);
        ls_configreturn = lnvo_object.getcurrencyvalue(0, 1, false);
        // Only a non-empty converted value is written. An unparseable input returns -1 and leaves
        // the row unchanged; otherwise the method returns setitem's own result.
        if (ls_configreturn > "")
        {
            return this.setitem(row, column, ls_configreturn);
        }
        return -1;
    }
    
    [PBFunction(new string[] {
            "long",
            "string",
            "string",
            "integer",
            "boolean"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBString getitemcurrencymask(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBBoolean includesymbol)
    {
        PBLong ll_detailrow = 0L;
        PBLong li_decimals = 0L;
        PBString ls_return = "";
        PBString ls_opcocode = "";
        PBString lds_mask = "";
        PBString ls_db_currmask = "";
        c__n_com_currencyvalue lnvo_object = null;
        // ls_return is set to null so that an empty data store returns null. A foreign currency
        // code returns an empty string instead.
        ls_return.SetNull();
        if (this.rowcount() > 0)
        {
            ll_detailrow = 1;
        }
        else
        {
            return ls_return;
        }
        if (currencycode != "")
        {
            this.getappobj().geterror().throwerror("Product Item", "The Proditem.GetItemCurrencyMask function does not support foreign currencies");
            return "";
        }
        column = PBSystemFunctions.Lower(column);
        // A column of "1" stands for the default selling price and is mapped to proditem_prodsell,
        // so it gets the selling decimal places.
        if ((column == "1"))
        {
            column = "proditem_prodsell";
        }
        li_decimals = 2;
        if ((column == "proditem_prodsell") || (column == "proditem_saleprice") || (column == "proditem_nextprice"))
        {
            li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_selldecimals"));
        }
        if ((column == "proditem_prodcost"))
        {
            li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_costdecimals"));
        }
        ls_opcocode = this.getitem(ll_detailrow, "proditem_opco_code");
        // The home currency mask for the row's operating company is selected again and again until
        // f_validateconnection accepts the data store's transaction. The select therefore repeats
        // for as long as that check fails.
        do
        {
            IPBValue[] lv_outputs = new IPBValue[] { ls_db_currmask };
            IPBValue[] lv_inputs = new IPBValue[] { ls_opcocode };
            DBStatement lst_select = new DBStatement(
                new DBStatement(new string[] {
                        "select \"currmask\"  from dba.homecurrency    where dba.homecurrency.opco_code = ",
                        " "}, lv_inputs),
                new DBOutputVarInfo[] { new DBOutputVarInfo(false) });
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, lst_select, lv_inputs, lv_outputs, new PBDataType[] { (PBDataType)10 }, (PBTransaction)this.ids_data.itr_object);
            ls_db_currmask = (PBString)lv_outputs[0];
        } while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
        lnvo_object = this.getcurrencyobject(row);
        lnvo_object.setcurrencydecimals((PBInt)li_decimals);
        // The helper receives this item's decimals and the home mask, and then produces the mask
        // in the caller's format style, with or without the currency symbol.
        lnvo_object.setcurrencymask(ls_db_currmask);
        lds_mask = lnvo_object.getcurrencymask(formatstyle, includesymbol);
        return lds_mask;
    }
    
    [PBFunction(new string[] {
            "long",
            "string",
            "string",
            "integer",
            "integer",
            "boolean"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
    {
        PBLong ll_detailrow = 0L;
        PBLong li_baseconversionrate = 0L;
        PBLong li_currencymult = 0L;
        PBLong li_decimals = 0L;
        PBString ls_return = "";
        PBString ls_config = "";
        PBString ls_opcocode = "";
        PBString ls_db_currmask = "";
        PBString ls_db_fcurrcode = "";
        c__n_com_currencyvalue lnvo_object = null;
        ls_return.SetNull();
        if (this.rowcount() > 0)
        {
            ll_detailrow = 1;
        }
        else
        {
            return ls_return;
        }
        column = PBSystemFunctions.Lower(column);
        // A column of "1" hands the work to getdefaultsellingprice for today's date. That method
        // rejects any non-empty currency code, so with "1" only the home currency is possible.
        if ((column == "1"))
        {
            return this.getdefaultsellingprice(row, PBSystemFunctions.Today(), currencycode, formatstyle, roundingstyle, includesymbol);
        }
        else
        {
            li_decimals = 2;
            if ((column == "proditem_prodsell") || (column == "proditem_saleprice") || (column == "proditem_nextprice"))
            {
                li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_selldecimals"));
            }
            if ((column == "proditem_prodcost"))
            {
                li_decimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_costdecimals"));
            }
        }
        // The column value is read as stored. Below it is parsed with style 0 and rounding style 1
        // at a conversion rate of 1, with the home mask and the column's decimal places, before
        // any foreign currency settings are applied.
        ls_config = this.getitem(ll_detailrow, column);
        ls_opcocode = this.getitem(ll_detailrow, "proditem_opco_code");
        do
        {
            IPBValue[] lv_outputs = new IPBValue[] { ls_db_currmask };
            IPBValue[] lv_inputs = new IPBValue[] { ls_opcocode };
            DBStatement lst_select = new DBStatement(
                new DBStatement(new string[] {
                        "select \"currmask\"  from dba.homecurrency    where dba.homecurrency.opco_code = ",
                        " "}, lv_inputs),
                new DBOutputVarInfo[] { new DBOutputVarInfo(false) });
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, lst_select, lv_inputs, lv_outputs, new PBDataType[] { (PBDataType)10 }, (PBTransaction)this.ids_data.itr_object);
            ls_db_currmask = (PBString)lv_outputs[0];
        } while (!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
        lnvo_object = this.getcurrencyobject(row);
        lnvo_object.setcurrencydecimals((PBInt)li_decimals);
        lnvo_object.setbaseconversionrate(1, true);
        lnvo_object.setcurrencymask(ls_db_currmask);
        lnvo_object.setcurrencyvalue(ls_config, 0, 1);
        // With a currency code, the foreign currency row for that code and the item's operating
        // company supplies the code, decimals, rate, multiplier flag and mask. The home settings
        // are replaced only when the returned code is non-empty, so an unknown code formats the
        // value in the home currency.
        if (currencycode > "")
        {
            IPBValue[] lv_foutputs = new IPBValue[] {
                    ls_db_fcurrcode,
                    li_decimals,
                    li_baseconversionrate,
                    li_currencymult,
                    ls_db_currmask};
            IPBValue[] lv_finputs = new IPBValue[] {
                    currencycode,
                    ls_opcocode};
            DBStatement lst_fselect = new DBStatement(
                new DBStatement(new string[] {
                        "select fcurrcode,fcurrdec,fcurrrate,fcurrmult,fcurrmask     from dba.fcurrency    where fcurrcode = ",
                        " and opco_code = ",
                        "    "}, lv_finputs),
                new DBOutputVarInfo[] {
                        new DBOutputVarInfo(false),
                        new DBOutputVarInfo(false),
                        new DBOutputVarInfo(false),
                        new DBOutputVarInfo(false),
                        new DBOutputVarInfo(false)});
            PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, lst_fselect, lv_finputs, lv_foutputs, new PBDataType[] {
                    (PBDataType)10,
                    (PBDataType)8,
                    (PBDataType)8,
                    (PBDataType)8,
                    (PBDataType)10}, (PBTransaction)this.ids_data.itr_object);
            ls_db_fcurrcode = (PBString)lv_foutputs[0];
            li_decimals = (PBLong)lv_foutputs[1];
            li_baseconversionrate = (PBLong)lv_foutputs[2];
            li_currencymult = (PBLong)lv_foutputs[3];
            ls_db_currmask = (PBString)lv_foutputs[4];
            if (ls_db_fcurrcode != "")
            {
                lnvo_object.setcurrencydecimals((PBInt)li_decimals);
                // The stored rate is scaled by 0.0001: a stored fcurrrate of 12500 becomes a rate
                // of 1.25. The second argument is true only when fcurrmult equals 1.
                lnvo_object.setbaseconversionrate(((PBDecimal)li_baseconversionrate * new PBDecimal(0.0001M)).ToPBDecimal(-1), li_currencymult == 1);
                lnvo_object.setcurrencymask(ls_db_currmask);
            }
        }
        // The final string uses the caller's format style, rounding style and symbol flag,
        // whichever currency settings ended up on the helper.
        ls_config = lnvo_object.getcurrencyvalue(formatstyle, roundingstyle, includesymbol);
        return ls_config;
    }
    
    [PBFunction(new string[] {
            "long",
            "date",
            "string",
            "integer",
            "integer",
            "boolean"}, PBModifier.Public | PBModifier.Virtual)]
    public virtual PBString getdefaultsellingprice(PBLong row, PBDate pricedate, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
    {
        PBLong ll_detailrow = 0L;
        PBLong li_currentprice = 0L;
        PBLong li_saleprice = 0L;
        PBLong li_nextprice = 0L;
        PBLong li_currentdecimals = 0L;
        PBLong li_price = 0L;
        PBDate ld_salefrom = PBDate.DefaultValue;
        PBDate ld_saleto = PBDate.DefaultValue;
        PBDate ld_nextpricestart = PBDate.DefaultValue;
        PBString ds_string = "";
        PBString ls_return = "";
        c__n_com_currencyvalue lnvo_object = null;
        ls_return.SetNull();
        if (this.rowcount() > 0)
        {
            ll_detailrow = 1;
        }
        else
        {
            return ls_return;
        }
        if (currencycode != "")
        {
            this.getappobj().geterror().throwerror("Product Item", "The GetSellingPrice function does not support foreign currencies");
            return "";
        }
        // Prices are read as whole numbers and formatted with proditem_selldecimals. The current,
        // next and sale prices all use the same decimal places.
        li_currentdecimals = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_selldecimals"));
        li_currentprice = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_Prodsell"));
        li_saleprice = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_saleprice"));
        li_nextprice = PBSystemFunctions.Long(this.getitem(ll_detailrow, "proditem_nextprice"));
        ld_salefrom = PBSystemFunctions.Date(this.getitem(ll_detailrow, "proditem_salefrom"));
        ld_saleto = PBSystemFunctions.Date(this.getitem(ll_detailrow, "proditem_saleto"));
        ld_nextpricestart = PBSystemFunctions.Date(this.getitem(ll_detailrow, "proditem_nextpricestart"));
        li_price = li_currentprice;
        // A date at or before the 1970 cutoff in the code counts as unset. The next price applies
        // from its start date onwards with no end date.
        if (ld_nextpricestart > PBSystemFunctions.Date("1970-01-01") && pricedate >= ld_nextpricestart)
        {
            li_price = li_nextprice;
        }
        // The sale check comes after the next-price check, so a sale wins. For example, a price
        // date after the next-price start and inside the sale window gives the sale price. The
        // window includes both the from and to dates.
        if (ld_salefrom > PBSystemFunctions.Date("1970-01-01") && pricedate >= ld_salefrom && pricedate <= ld_saleto)
        {
            li_price = li_saleprice;
        }
        lnvo_object = this.getcurrencyobject(row);
        lnvo_object.setcurrencydecimals((PBInt)li_currentdecimals);
        lnvo_object.setbaseconversionrate(1, true);
        // The chosen price is passed as text in style 0 with rounding style 1 at a rate of 1, then
        // formatted in the caller's style.
        lnvo_object.setcurrencyvalue(PBSystemFunctions.String(li_price), 0, 1);
        ls_return = lnvo_object.getcurrencyvalue(formatstyle, roundingstyle, includesymbol);
        return ls_return;
    }
    
    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }
    
    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }
    
    [PBEvent("constructor"), PBEventToken((PBEventTokens)76)]
    public override PBLong constructor()
    {
        PBLong ll_rowcount = 0L;
        // The base constructor runs first; the data object name is then assigned to ids_data, so
        // ids_data must already exist by this line.
        base.constructor();
        // The data store uses the offline product item detail data object, whose columns every
        // getitem call in this class refers to.
        this.ids_data.DataObject = "d_detail_proditem_offline";
        return 0;
    }
    
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBInt returnValue;
        // The arguments are copied into a new unbounded any array before the data store's safe
        // retrieve is called, so the call always receives that array type whatever array the
        // caller built.
        PBArray __pbuse__args = new PBUnboundedAnyArray();
        __pbuse__args.AssignFrom(args);
        returnValue = this__object.of_saferetrieve_1_1875022546(__pbuse__args);
        return returnValue;
    }
    
    public c__n_intdata_proditem()
    {
        this._init();
    }
    
    public static explicit operator c__n_intdata_proditem(PBAny v)
    {
        // A PBAny that holds an unbounded any array becomes a new instance filled from that array.
        // A fill result of zero or less gives null.
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray va = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_proditem instance = new c__n_intdata_proditem();
            if (instance.FromUnboundedAnyArray(va) > 0)
            {
                return instance;
            }
            return null;
        }
        // Any other content is cast directly, and a value of a different type makes the cast throw
        // an InvalidCastException.
        return (c__n_intdata_proditem)v.Value;
    }
}
