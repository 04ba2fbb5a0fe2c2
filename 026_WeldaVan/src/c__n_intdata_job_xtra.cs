using Sybase.PowerBuilder;

[PBFieldInfoCollection(new object[] { "is_maintablename", "quote_xtra", typeof( PBString)})]
[PBGroup("n_intdata_job_xtra", PBGroupType.NonVisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_job_xtra : c__n_internaldataobj_detail_xtra
{

    #region Method:  load
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Function)]
    public override PBLong load(PBLong id)
    {
        PBString ls_where = PBString.DefaultValue;
        PBLong ll_rtn = PBLong.DefaultValue;
        PBInt li_exists = PBInt.DefaultValue;
        // Clears earlier criteria first; otherwise a previous id's condition would be combined
        // with this one.
        clearselectcriteria();
        
        //  While object has it's own primary, can't delegate to the regular load
        //  as we need to retrieve based on primary key in the xtra object.
        ls_where = "jobid";
        // Filters on jobid in the xtra table itself rather than delegating to the regular load,
        // because the xtra object has its own primary key.
        this.addselectcriteria(ls_where, PBSystemFunctions.String(id), 1);
        ll_rtn = (PBLong)(this.ids_data.of_saferetrieve());
        // Zero rows means either no job exists or the xtra row was never created. The count below
        // tells these cases apart.
        if ((ll_rtn == new PBInt(0)) )
        { 
            //  It's conceivable that the main object contains the primary key and the 
            //  xtra table row is missing - so the row wasn't created in the initial factory 
            //  creation.  When this condition is found, create a new row on the fly with 
            //  appropriate primary key set.
            // Retry until success
            do
            {
                    // Execute and retry loop on error
                    IPBValue[] li_exists_Args = new IPBValue[]{li_exists};
                    // The count query is repeated for as long as f_validateconnection reports the
                    // connection as not valid.
                    Sybase.PowerBuilder.DB.PBSQL.Select(Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new [] {"select count (*) from dba.job where jobid = ","    "}, new IPBValue[]{id}), new Sybase.PowerBuilder.DB.DBOutputVarInfo[]{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), new IPBValue[] {id}, li_exists_Args, new PBDataType[] {(PBDataType)7}, this.ids_data.itr_object); li_exists = (PBInt)li_exists_Args[0];
            } while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object)) ;
            // A new row is made only when the count is positive. With a count of zero, load still
            // returns 0.
            if (((PBLong)li_exists > new PBInt(0)) )
            { 
                this.@new();
                // The column name is the table name, an underscore, then the key, so for job id 42
                // "job_xtra_jobid" is set to "42".
                this.setitem(1, this.is_maintablename + "_" + ls_where, PBSystemFunctions.String(id));
                // Resets the new row's status so the key value just set does not count as a user
                // change. The row is only counted as present through the return value of 1.
                this.ids_data.SetItemStatus(1, new PBInt(0), new PBDWBufferValue((PBDWBuffer)0), new PBDWItemStatusValue((PBDWItemStatus)0));
                ll_rtn = (PBLong)new PBInt(1);
            }
        }
        return ll_rtn;
    }
    #endregion
    #region User EventHandler:  constructor
    [PBEvent("constructor")]
    [PBEventToken(PBEventTokens.Constructor)]
    public override PBLong constructor()
    {
        base.constructor();

        this.is_maintablename = "job_xtra";

        return new PBLong(0);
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
    #region Constructor
    public c__n_intdata_job_xtra()
	{
		this._init();
	}
    #endregion
    #region FromAny
    public static explicit operator c__n_intdata_job_xtra(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        { 
            c__n_intdata_job_xtra returnValue = new c__n_intdata_job_xtra();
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
            return (c__n_intdata_job_xtra)v.Value;
        }
    }
    #endregion
}
