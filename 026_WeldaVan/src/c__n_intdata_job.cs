/*
 * Backs the detail record for jobs. The constructor sets the main table name and key field, then
 * binds the inherited datastore to the detail DataObject named from them. load then retrieves one
 * job by id through a wrapper that forwards to the datastore's safe retrieve.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intdata_job", PBGroupType.NonVisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_job : c__n_internaldataobj_detail
{




    #region Method:  load
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBLong load(PBLong id)
    {
        // The id becomes a one-element string argument array bounded 1 to 1, so id 42 gives
        // {"42"}, and it is then converted to an unbounded Any array; the wrapper's integer result
        // is returned widened to a long.
        return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 1}, false), new[] { PBSystemFunctions.String(id) }  ).ToUnbounded(typeof( PBAny)));
    }
    #endregion
    #region User EventHandler:  create
    [PBEvent("create")]
    public override void create()
    {
		base.create();
    }
    #endregion
    #region User EventHandler:  destroy
    [PBEvent("destroy")]
    public override void destroy()
    {
		base.destroy();
    }
    #endregion
    #region User EventHandler:  constructor
    [PBEventToken(PBEventTokens.Constructor)]
    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        base.constructor();
        
        //  Force key info
        this.is_maintablename = "job";
        this.is_primarykeyfield = "jobid";
        //  Set data object
        this.ids_data.DataObject = "d_detail_" + this.is_maintablename;
        // Return success indicator
        return new PBLong(0);
    }

    #endregion
    #region Implicit Wrapper Functions for Ancestors
    public PBInt
       of_saferetrieve_1_1875022546_1583897533(	c__n_ds this__object
										, PBArray args
										)
    {
        // Copying into a fresh unbounded Any array gives the callee that array type whatever kind
        // the caller built.
        PBArray _args = new PBUnboundedAnyArray();
        _args.AssignFrom(args);
        PBInt returnValue = this__object.of_saferetrieve_1_1875022546(_args);

        return returnValue;
    }
    #endregion
    #region Constructor
    public c__n_intdata_job()
	{
		this._init();
	}
    #endregion
    #region FromAny
    public static explicit operator c__n_intdata_job(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        { 
            c__n_intdata_job returnValue = new c__n_intdata_job();
            // An unbounded Any array is unpacked into a new instance, and null is returned if
            // unpacking reports no success; any other value is cast directly.
            if (returnValue.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
            {
                return returnValue; 
            }
            else
            {
                return null;
            }
        }
        else
        {
            return (c__n_intdata_job)v.Value;
        }
    }
    #endregion
}
