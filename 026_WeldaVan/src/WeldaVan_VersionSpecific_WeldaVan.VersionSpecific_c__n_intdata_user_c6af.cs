/*
 * Wraps a user detail data store that retrieves one user by user code, bound to the user table
 * with usercode as its primary key field. setprimarykey is overridden to report success without
 * doing anything, so key assignment is skipped for this object.
 */
using Sybase.PowerBuilder;
[PBGroupAttribute("n_intdata_user", PBGroupType.OBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intdata_user : c__n_internaldataobj_detail
{
    
    [PBFunctionAttribute("setprimarykey", new string[] { "boolean" }, PBModifier.PROTECTED, PBFunctionType.INSTANCE)]
    public override PBInt setprimarykey(PBBoolean state)
    {
        // Returns 1 regardless of state and sets no key.
        return new PBInt(1);
    }
    
    [PBFunctionAttribute("load", new string[] { "string" }, PBModifier.PUBLIC, PBFunctionType.INSTANCE)]
    public new virtual PBLong load(PBString usercode)
    {
        // The user code is passed as a one-element argument array for the retrieve.
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(this.ids_data, (PBUnboundedAnyArray)(PBArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { usercode })).ToUnbounded(typeof(PBAny)));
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
    [PBEventTokenAttribute((PBEventTokens)(PBEventTokens.CREATE | PBEventTokens.SETDATAOBJECT))]
    public override PBLong constructor()
    {
        PBLong returnValue = PBLong.DefaultValue;
        base.constructor();
        // Data object, main table and primary key field are all set after the base constructor has
        // run.
        this.ids_data.DataObject = new PBString("d_detail_user");
        this.is_maintablename = new PBString("user");
        this.is_primarykeyfield = new PBString("usercode");
        return new PBLong(0);
    }
    
    /// <summary>
    /// Copies the arguments into a fresh unbounded any array and returns the data store's safe
    /// retrieve result unchanged.
    /// </summary>
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
    {
        PBArray frefs = new PBUnboundedAnyArray();
        frefs.AssignFrom(args);
        PBInt returnValue = this__object.of_saferetrieve_1_1875022546(frefs);
        return returnValue;
    }
    public c__n_intdata_user() : 
            base()
    {
        this._init();
    }
    /// <summary>
    /// An unbounded any array becomes a new instance, or null when FromUnboundedAnyArray gives zero
    /// or less; any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_intdata_user(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray unb = (PBUnboundedAnyArray)(PBArray)v.Value;
            c__n_intdata_user ret = new c__n_intdata_user();
            if (ret.FromUnboundedAnyArray(unb) > 0)
            {
                return ret;
            }
            return null;
        }
        else
        {
            return (c__n_intdata_user)v.Value;
        }
    }
}
