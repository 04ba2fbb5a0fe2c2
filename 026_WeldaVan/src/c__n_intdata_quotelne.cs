/*
 * Fills in default values for a quote line from its quote header, product, customer ledger and
 * stock-by-warehouse data objects, or hands the whole job to calculatedefaults_new when the "use
 * database pricing" option is "1". Header discount settings are read first. Cached per-company
 * flags, refreshed by one SQL select when the company changes, decide whether warehouse prices are
 * checked later. A blank product reference resets the line to empty defaults. When the product
 * object has a row, its descriptions, quantity rules, prices and discount flags are copied onto
 * the line, then warehouse overrides are applied and VAT is recalculated.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

internal partial class c__n_intdata_quotelne:c__n_internaldataobj_detail
{

  [PBFunction("calculatedefaults",new string[] {},PBModifier.None,(PBFunctionType)4)]
  public virtual PBInt calculatedefaults()
  {
    PBString ls_opco;
    PBString ls_product;
    PBString ls_desc;
    PBString ls_memo;
    PBString ls_allowsplit;
    PBString ls_qtytype;
    PBString ls_qtyfactorw;
    PBString ls_qtydecimals;
    PBString ls_stdunit;
    PBString ls_costcurr;
    PBString ls_sellcurr;
    PBString ls_purcurr;
    PBString ls_userid;
    PBString ls_overwritedesc;
    PBInt li_overalldiscounttype;
    PBLong ll_rowcount;
    PBDecimal ldc_sellprice = new PBDecimal(new decimal(0));
    PBString ls_warehousecode;
    c__n_comdata_proditem lo_proditem;
    c__n_comdata_sledger lo_sledger;
    c__n_comdata_stockbywarehouse lo_stockbywarehouse;
    if ((bool)(getappobj().getsystemoption(new PBString("use database pricing")) == new PBString("1")))
    {
      return calculatedefaults_new();
    }
    // The quote number is read into ls_product only for this emptiness check; ls_product is later
    // reused for the product reference.
    ls_product = this.getitem(1L,new PBString("quotelne_quoteno"));
    if ((bool)(ls_product == new PBString("")))
    {
      // -1 signals that there is no quote number; the success path returns a row count, so callers
      // can tell the cases apart.
      return new PBInt(-1);
    }
    // The header's compound-overall-discount setting chooses among the three discount branches
    // used below: 1, 0 and -1.
    li_overalldiscounttype = (PBInt)this.getquoteheaderobject().getitemnumber(1L,new PBString("quotehdr_compoundoveralldiscount"));
    // ldc_sellprice holds the header's overall discount percent until the warehouse step reuses it
    // for prices. The percent is only read by the case-0 branches, which run before that reuse.
    ldc_sellprice.AssignFrom((PBDecimal)this.getquoteheaderobject().getitemnumber(1L,new PBString("quotehdr_overalldiscountpercent")));
    ls_opco = this.getquoteheaderobject().getitem(1L,new PBString("quotehdr_opco_code"));
    PBSystemFunctions.Long((PBAny)ls_product);
    // A line number that is blank or "0" means the line has no position yet, so it is given
    // position 0.
    if ((bool)(this.getitem(1L,new PBString("quotelne_lineno")) == new PBString("") | this.getitem(1L,new PBString("quotelne_lineno")) == new PBString("0")))
    {
      this.setlineposition(0L);
    }
    IPBValue[] inv;
    // The is_/ii_exists_stockbywarehouse fields cache, per operating company, whether any
    // warehouse row has a sell price or cost price. The query runs only when the quote's company
    // differs from the cached one, so repeated calls for the same company make no database trip.
    if ((bool)(is_exists_stockbywarehouse_opco != ls_opco))
    {
      // Both flags are preset to 1 before the query, so a select that fills nothing still leaves
      // the warehouse price check enabled.
      ii_exists_stockbywarehouse_sellprice = new PBInt(1);
      ii_exists_stockbywarehouse_costprice = new PBInt(1);
      // The company is recorded before the query runs, so a later call for the same company skips
      // the query even if this one returned nothing.
      is_exists_stockbywarehouse_opco = ls_opco;
      // The select is repeated for as long as f_validateconnection reports the connection as not
      // valid; each pass rebuilds the statement and reruns it on ids_data's transaction.
      do
      {
        inv = new IPBValue[2];
        inv[0] = (IPBValue)ii_exists_stockbywarehouse_sellprice;
        inv[1] = (IPBValue)ii_exists_stockbywarehouse_costprice;
        nint RTThis = ((PBSessionBase)PBSession.CurrentSession).RTThis;
        // Each of the two columns is 1 if the company has at least one warehouse row with a
        // non-null sellprice (first) or costprice (second), else 0. The sys.dummy single-row table
        // lets both tests come back in one row.
        string[] sql_text = new string[] {"select if exists (select *from dba.stockbywarehouse where opco = "," and sellprice is not null)then 1 else 0 endif,   if exists (select *from dba.stockbywarehouse where opco = "," and costprice is not null)then 1 else 0 endif     from sys.dummy "};
        IPBValue[] sql_params = new IPBValue[] {ls_opco,ls_opco};
        DBStatement sql_stmt = new DBStatement(sql_text,sql_params);
        DBOutputVarInfo[] sql_outinfo = new DBOutputVarInfo[] {new DBOutputVarInfo(false),new DBOutputVarInfo(false)};
        DBStatement sql_select = new DBStatement(sql_stmt,sql_outinfo);
        IPBValue[] sql_args = new IPBValue[] {ls_opco,ls_opco};
        IPBValue[] sql_results = inv;
        PBDataType[] sql_types = new PBDataType[] {PBDataType.PBInt,PBDataType.PBInt};
        PBSQL.Select(RTThis,sql_select,sql_args,sql_results,sql_types,(PBTransaction)ids_data.itr_object);
        ii_exists_stockbywarehouse_sellprice = (PBInt)inv[0];
        ii_exists_stockbywarehouse_costprice = (PBInt)inv[1];
      }
      while ((bool)!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
    }
    // The line's product reference decides between blanking the line here and copying product data
    // below.
    ls_product = this.getitem(1L,new PBString("quotelne_cn_ref"));
    this.setitem(1L,new PBString("quotelne_opco_code"),ls_opco);
    // A reference that is null, or only spaces, counts as no product, so every product-derived
    // field is reset to neutral values: a "D" quantity type, zero quantities, 2 decimals, and zero
    // price and cost with no currency.
    if ((bool)(PBSystemFunctions.Trim(ls_product) == new PBString("") | PBSystemFunctions.IsNull((PBAny)ls_product)))
    {
      this.setitem(1L,new PBString("quotelne_desc"),new PBString(""));
      this.setitem(1L,new PBString("quotelne_qtlnmemo"),new PBString(""));
      this.setitem(1L,new PBString("quotelne_qtytype"),new PBString("D"));
      this.setitem(1L,new PBString("quotelne_qtydecimal"),new PBString("0"));
      this.setitem(1L,new PBString("quotelne_qtyfactor"),new PBString("0"));
      this.setitem(1L,new PBString("quotelne_allowsplit"),new PBString("0"));
      this.setitem(1L,new PBString("quotelne_stocked"),new PBString("0"));
      this.setitem(1L,new PBString("quotelne_pack"),new PBString("0"));
      this.setitem(1L,new PBString("quotelne_costdecimals"),new PBString("2"));
      this.setitem(1L,new PBString("quotelne_selldecimals"),new PBString("2"));
      this.setitemcurrency(1L,new PBString("quotelne_price"),new PBString("0"),new PBString(""),new PBInt(0),new PBInt(1));
      this.setitemcurrency(1L,new PBString("quotelne_costprice"),new PBString("0"),new PBString(""),new PBInt(0),new PBInt(1));
      PBInt li_discountcase = li_overalldiscounttype;
      // Case 1 allows the overall discount and applies it to the line, with no line discount.
      if ((bool)(li_discountcase == new PBInt(1)))
      {
        ib_allowoveralldiscount = new PBBoolean(true);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("1"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }
      else if ((bool)(li_discountcase == new PBInt(0)))
      {
        ib_allowoveralldiscount = new PBBoolean(false);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        // Case 0 stores the header percent as a whole-number line discount; for example, a header
        // value of 0.125 becomes a discount of 12.5.
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)(ldc_sellprice * new PBDecimal(new decimal(100))));
      }
      else if ((bool)(li_discountcase == new PBInt(-1)))
      {
        // Case -1 allows the overall discount without applying it, leaving the line discount at 0.
        ib_allowoveralldiscount = new PBBoolean(true);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }
      else
      {
        // Any other header value raises an error through the application error object, then falls
        // back to no overall discount and a zero line discount.
        this.getappobj().geterror().throwerror(new PBString("CalculateDefaults Error"),new PBString("Unknown value for sledger.compoundoveralldiscount"));
        ib_allowoveralldiscount = new PBBoolean(false);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }

      // Without a product, the settlement discount is switched on and the warehouse is cleared.
      this.setitem(1L,new PBString("quotelne_usesettlementdiscount"),new PBString("1"));
      ls_warehousecode = new PBString("");
      this.setitem(1L,new PBString("quotelne_warehousecode"),ls_warehousecode);
    }
    lo_proditem = this.getproditemobject();
    ll_rowcount = lo_proditem.rowcount();
    // All product copying depends on the product object having a row; with none, only the defaults
    // above apply, and the returned 0 shows that no product was loaded.
    if ((bool)(ll_rowcount > (PBLong)new PBInt(0)))
    {
      ls_userid = this.getappobj().getuserid();
      ls_overwritedesc = this.getappobj().getsystemoption(new PBString("overwrite description"),ls_opco);
      if ((bool)PBSystemFunctions.IsNull((PBAny)ls_overwritedesc))
      {
        // An unset "overwrite description" option is treated as "1".
        ls_overwritedesc = new PBString("1");
      }

      // & binds tighter than |, so this reads as option "2", or option "1" with user "WWW". For
      // example, option "1" with any other user takes the standard description, while option "2"
      // takes the web one for every user.
      if ((bool)(ls_overwritedesc == new PBString("2") | ls_overwritedesc == new PBString("1") & ls_userid == new PBString("WWW")))
      {
        ls_desc = lo_proditem.getitem(1L,new PBString("proditem_webproddesc"));
      }
      else
      {
        ls_desc = lo_proditem.getitem(1L,new PBString("proditem_proddesc"));
      }

      // An empty web description falls back to the standard one.
      if ((bool)(ls_desc == new PBString("")))
      {
        ls_desc = lo_proditem.getitem(1L,new PBString("proditem_proddesc"));
      }

      this.setitem(1L,new PBString("quotelne_Desc"),ls_desc);
      // The extended description follows the same option, user and fallback rules, using its own
      // option and the web or standard memo fields.
      ls_overwritedesc = this.getappobj().getsystemoption(new PBString("overwrite extended description"),ls_opco);
      if ((bool)PBSystemFunctions.IsNull((PBAny)ls_overwritedesc))
      {
        ls_overwritedesc = new PBString("1");
      }

      if ((bool)(ls_overwritedesc == new PBString("2") | ls_overwritedesc == new PBString("1") & ls_userid == new PBString("WWW")))
      {
        ls_memo = lo_proditem.getitem(1L,new PBString("proditem_webprodextdesc"));
      }
      else
      {
        ls_memo = lo_proditem.getitem(1L,new PBString("proditem_memo"));
      }

      if ((bool)(ls_memo == new PBString("")))
      {
        ls_memo = lo_proditem.getitem(1L,new PBString("proditem_memo"));
      }

      this.setitem(1L,new PBString("quotelne_qtlnmemo"),ls_memo);
      // Allow-split follows the same pattern again, using the web or standard allow-split flag.
      ls_overwritedesc = this.getappobj().getsystemoption(new PBString("overwrite allow split"),ls_opco);
      if ((bool)PBSystemFunctions.IsNull((PBAny)ls_overwritedesc))
      {
        ls_overwritedesc = new PBString("1");
      }

      if ((bool)(ls_overwritedesc == new PBString("2") | ls_overwritedesc == new PBString("1") & ls_userid == new PBString("WWW")))
      {
        ls_allowsplit = lo_proditem.getitem(1L,new PBString("proditem_weballowsplit"));
      }
      else
      {
        ls_allowsplit = lo_proditem.getitem(1L,new PBString("proditem_allowsplit"));
      }

      if ((bool)(ls_allowsplit == new PBString("")))
      {
        ls_allowsplit = lo_proditem.getitem(1L,new PBString("proditem_allowsplit"));
      }

      this.setitem(1L,new PBString("quotelne_allowsplit"),ls_allowsplit);
      // Quantity type, decimals, factor, stocked flag, pack, price decimals and unit text are
      // copied straight from the product, with no option checks.
      ls_qtytype = lo_proditem.getitem(1L,new PBString("proditem_qtytype"));
      this.setitem(1L,new PBString("quotelne_qtytype"),ls_qtytype);
      ls_qtydecimals = lo_proditem.getitem(1L,new PBString("proditem_qtydecimal"));
      this.setitem(1L,new PBString("quotelne_qtydecimal"),ls_qtydecimals);
      ls_qtyfactorw = lo_proditem.getitem(1L,new PBString("proditem_qtyfactor"));
      this.setitem(1L,new PBString("quotelne_qtyfactor"),ls_qtyfactorw);
      ls_stdunit = lo_proditem.getitem(1L,new PBString("proditem_stocked"));
      this.setitem(1L,new PBString("quotelne_stocked"),ls_stdunit);
      ls_qtydecimals = lo_proditem.getitem(1L,new PBString("proditem_pack"));
      this.setitem(1L,new PBString("quotelne_pack"),ls_qtydecimals);
      ls_qtydecimals = lo_proditem.getitem(1L,new PBString("proditem_selldecimals"));
      this.setitem(1L,new PBString("quotelne_selldecimals"),ls_qtydecimals);
      ls_qtydecimals = lo_proditem.getitem(1L,new PBString("proditem_costdecimals"));
      this.setitem(1L,new PBString("quotelne_costdecimals"),ls_qtydecimals);
      ls_stdunit = lo_proditem.getitem(1L,new PBString("proditem_unitdescription"));
      this.setitem(1L,new PBString("quotelne_unitdescription"),ls_stdunit);
      ls_sellcurr = lo_proditem.getitem(1L,new PBString("proditem_prodsell"));
      // Sell and cost prices are set with an empty currency, while the purchase cost below is set
      // in the product's own purchase currency.
      this.setitemcurrency(1L,new PBString("quotelne_price"),ls_sellcurr,new PBString(""),new PBInt(0),new PBInt(1));
      ls_costcurr = lo_proditem.getitem(1L,new PBString("proditem_prodcost"));
      this.setitemcurrency(1L,new PBString("quotelne_costprice"),ls_costcurr,new PBString(""),new PBInt(0),new PBInt(1));
      ls_purcurr = lo_proditem.getitem(1L,new PBString("proditem_purchasecurrency"));
      this.setitem(1L,new PBString("quotelne_purchasecurrency"),ls_purcurr);
      ls_qtydecimals = lo_proditem.getitem(1L,new PBString("proditem_purchasecostdecimals"));
      this.setitem(1L,new PBString("quotelne_purchasecostdecimals"),ls_qtydecimals);
      ls_costcurr = lo_proditem.getitem(1L,new PBString("proditem_purchasecost"));
      this.setitemcurrency(1L,new PBString("quotelne_purchasecost"),ls_costcurr,ls_purcurr,new PBInt(0),new PBInt(1));
      // Whether the line may take its own discount comes directly from the product flag being "1".
      ib_allowlinediscount = lo_proditem.getitem(1L,new PBString("proditem_allowlinediscount")) == new PBString("1");
      PBInt li_productdiscountcase = li_overalldiscounttype;
      // Same three-way choice as in the blank-product branch, except that case 1 copies the
      // product's own allow-overall-discount flag. A product with that flag "0" therefore turns
      // the overall discount off even when the header compounds it.
      if ((bool)(li_productdiscountcase == new PBInt(1)))
      {
        ls_qtyfactorw = lo_proditem.getitem(1L,new PBString("proditem_allowoveralldiscount"));
        ib_allowoveralldiscount = ls_qtyfactorw == new PBString("1");
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),ls_qtyfactorw);
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }
      else if ((bool)(li_productdiscountcase == new PBInt(0)))
      {
        ib_allowoveralldiscount = new PBBoolean(false);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)(ldc_sellprice * new PBDecimal(new decimal(100))));
      }
      else if ((bool)(li_productdiscountcase == new PBInt(-1)))
      {
        ib_allowoveralldiscount = new PBBoolean(true);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }
      else
      {
        this.getappobj().geterror().throwerror(new PBString("CalculateDefaults Error"),new PBString("Unknown value for sledger.compoundoveralldiscount"));
        ib_allowoveralldiscount = new PBBoolean(false);
        this.setitem(1L,new PBString("quotelne_useoveralldiscount"),new PBString("0"));
        this.setitemnumber(1L,new PBString("quotelne_discount"),(PBDouble)new PBInt(0));
      }

      // The settlement discount flag and the line's use of it both come from the product.
      ls_allowsplit = lo_proditem.getitem(1L,new PBString("proditem_allowsettlementdiscount"));
      ib_allowsettlementdiscont = ls_allowsplit == new PBString("1");
      this.setitem(1L,new PBString("quotelne_usesettlementdiscount"),ls_allowsplit);
      // The product's default warehouse is set first; a non-empty default on the customer ledger
      // then replaces it.
      ls_warehousecode = lo_proditem.getitem(1L,new PBString("proditem_defaultwarehouse"));
      this.setitem(1L,new PBString("quotelne_warehousecode"),ls_warehousecode);
      lo_sledger = this.getsledgerobject();
      ls_allowsplit = lo_sledger.getitem(1L,new PBString("sledger_defaultwarehouse"));
      if ((bool)(ls_allowsplit > new PBString("")))
      {
        ls_warehousecode = ls_allowsplit;
        this.setitem(1L,new PBString("quotelne_warehousecode"),ls_warehousecode);
      }

      // Warehouse prices are read only when the cached query found sell or cost prices for this
      // company.
      if ((bool)((PBLong)ii_exists_stockbywarehouse_sellprice + (PBLong)ii_exists_stockbywarehouse_costprice > (PBLong)new PBInt(0)))
      {
        lo_stockbywarehouse = this.getstockbywarehouseobject();
        // Only the first warehouse row is used. A price or cost that is zero or null leaves the
        // product value in place, so each of the two can be overridden on its own.
        if ((bool)(lo_stockbywarehouse.rowcount() > (PBLong)new PBInt(0)))
        {
          ldc_sellprice.AssignFrom((PBDecimal)lo_stockbywarehouse.getitemnumber(1L,new PBString("stockbywarehouse_sellprice")));
          if ((bool)(ldc_sellprice != new PBDecimal(new decimal(0)) & !PBSystemFunctions.IsNull((PBAny)ldc_sellprice)))
          {
            this.setitemcurrency(1L,new PBString("quotelne_price"),PBSystemFunctions.String((PBAny)ldc_sellprice),new PBString(""),new PBInt(0),new PBInt(1));
          }

          ldc_sellprice.AssignFrom((PBDecimal)lo_stockbywarehouse.getitemnumber(1L,new PBString("stockbywarehouse_costprice")));
          if ((bool)(ldc_sellprice != new PBDecimal(new decimal(0)) & !PBSystemFunctions.IsNull((PBAny)ldc_sellprice)))
          {
            this.setitemcurrency(1L,new PBString("quotelne_costprice"),PBSystemFunctions.String((PBAny)ldc_sellprice),new PBString(""),new PBInt(0),new PBInt(1));
          }
        }
      }

      // VAT is recalculated after price, cost and warehouse are final.
      this.calculatevatpercentage(new PBBoolean(true));
    }

    // The product object's row count serves as the result: 0 when no product data was found, a
    // positive count when defaults were copied.
    return (PBInt)ll_rowcount;
  }
}
