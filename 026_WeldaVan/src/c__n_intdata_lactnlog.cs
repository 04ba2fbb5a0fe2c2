/*
 * Backs the detail record for lead action log entries. The constructor names the main table and
 * key field and binds the inherited datastore to the detail DataObject built from that name, and
 * load retrieves one entry by id. setprimarykey fills or clears the key column on the datastore's
 * current row, drawing new numbers from the application's autoincrement object. setleadstatus
 * loads the lead through the object factory and writes the lead number, its present status, the
 * target status and detail code, and the current user into row 1, so that row must already exist.
 */
using Sybase.PowerBuilder;

[PBGroup("n_intdata_lactnlog", PBGroupType.NonVisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_lactnlog : c__n_internaldataobj_detail
{




    #region Method:  load
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBLong load(PBLong id)
    {
        // The id is sent as a one-element string argument array, so id 42 gives {"42"}; the
        // wrapper's integer result is widened to a long and returned as is.
        return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 1}, false), new[] { PBSystemFunctions.String(id) }  ).ToUnbounded(typeof( PBAny)));
    }
    #endregion
    #region Method:  setprimarykey
    [PBFunction("setprimarykey", new[] {"boolean"}, PBModifier.Protected, PBFunctionType.Function)]
    public override PBInt setprimarykey(PBBoolean state)
    {
        c__n_autoincrement lnvo_autoincrement = null;
		PBLong ll_autonum = PBLong.DefaultValue;
        PBLong ll_row = PBLong.DefaultValue;

        //  Call search function to get the next value
        // ----------------------------------------------------------------------------------
        if ((this.is_primarykeyfield > "") & (this.is_maintablename > ""))
        { 

            //  Determine if the primary key has been authored in the detail object
            ll_row = this.ids_data.GetRow();
            // With no current row there is no record to key, so 0 is returned without touching
            // anything.
            if ((ll_row < new PBInt(1)) )
            { 
                //  There is no pimrary record - no problem - just return
                return new PBInt(0);
            }
            if ((bool)state)
            { 
                //  If there is a primary record, and we are asked to "generate the next
                //  key - then get it.
                lnvo_autoincrement = this.getappobj().getautoincrement();
                // The next number is drawn for this table name, with the datastore's transaction
                // object passed by reference.
                ll_autonum = lnvo_autoincrement.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename);
            }
            else
            { 
                //  Setting the pkey to NULL signifies key is being deleted from the record
                ll_autonum.SetNull();
            }
            // The column name joins table and key field, here lactnlog_lactionno; when clearing, a
            // null is written to it as well.
            this.setitemnumber(ll_row, this.is_maintablename + "_" + this.is_primarykeyfield, (PBDouble)ll_autonum);
            // Only a requested generation that came back null gives -1; a clear that wrote null
            // still falls through to 1.
            if ((PBSystemFunctions.IsNull(ll_autonum) & state))
            { 
                return new PBInt(-1);
            }
        }
        return new PBInt(1);
    }
    #endregion
    #region Method:  setleadstatus
    [PBFunction("setleadstatus", new[] {"long", "long", "string", "string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt setleadstatus(PBLong row, PBLong leadno, PBString statuscode, PBString statusdetailcode)
    {
        c__n_comdata_lead lnvo_lead = null;
        PBLong ll_rtn = PBLong.DefaultValue;
        // An empty detail code is turned into null, so the log column holds null rather than an
        // empty string.
        if ((PBSystemFunctions.Len(statusdetailcode) == (PBLong)new PBInt(0)))
        { 
            statusdetailcode.SetNull();
        }
        lnvo_lead = this.getappobj().getobjectfactory().getlead();
        //  Note that this function text is kinda a repeat of
        //  n_rte_data_lead::f_readytolose as I don't want to mix the meanings
        //  of the return codes between functions
        ll_rtn = lnvo_lead.load(leadno);
        // Any non-negative load result, zero included, is taken as success.
        if ((ll_rtn >= new PBInt(0)) )
        { 
            //  Set the status log record
            this.setitem(1, "lactnlog_leadno", PBSystemFunctions.String(leadno));
            // The from status is read from row 1 of the loaded lead.
            this.setitem(1, "lactnlog_fromstatus", (PBString)lnvo_lead.getitem(1, "lead_leadsttscd"));
            this.setitem(1, "lactnlog_tostatus", statuscode);
            this.setitem(1, "lactnlog_tosttsdtl", statusdetailcode);
            this.setitem(1, "lactnlog_user", this.getappobj().getuserid());
            return new PBInt(1);
        }
        else
        { 
            // A negative load result returns -1 and leaves the log row unchanged.
            return new PBInt(-1);
        }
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
    [PBEvent("constructor")]
    [PBEventToken(PBEventTokens.Constructor)]
    public override PBLong constructor()
    {
        base.constructor();
        
        //  Force key info
        this.is_maintablename = "lactnlog";
        this.is_primarykeyfield = "lactionno";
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
    public c__n_intdata_lactnlog()
	{
		this._init();
	}
    #endregion
    #region FromAny
    public static explicit operator c__n_intdata_lactnlog(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        { 
            c__n_intdata_lactnlog returnValue = new c__n_intdata_lactnlog();
            // A failed unpack gives null; values that are not unbounded Any arrays are cast
            // directly.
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
            return (c__n_intdata_lactnlog)v.Value;
        }
    }
    #endregion
}
