/*
 * Configures a list object for the problem table. After the inherited constructor runs, it stores
 * the list data object name, binds the inherited data store to it and records the table name.
 * Create and destroy only forward to the base class.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_problem", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_intlist_problem : c__n_internaldataobj_list
{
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

    [Sybase.PowerBuilder.PBEventAttribute("constructor")]
    [Sybase.PowerBuilder.PBEventTokenAttribute((Sybase.PowerBuilder.PBEventTokens)(76))]
    public override Sybase.PowerBuilder.PBLong constructor()
    {
        PBLong __pbret_0 = PBLong.DefaultValue;


        // The base constructor runs first, so the values assigned below override anything it gives
        // these fields.
        base.constructor();
        // is_dwlist is assigned first and then reused for the data store, so both hold
        // "d_list_problem".
        this.is_dwlist = new PBString("d_list_problem");
        this.ids_data.DataObject = this.is_dwlist;
        // Nothing above reads the table name, so assigning it last changes no result here.
        this.is_maintablename = new PBString("problem");
        return new Sybase.PowerBuilder.PBLong(0);
    }
    public c__n_intlist_problem() { _init(); }
    public static explicit operator c__n_intlist_problem(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyValue = (PBUnboundedAnyArray)v.Value;
            c__n_intlist_problem ret = new c__n_intlist_problem();
            // A fill result of zero or less returns null. Values that are not arrays are cast
            // directly and throw if they are of another type.
            if (ret.FromUnboundedAnyArray(anyValue) > 0)
                return ret;
            else
                return null;
        }
        else
            return (c__n_intlist_problem)v.Value;
    }
}
