/*
 * Works out a selling price for one product from row 1 of the rows that load retrieves into
 * ids_data, applying that row's numbered tier entries through of_calculateprice. load must run
 * first: it fills ids_data and stores the product code in is_productcode, which getsellingprice
 * later hands on. getsellingprice applies tier 1, and when its type starts with Q it walks tiers 2
 * to 10 while the requested quantity still reaches each tier's quantity. of_calculateprice turns a
 * type string plus a price and discount into a final price, looking up another price list or the
 * product's cost when the type calls for it.
 */
using System;
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_pcpricelist", Sybase.PowerBuilder.PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intdata_pcpricelist : c__n_internaldataobj_detail {

    public c__n_intdata_pcpricelist() {
        _init();
    }

    [PBEventAttribute("create")]
    public override void create() {
        base.create();
    }

    [PBEventAttribute("destroy")]
    public override void destroy() {
        base.destroy();
    }

    /// <summary>
    /// Rewrites price and discount in place and may replace currencycode. It returns 1 on every
    /// path, so the result does not show whether any lookup found rows.
    /// </summary>
    [PBFunction("of_calculateprice", new string[] {
        "string" ,
        "string" ,
        "string" ,
        "ref string" ,
        "ref long" ,
        "ref long" 
    } , PBModifier.Protected , PBFunctionType.UserFunction)]
    public virtual PBInt of_calculateprice(PBString opco, PBString proditem, PBString discounttype, ref PBString currencycode, ref PBLong price, ref PBLong discount) {
        PBString local_discountcode;
        PBLong local_lidpricelistdata;
        PBDecimal local_adecexchangerate;
        PBDecimal local_dtpercentage;
        PBLong local_idpricelistdata;
        PBLong local_ll_decimals;
        PBDecimal local_ldec_divisor;
        c__n_intdata_pricelist local_ln_intdata;
        c__n_comdata_proditem local_ln_intprod;
        PBString local_ls_prodcost;
        local_discountcode = (PBString.DefaultValue);
        local_lidpricelistdata = (PBLong.DefaultValue);
        local_adecexchangerate = (new PBDecimal());
        local_dtpercentage = (new PBDecimal());
        local_idpricelistdata = (PBLong.DefaultValue);
        local_ll_decimals = (PBLong.DefaultValue);
        local_ldec_divisor = (new PBDecimal());
        local_ln_intdata = null;
        local_ln_intprod = null;
        local_ls_prodcost = (PBString.DefaultValue);
        // discount is in hundredths of a percent: 2000 gives a rate of 0.2. Only the M and U
        // branches use this rate.
        local_dtpercentage.AssignFrom(((PBDecimal) discount) * (new PBDecimal(0.0001m)));

        discounttype = PBSystemFunctions.Upper(PBSystemFunctions.Trim(discounttype));

        // The first character is dropped and up to three characters from position 2 are kept. The
        // first kept character then picks the branch, and when two or more are kept the last one
        // is the price list code. Example: " qfa" trims and uppercases to "QFA", becomes "FA",
        // branch F, code A; "QV" becomes "V" with no code.
        discounttype = PBSystemFunctions.Mid(discounttype, ((PBLong) (new PBInt(2))), ((PBLong) (new PBInt(3))));

        // A code is present, so a separate pricelist object is loaded with type G, that code, the
        // product and the currency. Its first row supplies both the currency and a list price.
        if ((bool)((PBSystemFunctions.Len(discounttype) > ((PBLong) (new PBInt(1)))))) {
            local_idpricelistdata = ((PBLong) (new PBInt(0)));
            local_discountcode = PBSystemFunctions.Right(discounttype, ((PBLong) (new PBInt(1))));
            local_ln_intdata = ((c__n_intdata_pricelist) (base.CreateInstance(typeof(c__n_intdata_pricelist))));
            local_ln_intdata.setapplication(getappobj());
            local_lidpricelistdata = local_ln_intdata.load(opco, ((PBString) ("G")), ((PBString) ("")), local_discountcode, proditem, currencycode);
            if ((bool)((local_lidpricelistdata > ((PBLong) (new PBInt(0)))))) {
                // currencycode is by reference, so the caller sees the list's currency even when
                // the branch below ignores the list price.
                currencycode = local_ln_intdata.getitem(((PBLong) (new PBInt(1))), ((PBString) ("pricelist_currencycode")));
            }

            if ((bool)((local_lidpricelistdata > ((PBLong) (new PBInt(0)))))) {
                local_idpricelistdata = local_ln_intdata.getsellingprice(PBSystemFunctions.Today(), ((PBLong) (new PBInt(0))));
            } else {
                // No matching list rows leaves the list price at 0. F, V and P then price from 0
                // rather than from the passed price.
                local_idpricelistdata = ((PBLong) (new PBInt(0)));
            }

        } else {
            // An empty code tells F, V and P below to keep working from the passed price.
            local_discountcode = ((PBString) (""));
        }

        // M and U price from the product's cost. The cost is read in currencycode as a string and
        // turned into a decimal, or set to 0 when the product load finds no row. The divisor is 10
        // raised to the product's sell decimals, so 2 decimals give 100.
        if ((bool)((PBSystemFunctions.Left(discounttype, ((PBLong) (new PBInt(1)))) == ((PBString) ("M")) | PBSystemFunctions.Left(discounttype, ((PBLong) (new PBInt(1)))) == ((PBString) ("U"))))) {
            local_ln_intprod = (c__n_comdata_proditem) (getappobj().getobjectfactory().getproditem());
            local_lidpricelistdata = local_ln_intprod.load(opco, proditem);
            if ((bool)((local_lidpricelistdata > ((PBLong) (new PBInt(0)))))) {
                local_ls_prodcost = local_ln_intprod.getitemcurrency(((PBLong) (new PBInt(1))), ((PBString) ("proditem_prodcost")), currencycode, ((PBInt) (new PBInt(2))), ((PBInt) (new PBInt(1))), new PBBoolean(false));
                local_adecexchangerate.AssignFrom(PBSystemFunctions.Dec(((PBAny) (local_ls_prodcost))) * (new PBDecimal(1.000000m)));
            } else {
                local_adecexchangerate.AssignFrom((new PBDecimal(0.000000m)));
            }

            local_ll_decimals = ((PBLong) PBSystemFunctions.Long(((PBAny) (local_ln_intprod.getitem(((PBLong) (new PBInt(1))), ((PBString) ("proditem_selldecimals")))))));
            local_ldec_divisor.AssignFrom((PBDecimal) PBSystemFunctions.Pow(((PBDouble) (new PBDecimal(10.0000000m))), ((PBDouble) (local_ll_decimals))));
        }

        // A leading character other than F, V, P, M or U leaves price and discount as they came
        // in.
        PBString switch1_sel = PBSystemFunctions.Left(discounttype, ((PBLong) (new PBInt(1))));

        // F: a fixed price, either the passed one or the list price. The discount is returned as
        // 0.
        if ((bool)((switch1_sel == ((PBString) ("F"))))) {
            if ((bool)((local_discountcode == ((PBString) ("")))))
                price = price;
            else
                price = local_idpricelistdata;
            discount = ((PBLong) (new PBInt(0)));
        } else if ((bool)((switch1_sel == ((PBString) ("V"))))) {
            if ((bool)((local_discountcode == ((PBString) ("")))))
                price = price - discount;
            else
                price = local_idpricelistdata - discount;
            discount = ((PBLong) (new PBInt(0)));
        } else if ((bool)((switch1_sel == ((PBString) ("P"))))) {
            // P: only the base price may change. The discount is returned as given, still in
            // hundredths of a percent.
            if ((bool)((local_discountcode == ((PBString) ("")))))
            {}
            else
                price = local_idpricelistdata;
        } else if ((bool)((switch1_sel == ((PBString) ("M"))))) {
            // M: the cost is divided by one minus the rate, so taking the rate off the result
            // gives back the cost. Cost 12.00 with rate 0.2 gives 15.00, and times divisor 100
            // that is 1500.
            local_adecexchangerate.AssignFrom(local_adecexchangerate / (new PBDecimal(1.0000m) - local_dtpercentage));
            price = ((PBLong) PBSystemFunctions.Round((local_adecexchangerate * local_ldec_divisor).ToPBDecimal((int) (-1)), ((PBInt) (new PBInt(0)))));
            discount = ((PBLong) (new PBInt(0)));
        } else if ((bool)((switch1_sel == ((PBString) ("U"))))) {
            // U: the cost is marked up by the rate. 12.00 with 0.2 gives 14.40, and times 100 that
            // is 1440, rounded to a whole number.
            local_adecexchangerate.AssignFrom(local_adecexchangerate + local_adecexchangerate * local_dtpercentage);
            price = ((PBLong) PBSystemFunctions.Round((local_adecexchangerate * local_ldec_divisor).ToPBDecimal((int) (-1)), ((PBInt) (new PBInt(0)))));
            discount = ((PBLong) (new PBInt(0)));
        }

        return (new PBInt(1));
    }

    /// <summary>
    /// Returns -1 with the outputs untouched when load found no rows, and 1 otherwise. The outputs
    /// come from the last tier applied.
    /// </summary>
    [PBFunction("getsellingprice", new string[] {
        "ref long" ,
        "ref long" ,
        "date" ,
        "long" ,
        "ref string" 
    } , PBModifier.Public , PBFunctionType.UserFunction)]
    public virtual PBLong getsellingprice(ref PBLong sellingprice, ref PBLong discountpercent, PBDate pricedate, PBLong quantity, ref PBString currencycode) {
        PBLong local_ll_rowcount;
        PBLong local_ll_quantity;
        PBLong local_ll_selprice;
        PBLong local_ll_discount;
        PBInt local_li_ctr;
        PBLong local_ll_discountpercent;
        PBString local_ls_currency;
        PBString local_ls_discount;
        PBString local_opcocode;
        local_ll_rowcount = (PBLong.DefaultValue);
        local_ll_quantity = (PBLong.DefaultValue);
        local_ll_selprice = (PBLong.DefaultValue);
        local_ll_discount = (PBLong.DefaultValue);
        local_li_ctr = (PBInt.DefaultValue);
        local_ll_discountpercent = (PBLong.DefaultValue);
        local_ls_currency = (PBString.DefaultValue);
        local_ls_discount = (PBString.DefaultValue);
        local_opcocode = (PBString.DefaultValue);

        if ((bool)((this.rowcount() > ((PBLong) (new PBInt(0)))))) {
            local_ll_rowcount = ((PBLong) (new PBInt(1)));
        } else {
            return ((PBLong) (new PBInt(-1)));
        }

        // Tier 1 is applied whatever the requested quantity is.
        local_li_ctr = (PBInt) (new PBInt(1));

        local_ll_quantity = ((PBLong) (new PBInt(1)));
        // The currency goes through a local copy that each tier's call may update. The caller
        // receives it only at the end.
        local_ls_currency = currencycode;
        local_opcocode = this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_opco")));
        local_ls_discount = this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_disctype")) + PBSystemFunctions.String(((PBAny) (local_li_ctr))));
        local_ll_selprice = PBSystemFunctions.Long(((PBAny) (this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_qtyprice")) + PBSystemFunctions.String(((PBAny) (local_li_ctr)))))));
        local_ll_discount = PBSystemFunctions.Long(((PBAny) (this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_discount")) + PBSystemFunctions.String(((PBAny) (local_li_ctr)))))));
        local_ll_discountpercent = local_ll_discount;
        this.of_calculateprice(local_opcocode, ((PBString) (this.is_productcode)), local_ls_discount, ref local_ls_currency, ref local_ll_selprice, ref local_ll_discountpercent);
        sellingprice = local_ll_selprice;
        discountpercent = local_ll_discountpercent;
        // Only a Q type on tier 1 enables the further tiers. The loop stops at the first tier
        // whose type is empty or whose quantity is above the requested quantity, and each tier
        // before that overwrites the outputs. Example: quantity 25 with tier quantities 10 and 50
        // applies tiers 1 and 2, then stops at tier 3.
        if ((bool)((PBSystemFunctions.Upper(PBSystemFunctions.Left(local_ls_discount, ((PBLong) (new PBInt(1))))) == ((PBString) ("Q"))))) {
            local_li_ctr = ((PBInt) (new PBInt(2)));
            for (; (bool)((local_li_ctr <= ((PBInt) (new PBInt(10))))); local_li_ctr +=  ((PBInt) ((short)(1)))) {
                local_ls_discount = this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_disctype")) + PBSystemFunctions.String(((PBAny) (local_li_ctr))));
                local_ll_quantity = PBSystemFunctions.Long(((PBAny) (this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_Quantity")) + PBSystemFunctions.String(((PBAny) (local_li_ctr)))))));
                if ((bool)(!((local_ls_discount > ((PBString) ("")) & quantity >= local_ll_quantity)))) {
                    break;
                }

                local_ll_selprice = PBSystemFunctions.Long(((PBAny) (this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_qtyprice")) + PBSystemFunctions.String(((PBAny) (local_li_ctr)))))));
                local_ll_discount = PBSystemFunctions.Long(((PBAny) (this.getitem(local_ll_rowcount, ((PBString) ("ProdCatgPricelist_discount")) + PBSystemFunctions.String(((PBAny) (local_li_ctr)))))));
                local_ll_discountpercent = local_ll_discount;
                this.of_calculateprice(local_opcocode, ((PBString) (this.is_productcode)), local_ls_discount, ref local_ls_currency, ref local_ll_selprice, ref local_ll_discountpercent);
                sellingprice = local_ll_selprice;
                discountpercent = local_ll_discountpercent;
            }

        }

        currencycode = local_ls_currency;

        return ((PBLong) (new PBInt(1)));
    }

    /// <summary>
    /// The product code stored by load and passed to of_calculateprice for list and cost lookups.
    /// It stays at its default until load runs.
    /// </summary>
    [PBVariableAttribute(VariableTypeKind.InstanceVariable, "is_productcode", null, "n_intdata_pcpricelist", null, null, PBModifier.Protected, "")]
    protected PBString is_productcode = PBString.DefaultValue;

    /// <summary>
    /// Returns the row count of the retrieve. A blank or null pricelistcode becomes "*".
    /// productcode is not a retrieve argument; it is only kept for getsellingprice.
    /// </summary>
    [PBFunction("load", new string[] {
        "string" ,
        "string" ,
        "string" ,
        "string" ,
        "string" ,
        "string" ,
        "long" 
    } , PBModifier.Public , PBFunctionType.UserFunction)]
    public virtual PBLong load(PBString operatingcompany, PBString pricelisttype, PBString pricelistcode, PBString productcode, PBString productcategory, PBString currencycode, PBLong minimumquantity) {
        PBString local_condition;
        PBLong local_lirowcount;
        local_condition = (PBString.DefaultValue);
        local_lirowcount = (PBLong.DefaultValue);

        if ((bool)((( PBSystemFunctions.Trim(pricelistcode) == ((PBString) ("")) | PBSystemFunctions.IsNull(((PBAny) (pricelistcode))) )))) {
            pricelistcode = ((PBString) ("*"));
        }

        this.is_productcode = ((PBString) (productcode));

        // Retrieve is repeated until f_validateconnection accepts ids_data's transaction object,
        // so the returned count is from the last attempt.
        do {
            local_lirowcount = this.ids_data.Retrieve(((PBAny) (operatingcompany)), ((PBAny) (pricelisttype)), ((PBAny) (pricelistcode)), ((PBAny) (productcategory)), ((PBAny) (currencycode)), ((PBAny) (minimumquantity)));
        } while ((bool) ! c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));

        return local_lirowcount;
    }

    /// <summary>
    /// Sets the data object that load retrieves into, after the base constructor has run, and
    /// returns 0.
    /// </summary>
    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute(tokenNumber=PBEventTokens.PBEventConstructor)]
    public override PBLong constructor() {
        PBLong local_iConstructorResult;
        local_iConstructorResult = (PBLong.DefaultValue);

        base.constructor();

        this.ids_data.DataObject = ((PBString) ("d_detail_ProdCatgPricelist_offline"));

        return (new PBLong(0));
    }

    /// <summary>
    /// Converts a PowerBuilder any. An unbounded array is unpacked into a new instance, giving null
    /// when FromUnboundedAnyArray reports 0 or less. Anything else is cast directly, which throws
    /// InvalidCastException for an unrelated type.
    /// </summary>
    public static explicit operator c__n_intdata_pcpricelist(PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_pcpricelist data = new c__n_intdata_pcpricelist();
            if (data.FromUnboundedAnyArray(array) > 0) return data;
            return null;
        }
        return (c__n_intdata_pcpricelist)v.Value;
    }
}
