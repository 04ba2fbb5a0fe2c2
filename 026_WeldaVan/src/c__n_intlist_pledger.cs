/*
 * Configures a list object for the pledger table. It binds the inherited data store to an offline
 * list data object rather than to one named after the table. It also overrides the default
 * exclusion SQL so that it returns an empty string. Create and destroy only forward to the base
 * class.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_pledger", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_intlist_pledger : c__n_internaldataobj_list
{
    [Sybase.PowerBuilder.PBFunctionAttribute("builddefaultexclusionsql", new string[] {
			}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)(4))]
    public override Sybase.PowerBuilder.PBString builddefaultexclusionsql()
    {
        // Returns an empty string in place of the inherited exclusion SQL, so this list supplies
        // no default exclusion clause through this method.
        return new PBString("");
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

    [Sybase.PowerBuilder.PBEventAttribute("constructor")]
    [Sybase.PowerBuilder.PBEventTokenAttribute((Sybase.PowerBuilder.PBEventTokens)(76))]
    public override Sybase.PowerBuilder.PBLong constructor()
    {
        PBLong __pbret_0 = PBLong.DefaultValue;


        base.constructor();
        // This name breaks the "d_list_" + table pattern by adding "_offline" to "d_list_pledger".
        // It is therefore set as a literal and stored in is_dwlist before the data store is bound
        // to it.
        this.is_dwlist = new PBString("d_list_pledger_offline");
        this.ids_data.DataObject = this.is_dwlist;
        // Nothing above reads the table name, so assigning it last changes no result here.
        this.is_maintablename = new PBString("pledger");
        return new Sybase.PowerBuilder.PBLong(0);
    }
    public c__n_intlist_pledger() { _init(); }
    public static explicit operator c__n_intlist_pledger(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyValue = (PBUnboundedAnyArray)v.Value;
            c__n_intlist_pledger ret = new c__n_intlist_pledger();
            // A fill result of zero or less returns null. Values that are not arrays are cast
            // directly and throw if they are of another type.
            if (ret.FromUnboundedAnyArray(anyValue) > 0)
                return ret;
            else
                return null;
        }
        else
            return (c__n_intlist_pledger)v.Value;
    }
}
