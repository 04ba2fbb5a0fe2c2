/*
 * Extends a framework datastore with optional shared-data caching, transaction-aware retrieve and
 * update, automatic reconnect-and-retry on database code -308, and SQL rewriting before statements
 * reach the database. ue_retrieve and ue_refreshcache go through the application's datawindow
 * cache service when ib_cache is set, and otherwise do a plain Retrieve. dberror records the
 * latest database error into protected fields; ue_retrieve and pfc_update read those fields
 * afterwards when they hand a failure to a new c__n_errorhandler. of_settransobject, retrievestart
 * and updatestart share ii_lastincrement, so the transaction is re-bound whenever its connection
 * increment has changed since the last bind.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroup("n_ds", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\combase.pbl", null, "dotnetxmlapi")]
internal partial class c__n_ds : c__pfc_n_ds
{
    /// <summary>
    /// When true, ue_retrieve and ue_refreshcache consult the application's datawindow cache under
    /// is_cache_id instead of always querying the database.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ib_cache", null, "n_ds", false, typeof(PBBoolean), PBModifier.Public, "= false")]
    public PBBoolean ib_cache = new PBBoolean( false );
    /// <summary>
    /// Key under which this datastore's result set is registered in, and fetched from, the
    /// datawindow cache.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_cache_id", null, "n_ds", null, null, PBModifier.Public, "")]
    public PBString is_cache_id = PBString.DefaultValue;
    /// <summary>
    /// Retrieval arguments used when registering this datastore in the cache; ue_retrieve compares
    /// them with is_args_emtpy to decide whether to register with or without arguments.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "is_args", null, "n_ds", null, null, PBModifier.Public, "")]
    [PBArray( typeof( PBString ), new int[] { 1,20 } )]
    public PBArray is_args = new PBBoundedStringArray( new PBArray.ArrayBounds( new int[]{1,20},false ) );
    /// <summary>
    /// When true, dberror skips the error-handler branch and takes the path that copies the error
    /// onto the transaction and calls the base event.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ib_suppresserrornotify", null, "n_ds", null, null, PBModifier.Public, "")]
    public PBBoolean ib_suppresserrornotify = PBBoolean.DefaultValue;
    /// <summary>
    /// Multi-table update service; pfc_update delegates to it whenever it is valid, and
    /// of_setmultitable creates or destroys it.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "inv_multitable", null, "n_ds", null, null, PBModifier.Public, "")]
    public c__n_cst_dssrv_multitable inv_multitable;
	/// <summary>
	/// Twenty-slot array that is never filled here; it serves as the reference value for "no cache
	/// arguments" in ue_retrieve.
	/// </summary>
	[PBArray( typeof( PBString ), new int[] { 1,20 } )]
	[PBVariable(VariableTypeKind.Instance, "is_args_emtpy", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBArray is_args_emtpy = new PBBoundedStringArray( new PBArray.ArrayBounds( new int[]{1,20},false ) );
	/// <summary>
	/// Connection increment seen at the last of_settransobject call; constructor sets it to -1, and
	/// retrievestart and updatestart compare it with the transaction's current value.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ii_lastincrement", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBInt ii_lastincrement = PBInt.DefaultValue;
	/// <summary>
	/// is_lastdberrortext, is_lastdberrorsyntax, il_lastdberrcode and il_lastdberrrow are written
	/// by dberror and later passed to of_processdatabaseerror by ue_retrieve and pfc_update.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_lastdberrortext", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBString is_lastdberrortext = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_lastdberrorsyntax", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBString is_lastdberrorsyntax = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "il_lastdberrcode", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBLong il_lastdberrcode = PBLong.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "il_lastdberrrow", null, "n_ds", null, null, PBModifier.Protected, "")]
	protected PBLong il_lastdberrrow = PBLong.DefaultValue;
	/// <summary>
	/// Defaults to 'SYSTEM' and is replaced only through of_setconnectionname.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_connectionname", null, "n_ds", "SYSTEM", typeof(PBString), PBModifier.Protected, "= 'SYSTEM'")]
	protected PBString is_connectionname = new PBString( "SYSTEM" );

    /// <summary>
    /// Returns the row count or a retrieve result, and uses -1 for failure. cacheResult starts at
    /// -2, meaning no usable cache, which falls through to a plain Retrieve. It stays -2 when the
    /// transaction, its application or the cache object is invalid. Any cache result other than 1,
    /// 0, -1 or -2 leaves retriveResult at its default.
    /// </summary>
    [PBEvent("ue_retrieve")]
    public virtual PBLong ue_retrieve()
    {
        PBLong retriveResult = PBLong.DefaultValue;
        PBInt cacheResult = PBInt.DefaultValue;
        c__n_ds lds_cache = null;
        c__n_errorhandler decfg = null;

        if ((bool)(this.ib_cache))
        {
            cacheResult = new PBInt((int)(-2));
            if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object)) && (bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object.of_getapplication())) && (bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object.of_getapplication().getdwcache())))
                cacheResult = this.itr_object.of_getapplication().getdwcache().of_isregistered(this.is_cache_id);
            switch ((int)cacheResult)
            {
                // Already cached: the cached datastore shares its data into this one, so RowCount
                // reflects the cached rows without querying the database.
                case 1:
                    this.itr_object.of_getapplication().getdwcache().of_getregistered_2_1438817508<c__n_ds>(this.is_cache_id, ref lds_cache);
                    lds_cache.ShareData((c__n_ds)PBSystemFunctions.PBCheckNull((PBPowerObject)this));
                    retriveResult = this.RowCount();
                    break;
                // Not yet cached: register first, with the twenty arguments only if is_args
                // differs from the empty reference array, and then fetch the registration back.
                // Sharing happens only if that fetch returns 1; otherwise an error is raised and
                // RowCount is still returned.
                case 0:
                    if ((bool)(this.is_args == this.is_args_emtpy))
                        this.itr_object.of_getapplication().getdwcache().of_register(this.is_cache_id, this.DataObject, (c__n_tr)this.itr_object);
                    else
                        this.of_register_4_1875022546_4_pfc1100282400(this.itr_object.of_getapplication().getdwcache(), this.is_cache_id, this.DataObject, this.itr_object, this.is_args.ToBounded(typeof(PBAny), new PBArray.ArrayBounds(new int[]{1,20})));
                    cacheResult = this.itr_object.of_getapplication().getdwcache().of_getregistered_2_1438817508<c__n_ds>(this.is_cache_id, ref lds_cache);
                    if ((bool)(cacheResult == (PBInt)1))
                        lds_cache.ShareData((c__n_ds)PBSystemFunctions.PBCheckNull((PBPowerObject)this));
                    else
                        this.itr_object.of_getapplication().geterror().throwerror(new PBString("Data Window Caching"), new PBString("Error Caching Data"));
                    retriveResult = this.RowCount();
                    break;
                // A cache access error is reported with an exclamation icon, and the event returns
                // -1, which can then trigger the database-error processing below.
                case -1:
                    this.itr_object.of_getapplication().geterror().throwerror(new PBString("Data Window Caching"), new PBString("An Error occurred while attempting to access cached Data"), new PBAny((IPBValue)new PBIconValue(PBIcon.Exclamation)));
                    retriveResult = (PBLong)new PBInt((int)(-1));
                    break;
                case -2:
                    retriveResult = this.Retrieve();
                    break;
            }
        }
        else
            retriveResult = this.Retrieve();
        // Only when the result is -1 and the application's error mode is 4 are the error details
        // last captured by dberror handed to a new error handler. This means dberror must have run
        // during the failing call for these details to be current.
        if ((bool)(retriveResult == (PBLong)new PBInt((int)(-1))) && (bool)(this.itr_object.of_getapplication().geterror().getmode() == (PBLong)new PBInt((int)4)))
        {
            decfg = (c__n_errorhandler)base.CreateInstance(typeof(c__n_errorhandler));
            decfg.of_processdatabaseerror_7_1438818035<c__n_tr>(this.il_lastdberrcode, this.is_lastdberrortext, this.is_lastdberrorsyntax, new PBDWBufferValue((PBDWBuffer)PBDWBuffer.Primary), this.il_lastdberrrow, this.DataObject,ref this.itr_object);
        }
        return retriveResult;
    }

    /// <summary>
    /// Refreshes the cached copy only when caching is on, the cache object is valid and is_cache_id
    /// is registered (of_isregistered returns 1); in any other case it falls back to ue_retrieve,
    /// which may register the entry.
    /// </summary>
    [PBEvent("ue_refreshcache")]
    public virtual PBLong ue_refreshcache()
    {
        if ((bool)(this.ib_cache & PBSystemFunctions.IsValid((PBPowerObject)(c__pfc_n_cst_dwcache)this.itr_object.of_getapplication().getdwcache())) && (bool)(this.itr_object.of_getapplication().getdwcache().of_isregistered(this.is_cache_id) == 1))
            return this.itr_object.of_getapplication().getdwcache().of_refresh(this.is_cache_id);
        else
            return this.ue_retrieve();
    }

    /// <summary>
    /// Returns -1 immediately if either flag is null. Otherwise it returns the Update or multitable
    /// result, and on -1 in error mode 4 it runs the same error processing as ue_retrieve.
    /// </summary>
    [PBEvent("pfc_update")]
    public virtual PBInt pfc_update(PBBoolean ab_accepttext, PBBoolean ab_resetflag)
    {
        PBInt pbdbrtn = PBInt.DefaultValue;
        c__n_errorhandler decfg = null;

        if ((bool)(PBSystemFunctions.IsNull((PBAny)ab_accepttext) | PBSystemFunctions.IsNull((PBAny)ab_resetflag)))
        {
            return -1;
        }
        // A valid multitable service takes over the whole update, and then no connection
        // validation loop runs.
        if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)(c__n_cst_dssrv_multitable)this.inv_multitable)))
            pbdbrtn = this.inv_multitable.of_update(ab_accepttext, ab_resetflag);
        else
        {
            // Update is repeated for as long as f_validateconnection reports the transaction as
            // not valid; it stops after the first attempt made on a connection that validates.
            do
            {
                pbdbrtn = this.Update(ab_accepttext, ab_resetflag);
            }
            while(!(bool)c__f_validateconnection.f_validateconnection(this.itr_object)); 
        }
        if ((bool)(pbdbrtn == -1) && (bool)(this.itr_object.of_getapplication().geterror().getmode() == (PBLong)new PBInt((int)4)))
        {
            decfg = (c__n_errorhandler)base.CreateInstance(typeof(c__n_errorhandler));
            decfg.of_processdatabaseerror_7_1438818035<c__n_tr>(this.il_lastdberrcode, this.is_lastdberrortext, this.is_lastdberrorsyntax, new PBDWBufferValue((PBDWBuffer)PBDWBuffer.Primary), this.il_lastdberrrow, this.DataObject, ref this.itr_object);
        }

        return pbdbrtn;
    }

    /// <summary>
    /// Returns -1 for a null switch, 1 when the service is created or destroyed, and 0 when nothing
    /// changes, meaning it was already present when switching on or already absent when switching
    /// off.
    /// </summary>
    [PBFunction("of_setmultitable", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt of_setmultitable(PBBoolean ab_switch)
    {
        if ((bool)(PBSystemFunctions.IsNull((PBAny)ab_switch)))
        {
            return -1;
        }
        if ((bool)ab_switch)
        {
            if ((bool)(!PBSystemFunctions.IsValid((PBPowerObject)(c__n_cst_dssrv_multitable)this.inv_multitable)))
            {
                this.inv_multitable = (c__n_cst_dssrv_multitable)base.CreateInstance(typeof(c__n_cst_dssrv_multitable));
                // The service is told which datastore it works on before pfc_update can delegate
                // to it.
                this.inv_multitable.of_setrequestor(this);
                return 1;
            }
        }
        else if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)(c__n_cst_dssrv_multitable)this.inv_multitable)))
        {
            ((IPBSession)PBSession.CurrentSession).DestroyObject((object)this.inv_multitable);
            return 1;
        }
        return 0;
    }

    /// <summary>
    /// Records the transaction's connection increment before binding, so later retrievestart and
    /// updatestart calls can detect that the connection was re-established.
    /// </summary>
    [PBFunction("of_settransobject", new string[] {"n_tr"}, PBModifier.Public, PBFunctionType.Function)]
    public override PBInt of_settransobject(c__n_tr atr_object)
    {
        this.ii_lastincrement = atr_object.of_getconnectionincrement();
        return base.of_settransobject(atr_object);
    }

    [PBFunction("of_setconnectionname", new string[] {"string"}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt of_setconnectionname(PBString as_connectionname)
    {
        this.is_connectionname = as_connectionname;
        return 1;
    }

    /// <summary>
    /// Tries Retrieve up to five times. It returns -3 if the transaction becomes invalid, and
    /// otherwise returns the Retrieve result after a rollback whenever SQLDBCode is 0 or any code
    /// other than -308.
    /// </summary>
    [PBFunction("of_saferetrieve", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt of_saferetrieve()
    {
        PBInt li_retry = PBInt.DefaultValue;
        PBLong llRC = PBLong.DefaultValue;

        for (li_retry = 1; li_retry <= 5; li_retry += (short)1)
        {
            llRC = this.Retrieve();
            if ((bool)(!PBSystemFunctions.IsValid((PBPowerObject)this.itr_object)))
            {
                return -3;
            }
            else if ((bool)(this.itr_object.SQLDBCode == (PBLong)new PBInt((int)0)))
            {
                this.itr_object.of_rollback();
                return (PBInt)llRC;
            }
            else if ((bool)(this.itr_object.SQLDBCode == (PBLong)new PBInt((int)-308)))
            {
                if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object) & !PBSystemFunctions.IsNull(new PBAny((PBPowerObject)(c__n_tr)PBSystemFunctions.PBCheckNull((PBPowerObject)this.itr_object)))) && (bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object.of_getapplication()) & !PBSystemFunctions.IsNull(new PBAny((PBPowerObject)(c__n_internal_application)PBSystemFunctions.PBCheckNull((PBPowerObject)this.itr_object.of_getapplication())))))
                {
                    llRC = (PBLong)this.itr_object.of_getapplication().reconnect();
                    if ((bool)(llRC < (PBLong)new PBInt((int)1)))
                        return -308;
                }
            }
            else
            {
                this.itr_object.of_rollback();
                return (PBInt)llRC;
            }
        }
        return 1;
    }

    /// <summary>
    /// Same retry rules as of_saferetrieve, but it passes up to twenty retrieval arguments. Any
    /// arguments beyond the twentieth are not passed.
    /// </summary>
    [PBFunction("of_saferetrieve", new string[] { "any" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_saferetrieve_1_1875022546([PBArray(typeof(PBAny))] PBArray args)
    {
        PBInt li_retry = PBInt.DefaultValue;
        PBArray als_args = new PBUnboundedAnyArray();
        PBLong llRC = PBLong.DefaultValue;

        als_args.AssignFrom(args);
        // add if there are less than 20 arguments
        for (li_retry = (PBInt)(PBSystemFunctions.UpperBound((PBAny)args) + (PBLong)new PBInt((int)1)); li_retry <= 20; li_retry += (short)1)
        {
            als_args[als_args.Extend((int)(PBLong)li_retry)] = (object)(PBAny)new PBString("");
        }//end for
        for (li_retry = 1; li_retry <= 5; li_retry += (short)1)
        {
            llRC = this.Retrieve((PBAny)als_args[(PBLong)new PBInt((int)1)],(PBAny)als_args[(PBLong)new PBInt((int)2)],(PBAny)als_args[(PBLong)new PBInt((int)3)],(PBAny)als_args[(PBLong)new PBInt((int)4)],(PBAny)als_args[(PBLong)new PBInt((int)5)],(PBAny)als_args[(PBLong)new PBInt((int)6)],(PBAny)als_args[(PBLong)new PBInt((int)7)],(PBAny)als_args[(PBLong)new PBInt((int)8)],(PBAny)als_args[(PBLong)new PBInt((int)9)],(PBAny)als_args[(PBLong)new PBInt((int)10)],(PBAny)als_args[(PBLong)new PBInt((int)11)],(PBAny)als_args[(PBLong)new PBInt((int)12)],(PBAny)als_args[(PBLong)new PBInt((int)13)],(PBAny)als_args[(PBLong)new PBInt((int)14)],(PBAny)als_args[(PBLong)new PBInt((int)15)],(PBAny)als_args[(PBLong)new PBInt((int)16)],(PBAny)als_args[(PBLong)new PBInt((int)17)],(PBAny)als_args[(PBLong)new PBInt((int)18)],(PBAny)als_args[(PBLong)new PBInt((int)19)],(PBAny)als_args[(PBLong)new PBInt((int)20)]);
            if ((bool)(!PBSystemFunctions.IsValid((PBPowerObject)this.itr_object)))
            {
                return -3;
            }
            else if ((bool)(this.itr_object.SQLDBCode == (PBLong)new PBInt((int)0)))
            {
                this.itr_object.of_rollback();
                return (PBInt)llRC;
            }
            else if ((bool)(this.itr_object.SQLDBCode == (PBLong)new PBInt((int)-308)))
            {
                if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object) & !PBSystemFunctions.IsNull(new PBAny((PBPowerObject)(c__n_tr)PBSystemFunctions.PBCheckNull((PBPowerObject)this.itr_object)))) && (bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object.of_getapplication()) & !PBSystemFunctions.IsNull(new PBAny((PBPowerObject)(c__n_internal_application)PBSystemFunctions.PBCheckNull((PBPowerObject)this.itr_object.of_getapplication())))))
                {
                    llRC = (PBLong)this.itr_object.of_getapplication().reconnect();
                    if ((bool)(llRC < (PBLong)new PBInt((int)1)))
                        return -308;
                }
            }
            else
            {
                if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object)))
                    this.itr_object.of_rollback();
                return (PBInt)llRC;
            }
        }
        return 1;
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        base.destroy();
    }

    /// <summary>
    /// Rewrites the statement after the base handler has run, then installs it with SetSQLPreview.
    /// The event returns 0 in every case, including the early exit when the type, syntax or buffer
    /// is null.
    /// </summary>
    [PBEvent("sqlpreview")]
    [PBEventToken(PBEventTokens.pbm_dwnsqlpreview)]
    public override PBLong sqlpreview(PBSQLPreviewFunctionValue request, PBSQLPreviewTypeValue sqltype, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row)
    {
        PBString syntax = PBString.DefaultValue;
        PBInt prc = PBInt.DefaultValue;
		PBLong rtn=PBLong.DefaultValue;
		rtn=base.sqlpreview(request, sqltype, sqlsyntax, buffer, row);
        if ((bool)(PBSystemFunctions.IsNull(new PBAny((IPBValue)sqltype)) | PBSystemFunctions.IsNull((PBAny)sqlsyntax) | PBSystemFunctions.IsNull(new PBAny((IPBValue)buffer))))
        {
            return 0;
        }
        if ((bool)(PBSystemFunctions.IsValid((PBPowerObject)(c__n_tr)this.itr_object)) && (bool)(PBSystemFunctions.IsValid((PBPowerObject)this.itr_object.of_getapplication())))
        {
            // When the transaction forces an owner prefix, unprefixed INSERT and UPDATE statements
            // get the "dba" owner. For example, "insert into orders ..." has its first 12
            // characters replaced, giving "insert into \"dba\".orders ...".
            if ((bool)this.itr_object.of_forceownerprefix())
            {
                if ((bool)(PBSystemFunctions.Left(PBSystemFunctions.Lower(sqlsyntax),(PBLong)new PBInt((int)11)) == new PBString("insert into") & PBSystemFunctions.Left(PBSystemFunctions.Lower(sqlsyntax),(PBLong)new PBInt((int)16)) != new PBString("insert into \"dba")))
                {
                    sqlsyntax = new PBString("insert into \"dba\".") + PBSystemFunctions.Mid(sqlsyntax, (PBLong)new PBInt((int)13));
                }
                if ((bool)(PBSystemFunctions.Left(PBSystemFunctions.Lower(sqlsyntax),(PBLong)new PBInt((int)7)) == new PBString("update ") & PBSystemFunctions.Left(PBSystemFunctions.Lower(sqlsyntax),(PBLong)new PBInt((int)11)) != new PBString("update \"dba")))
                {
                    sqlsyntax = new PBString("update \"dba\".") + PBSystemFunctions.Mid(sqlsyntax, (PBLong)new PBInt((int)7));
                }
            }
            // Every statement, rewritten or not, passes through the transaction's
            // of_adjustsqlforopco. A SetSQLPreview result below 1 raises a syntax error through
            // the application's error object.
            syntax = this.itr_object.of_adjustsqlforopco(sqlsyntax);
            prc = this.SetSQLPreview(syntax);
            if ((bool)((PBLong)prc < (PBLong)new PBInt((int)1)))
            {
                this.itr_object.of_getapplication().geterror().throwerror(new PBString("Syntax Error"), new PBString("Invalid SQL Select Statement"));
            }
        }

        return 0;
    }

    /// <summary>
    /// Stores the error details first, so callers can process them after the failing call returns.
    /// Code -308 skips all further handling and returns 0, which leaves the retry logic in
    /// of_saferetrieve to react to it.
    /// </summary>
    [PBEvent("dberror")]
    [PBEventToken(PBEventTokens.pbm_dwndberror)]
    public override PBLong dberror(PBLong sqldbcode, PBString sqlerrtext, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row)
    {
        PBBoolean tfflag = new PBBoolean(false);
        PBBoolean isLockTimeoutExceeded = PBBoolean.DefaultValue;
        c__n_errorhandler decfg = null;
		PBLong iRC=PBLong.DefaultValue;


        this.is_lastdberrortext = sqlerrtext;
        this.il_lastdberrcode = sqldbcode;
        this.is_lastdberrorsyntax = sqlsyntax;
        this.il_lastdberrrow = row;
        // tfflag is set true here, so the non-suppressed condition below depends on it as well as
        // on ib_suppresserrornotify.
        tfflag = new PBBoolean(true);

        if ((bool)(sqldbcode == (PBLong)new PBInt((int)-308)))
            isLockTimeoutExceeded = new PBBoolean(true);
        else
            isLockTimeoutExceeded = new PBBoolean(false);

        if ((bool)!isLockTimeoutExceeded)
        {
            if ((bool)(!(bool)this.ib_suppresserrornotify & !(bool)tfflag))
            {
                decfg = (c__n_errorhandler)base.CreateInstance(typeof(c__n_errorhandler));
                return decfg.of_processdatabaseerror_7_1438818035<c__n_tr>(sqldbcode, sqlerrtext, sqlsyntax, buffer, row, this.DataObject ,ref base.itr_object);
            }
            else
            {
                // Copies the code and text onto the transaction before calling the base event, so
                // the transaction's SQLDBCode reflects this error afterwards.
                this.itr_object.SQLDBCode = sqldbcode;
                this.itr_object.SQLErrText = sqlerrtext;
                iRC = base.dberror(sqldbcode, sqlerrtext, sqlsyntax, buffer, row);
                return iRC;
            }
        }
        return 0;
    }

    /// <summary>
    /// Runs the base destructor, then switches the multitable service off so that an existing
    /// instance is destroyed along with this datastore.
    /// </summary>
    [PBEvent("destructor")]
    [PBEventToken(PBEventTokens.pbm_destructor)]
	public override PBLong destructor()
	{
		PBLong rtn = PBLong.DefaultValue;
		base.destructor();
		of_setmultitable(new PBBoolean(false));
		return (0);
	}

    /// <summary>
    /// Re-binds the transaction when its connection increment differs from the one recorded at the
    /// last bind, so the retrieve runs against the current connection.
    /// </summary>
    [PBEvent("retrievestart")]
    [PBEventToken(PBEventTokens.pbm_dwnretrievestart)]
    public override PBLong retrievestart()
    {
        PBInt li_increment = PBInt.DefaultValue;
        PBLong rtn = PBLong.DefaultValue;

        if ((bool)PBSystemFunctions.IsValid((PBPowerObject)this.itr_object))
        {
            li_increment = this.itr_object.of_getconnectionincrement();
            if ((bool)(this.ii_lastincrement != li_increment))
            {
                this.of_settransobject(this.itr_object);
            }
        }
        return base.retrievestart(); ;
    }

    /// <summary>
    /// Makes the same increment check as retrievestart before the update begins; unlike
    /// retrievestart, it does not first test whether the transaction is valid.
    /// </summary>
    [PBEvent("updatestart")]
    [PBEventToken(PBEventTokens.pbm_dwnupdatestart)]
    public override PBLong updatestart()
    {
        PBInt li_increment = PBInt.DefaultValue;
        PBLong rtn = PBLong.DefaultValue;

        base.updatestart();

        li_increment = this.itr_object.of_getconnectionincrement();
        if ((bool)(this.ii_lastincrement != li_increment))
            this.of_settransobject(this.itr_object);
        return base.updatestart();
    }

    /// <summary>
    /// Sets the recorded increment to -1 after base construction, so it holds -1 until
    /// of_settransobject records the transaction's value.
    /// </summary>
    [PBEvent("constructor")]
    [PBEventToken(PBEventTokens.pbm_constructor)]
    public override PBLong constructor()
    {
        PBLong rtn = PBLong.DefaultValue;
        base.constructor();
        this.ii_lastincrement = new PBInt((int)-1);
        return (0);
    }
	
    /// <summary>
    /// After each retrieve finishes, rolls back if the transaction reports auto-rollback, ending
    /// the read transaction. The event always returns 0.
    /// </summary>
    [PBEvent("retrieveend")]
    [PBEventToken(PBEventTokens.pbm_dwnretrieveend)]
    public override PBLong retrieveend(PBLong rowcount)
    {
        PBLong rtn = PBLong.DefaultValue;
        base.retrieveend(rowcount);
        if ((bool)PBSystemFunctions.IsValid((PBPowerObject)this.itr_object) && (bool)this.itr_object.of_getautorollback())
            this.itr_object.of_rollback();
        return 0;
    }

    /// <summary>
    /// Copies the caller's arguments into a fresh array bounded 1 to 20 before passing them to the
    /// cache's registration, so the registration always receives exactly that shape.
    /// </summary>
    public PBInt of_register_4_1875022546_4_pfc1100282400(c__pfc_n_cst_dwcache this__object, PBString as_id, PBString as_dwobjectname, c__n_tr atr_obj, PBArray aa_args)
    {
        PBArray lada_args;
        PBInt li_rc = PBInt.DefaultValue;
        lada_args = new PBBoundedAnyArray(new PBArray.ArrayBounds(new int[]{1,20},false));
        lada_args.AssignFrom(aa_args);
        li_rc = this__object.of_register_4_1875022546(as_id, as_dwobjectname, atr_obj, lada_args);
        return li_rc;
    }


    /// <summary>
    /// A value holding an unbounded any-array is rebuilt into a new instance, with null returned
    /// when FromUnboundedAnyArray reports 0 or less. Any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_ds(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
            c__n_ds obj = new c__n_ds();
            if (obj.FromUnboundedAnyArray(arr) > 0)
            {
                return obj;
            }
            else
            {
                return null;
            }
        }
        else
            return (c__n_ds)v.Value;
    }

    /// <summary>
    /// _init runs on every construction, including the instances built by the conversion operator
    /// above.
    /// </summary>
    public c__n_ds()
    {
        this._init();
    }
}
