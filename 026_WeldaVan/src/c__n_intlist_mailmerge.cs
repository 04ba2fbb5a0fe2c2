/*
 * Configures a list object for the mailmerge table. After the inherited constructor runs, it sets
 * the table name, builds the list data object name from it and binds the inherited data store to
 * that name. Create and destroy only forward to the base class.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_mailmerge", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_intlist_mailmerge : c__n_internaldataobj_list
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


        // The base constructor runs first, so the three assignments below override anything it
        // gives the same fields.
        base.constructor();
        this.is_maintablename = new PBString("mailmerge");
        // This has to follow the table-name line because it reads that name: "d_list_" +
        // "mailmerge" gives "d_list_mailmerge".
        this.is_dwlist = new PBString("d_list_") + this.is_maintablename;
        this.ids_data.DataObject = this.is_dwlist;
        return new Sybase.PowerBuilder.PBLong(0);
    }
    [Sybase.PowerBuilder.PBNoImplementAttribute]
    [Sybase.PowerBuilder.PBFunctionAttribute("buildquicksearchdefaultsql", new string[] {
			"string"}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)(4))]
    public virtual Sybase.PowerBuilder.PBString buildquicksearchdefaultsql(Sybase.PowerBuilder.PBString searchtext)
    {
        PBString __pbret_0 = PBString.NullValue;
        return __pbret_0;
    }
    public c__n_intlist_mailmerge() { _init(); }
    public static explicit operator c__n_intlist_mailmerge(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray anyValue = (PBUnboundedAnyArray)v.Value;
            c__n_intlist_mailmerge ret = new c__n_intlist_mailmerge();
            // An unbounded any array is unpacked into a new instance, and a fill result of zero or
            // less gives null. Any other value is cast directly, which throws InvalidCastException
            // for an object of another type.
            if (ret.FromUnboundedAnyArray(anyValue) > 0)
                return ret;
            else
                return null;
        }
        else
            return (c__n_intlist_mailmerge)v.Value;
    }
}
