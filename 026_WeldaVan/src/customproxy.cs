/*
 * Three data-access classes built on c__n_internaldataobj_detail. Each one's constructor event
 * binds the datastore ids_data to a DataObject, and its load function turns its arguments into
 * strings and retrieves through a per-class wrapper around of_saferetrieve_1_1875022546. The
 * discount-matrix class also reads row 1 of what was retrieved to work out a discount from
 * quantity tiers or chained percentages. Each load relies on the DataObject set in the constructor
 * event, and getdiscount returns -1 while rowcount() reports no rows.
 */
using System;

using Sybase.CodeGen.APIWrapper;
using Sybase.CodeGen.PowerScript;
using Sybase.CodeGen.PowerScript.NumericLiterals;
using Sybase.CodeGen.PowerScript.StringLiterals;
using Sybase.CodeGen.PowerScript.ExternalFunctionAppendix;

using Sybase.PowerBuilder;
using Sybase.PowerBuilder.InstantObjects;

[PBGroupAttribute("n_intdata_deliverylocations", PBGroupType.Class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_deliverylocations : c__n_internaldataobj_detail
{
    [PBFunctionAttribute("load", new string[]{"long"}, PBModifier.None, PBFunctionType.Function)]
    public virtual PBLong load(PBLong locationid)
    {
        // The single retrieval argument is the location id converted to a string, packed into a
        // 1-based one-element array and made unbounded. The wrapper's int result is widened to
        // long for the caller.
        return (PBLong) this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, ((PBArray) new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 1}, false), new PBString[] {PBSystemFunctions.String(locationid)})).ToUnbounded(typeof(PBAny)));
    }

    [PBEventAttribute("create")]
    public override void create()
    {
        base.create();
    }

    [PBEventAttribute("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute(PBEventTokens.pbm_constructor)]
    public override PBLong constructor()
    {
        PBLong loc_data = PBLong.DefaultValue;
        base.constructor();
        // These assignments run after base.constructor(), so they replace any values the base set.
        // The DataObject name is then built from the table name, giving
        // "d_detail_deliverylocations".
        this.is_maintablename = new PBString("deliverylocations");
        this.is_primarykeyfield = new PBString("locationid");
        this.ids_data.DataObject = new PBString("d_detail_") + this.is_maintablename;
        return new PBLong(0);
    }

    /// <summary>
    /// Copies the caller's array into a fresh unbounded any array, then calls
    /// of_saferetrieve_1_1875022546 on the given datastore and returns its result unchanged. The
    /// same wrapper appears in each class here.
    /// </summary>
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBArray _args = new PBUnboundedAnyArray();
        _args.AssignFrom(args);
        PBInt __ret_1 = this__object.of_saferetrieve_1_1875022546(_args);
        return __ret_1;
    }

    public c__n_intdata_deliverylocations()
    {
        _init();
    }

    /// <summary>
    /// Converts a PBAny in one of two ways. If it holds an unbounded any array, a new instance is
    /// filled from it, and null is returned when FromUnboundedAnyArray reports zero or less.
    /// Otherwise the held value is cast directly, which throws InvalidCastException if it is some
    /// other type.
    /// </summary>
    public static explicit operator c__n_intdata_deliverylocations(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {

            PBUnboundedAnyArray __args_outer = (PBUnboundedAnyArray) v.Value;
            c__n_intdata_deliverylocations n_this = (new c__n_intdata_deliverylocations());
            if (n_this.FromUnboundedAnyArray(__args_outer) > 0)
                return n_this;
            else
            return null;

        }
        else
            return (c__n_intdata_deliverylocations) v.Value;
    }
}
[PBGroupAttribute("n_intdata_discmatrix", PBGroupType.Class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_discmatrix : c__n_internaldataobj_detail
{
    [PBFunctionAttribute("getdiscount", new string[]{"long"}, PBModifier.None, PBFunctionType.Function)]
    public virtual PBLong getdiscount(PBLong quantity)
    {
        PBLong __l_row = PBLong.DefaultValue;
        PBLong __l_rep = PBLong.DefaultValue;
        PBLong __l_cd = PBLong.DefaultValue;
        PBDecimal __l_discount = new PBDecimal(0);
        PBDecimal __l_chaineddiscount = new PBDecimal(0);
        // Only the first row is ever read. With no rows, the result is -1 before any column is
        // touched.
        if ((bool) (this.rowcount() > (PBLong) new PBInt(0)))
            __l_row = (PBLong) new PBInt(1);
        else
            return (PBLong) new PBInt(-1);
        __l_discount.AssignFrom(PBSystemFunctions.Dec(this.getitem((PBLong) new PBInt(1), new PBString("discmatrix_discount"))));
        __l_chaineddiscount.AssignFrom(PBSystemFunctions.Dec(this.getitem((PBLong) new PBInt(1), new PBString("discmatrix_chaineddiscount1"))));
        // A zero or null first chained discount selects the quantity-tier rule. Any other value
        // selects the chained rule, which starts from discmatrix_discount.
        if (((bool) (__l_chaineddiscount == new PBDecimal(0)) || ((bool) PBSystemFunctions.IsNull(__l_chaineddiscount))))
        {
            // Ten tiers are scanned in order, and __l_chaineddiscount is reused as scratch for
            // each tier's discount. A tier counts only if its break quantity is non-zero, not null
            // and no more than the requested quantity. Later matching tiers overwrite earlier
            // ones, so the last match wins rather than the largest discount. If no tier matches,
            // discmatrix_discount stands.
            for (__l_cd = (PBLong) new PBInt(1); (bool) (__l_cd <= (PBLong) new PBInt(10)); __l_cd = (PBLong) (((PBLong) (__l_cd)) + ((PBLong) (1))))
            {
                __l_rep = PBSystemFunctions.Long(this.getitem(__l_row, new PBString("discmatrix_quantity") + PBSystemFunctions.String(__l_cd)));
                __l_chaineddiscount.AssignFrom(PBSystemFunctions.Dec(this.getitem(__l_row, new PBString("discmatrix_qtydiscount") + PBSystemFunctions.String(__l_cd))));
                if (((bool) (__l_rep != (PBLong) new PBInt(0)) && !((bool) PBSystemFunctions.IsNull(__l_rep))) && ((bool) (quantity >= __l_rep)))
                {
                    __l_discount.AssignFrom(__l_chaineddiscount);
                }
            }
        }
        else
        {
            // The chained rule works on the remaining percentage. For example, a base of 10 with
            // chained values 5, 0 and 0 gives 100-10=90, then 90*0.95=85.5, and finally
            // 100-85.5=14.5. Zero entries are skipped, so they leave the product unchanged.
            __l_discount.AssignFrom(new PBDecimal(100) - __l_discount);
            for (__l_cd = (PBLong) new PBInt(1); (bool) (__l_cd <= (PBLong) new PBInt(3)); __l_cd = (PBLong) (((PBLong) (__l_cd)) + ((PBLong) (1))))
            {
                __l_chaineddiscount.AssignFrom(PBSystemFunctions.Dec(this.getitem(__l_row, new PBString("discmatrix_chaineddiscount") + PBSystemFunctions.String(__l_cd))));
                if ((bool) (__l_chaineddiscount != new PBDecimal(0)))
                {
                    __l_chaineddiscount.AssignFrom((new PBDecimal(100) - __l_chaineddiscount) / new PBDecimal(100));
                    __l_discount.AssignFrom(__l_discount * __l_chaineddiscount);
                }
            }
            __l_discount.AssignFrom(new PBDecimal(100) - __l_discount);
        }
        // The percentage is scaled by 100 into a long, so 14.5 is returned as 1450. A caller must
        // divide by 100 to get the percentage back.
        return (PBLong) (__l_discount * new PBDecimal(100));
    }

    [PBFunctionAttribute("load", new string[]{"string", "string", "string", "string", "string", "string"}, PBModifier.None, PBFunctionType.Function)]
    public virtual PBLong load(PBString operatingcompany, PBString discounttype, PBString sledgerid, PBString discountgroup, PBString discountmatrix, PBString prodcateg)
    {
        // A blank or null discount group, and likewise the discount matrix below, is replaced with
        // "*" before retrieval. The other four arguments are passed as given.
        if ((bool) ((bool) (PBSystemFunctions.Trim(discountgroup) == new PBString(""))  || ((bool) PBSystemFunctions.IsNull(discountgroup))))
        {
            discountgroup = new PBString("*");
        }
        if ((bool) ((bool) (PBSystemFunctions.Trim(discountmatrix) == new PBString(""))  || ((bool) PBSystemFunctions.IsNull(discountmatrix))))
        {
            discountmatrix = new PBString("*");
        }
        // The six strings go to retrieval in parameter order as a 1-based array. The DataObject is
        // assumed to expect them in that order.
        return (PBLong) this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, ((PBArray) new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 6}, false), new PBString[] {operatingcompany, discounttype, sledgerid, discountgroup, discountmatrix, prodcateg})).ToUnbounded(typeof(PBAny)));
    }

    [PBEventAttribute("create")]
    public override void create()
    {
        base.create();
    }

    [PBEventAttribute("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute(PBEventTokens.pbm_constructor)]
    public override PBLong constructor()
    {
        PBLong loc_data = PBLong.DefaultValue;
        base.constructor();
        // This class binds a fixed DataObject and sets neither is_maintablename nor
        // is_primarykeyfield, unlike the other two classes.
        this.ids_data.DataObject = new PBString("d_detail_discmatrix_offline");
        return new PBLong(0);
    }

    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBArray _args = new PBUnboundedAnyArray();
        _args.AssignFrom(args);
        PBInt __ret_1 = this__object.of_saferetrieve_1_1875022546(_args);
        return __ret_1;
    }

    public c__n_intdata_discmatrix()
    {
        _init();
    }

    public static explicit operator c__n_intdata_discmatrix(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {

            PBUnboundedAnyArray __args_outer = (PBUnboundedAnyArray) v.Value;
            c__n_intdata_discmatrix n_this = (new c__n_intdata_discmatrix());
            if (n_this.FromUnboundedAnyArray(__args_outer) > 0)
                return n_this;
            else
            return null;

        }
        else
            return (c__n_intdata_discmatrix) v.Value;
    }
}
[PBGroupAttribute("n_intdata_divcostcentre", PBGroupType.Class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_divcostcentre : c__n_internaldataobj_detail
{
    /// <summary>
    /// Overrides the base behaviour so that nothing is done for either state. It reports success by
    /// always returning 1.
    /// </summary>
    [PBFunctionAttribute("setprimarykey", new string[]{"boolean"}, PBModifier.Protected, PBFunctionType.Function)]
    public override PBInt setprimarykey(PBBoolean state)
    {
        return new PBInt(1);
    }

    [PBFunctionAttribute("load", new string[]{"long", "string"}, PBModifier.None, PBFunctionType.Function)]
    public virtual PBLong load(PBLong divno, PBString costcentrecode)
    {
        // Both key parts are converted to strings and passed in the order division number, then
        // cost-centre code.
        return (PBLong) this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, ((PBArray) new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 2}, false), new PBString[] {PBSystemFunctions.String(divno), PBSystemFunctions.String(costcentrecode)})).ToUnbounded(typeof(PBAny)));
    }

    [PBEventAttribute("create")]
    public override void create()
    {
        base.create();
    }

    [PBEventAttribute("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute(PBEventTokens.pbm_constructor)]
    public override PBLong constructor()
    {
        PBLong loc_data = PBLong.DefaultValue;
        base.constructor();
        this.is_maintablename = new PBString("divcostcentre");
        // Only the table name is set here, before the DataObject name "d_detail_divcostcentre" is
        // built from it. is_primarykeyfield keeps whatever the base constructor left.
        this.ids_data.DataObject = new PBString("d_detail_") + this.is_maintablename;
        return new PBLong(0);
    }

    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBArray _args = new PBUnboundedAnyArray();
        _args.AssignFrom(args);
        PBInt __ret_1 = this__object.of_saferetrieve_1_1875022546(_args);
        return __ret_1;
    }

    public c__n_intdata_divcostcentre()
    {
        _init();
    }

    /// <summary>
    /// Behaves the same way as the conversions in the other two classes: it fills a new instance
    /// from an unbounded any array, or otherwise casts the held value directly.
    /// </summary>
    public static explicit operator c__n_intdata_divcostcentre(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {

            PBUnboundedAnyArray __args_outer = (PBUnboundedAnyArray) v.Value;
            c__n_intdata_divcostcentre n_this = (new c__n_intdata_divcostcentre());
            if (n_this.FromUnboundedAnyArray(__args_outer) > 0)
                return n_this;
            else
            return null;

        }
        else
            return (c__n_intdata_divcostcentre) v.Value;
    }
}
