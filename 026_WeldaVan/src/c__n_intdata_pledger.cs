/*
 * Loads rows for an operating company and purchase ledger id into ids_data through the data
 * store's of_saferetrieve_1_1875022546, using the data object chosen in constructor. save is
 * overridden to return -1 without calling the base save.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_pledger", Sybase.PowerBuilder.PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intdata_pledger : c__n_internaldataobj_detail {

    public c__n_intdata_pledger() {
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
    /// autocommit is not read.
    /// </summary>
    [PBFunction("save", new string[] {
        "boolean" 
    } , PBModifier.Public , PBFunctionType.UserFunction)]
    public override PBInt save(PBBoolean autocommit) {
        return (new PBInt(-1));
    }

    /// <summary>
    /// The two arguments are packed, in this order, into a string array bounded 1 to 2 and widened
    /// to an array of any for the safe retrieve. Its int result is returned as a long.
    /// </summary>
    [PBFunction("load", new string[] {
        "string" ,
        "string" 
    } , PBModifier.Public , PBFunctionType.UserFunction)]
    public virtual PBLong load(PBString operatingcompany, PBString purchaseledgerid) {
        c__n_ds _this__object = ids_data;
        PBArray.ArrayBounds bounds = new PBArray.ArrayBounds(new int[] { 1, 2 }, false);
        PBString[] values = new PBString[] { operatingcompany, purchaseledgerid };
        PBInt ret = of_saferetrieve_1_1875022546_1583897533(_this__object, ((PBArray) new PBBoundedStringArray(bounds, values)).ToUnbounded(typeof(PBAny)));

        return (PBLong) ret;
    }

    [PBEventAttribute("constructor")]
    [PBEventTokenAttribute(tokenNumber=PBEventTokens.PBEventConstructor)]
    public override PBLong constructor() {
        PBLong local_rtn;
        local_rtn = (PBLong.DefaultValue);

        base.constructor();

        // Sets the data object that load retrieves into.
        this.ids_data.DataObject = ((PBString) ("d_detail_pledger_offline"));

        return (new PBLong(0));
    }

    /// <summary>
    /// Passes args on through a new unbounded any array filled by AssignFrom, and returns the data
    /// store's result unchanged.
    /// </summary>
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
        PBArray arguments = new PBUnboundedAnyArray();
        arguments.AssignFrom(args);
        PBInt result = this__object.of_saferetrieve_1_1875022546(arguments);
        return result;
    }

    /// <summary>
    /// An unbounded array becomes a new instance, or null when FromUnboundedAnyArray reports 0 or
    /// less. Any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_intdata_pledger(PBAny v) {
        if (v.Value is PBUnboundedAnyArray) {
            PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
            c__n_intdata_pledger data = new c__n_intdata_pledger();
            if (data.FromUnboundedAnyArray(array) > 0) return data;
            return null;
        }
        return (c__n_intdata_pledger)v.Value;
    }
}
