/*
 * Configures a list object for the paymentreceipt table. The constructor is listed before create
 * and destroy here, but it does the same steps as its siblings: inherited setup, then the table
 * name, then a data object name derived from it. Create and destroy only forward to the base
 * class.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_paymentreceipt", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_intlist_paymentreceipt : c__n_internaldataobj_list
{
    [Sybase.PowerBuilder.PBEventAttribute("constructor")]
    [Sybase.PowerBuilder.PBEventTokenAttribute((Sybase.PowerBuilder.PBEventTokens)(76))]
    public override Sybase.PowerBuilder.PBLong constructor()
    {
        PBLong __pbret_0 = PBLong.DefaultValue;


        // The inherited constructor runs before the assignments below, so they override anything
        // it gives these fields.
        base.constructor();
        this.is_maintablename = new PBString("paymentreceipt");
        // This relies on the table name set just above: "d_list_" + "paymentreceipt" gives
        // "d_list_paymentreceipt".
        this.ids_data.DataObject = new PBString("d_list_") + this.is_maintablename;
        return new Sybase.PowerBuilder.PBLong(0);
    }

    [Sybase.PowerBuilder.PBEventAttribute("create")]
    public override void create()
    {
        base.create();
    }

    [Sybase.PowerBuilder.PBEventAttribute("destroy")]
    public override void destroy()
    {
        base.destroy();
    }
    public c__n_intlist_paymentreceipt() { _init(); }
    public static explicit operator c__n_intlist_paymentreceipt(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyValue = (PBUnboundedAnyArray)v.Value;
            c__n_intlist_paymentreceipt ret = new c__n_intlist_paymentreceipt();
            // A fill result of zero or less returns null. Values that are not arrays are cast
            // directly and throw if they are of another type.
            if (ret.FromUnboundedAnyArray(anyValue) > 0)
                return ret;
            else
                return null;
        }
        else
            return (c__n_intlist_paymentreceipt)v.Value;
    }
}
