using Sybase.PowerBuilder;

// Component c__n_comdata_quote_xtra
[PBGroup("n_comdata_quote_xtra", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_quote_xtra : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// load(): Loads a quote.  Returns 1 if succeeded. -1 otherwise.
	[PBFunction("load", new string[] {"long"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBLong id)
	{
	// Per the method's own comment, returns 1 on success and -1 otherwise; the internal object is
	// created lazily on the first call.
	return getinternalobj().load(id);
	}

	// getinternalobj(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternalobj", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_quote_xtra getinternalobj()
	{
	// Safe only while getbaseinternalobject creates c__n_intdata_quote_xtra; the two must change
	// together.
	return (c__n_intdata_quote_xtra) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create - overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Keep in step with the type created in getbaseinternalobject so both creation paths agree.
	return new PBString("n_intdata_quote_xtra");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_quote_xtra) this.CreateInstance(typeof(c__n_intdata_quote_xtra)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
	}

	// Events ------------------------------------------------------------------

	// create: 
	[PBEvent("create")]
	override public void create()
	{
		base.create();

	}

	// destroy: 
	[PBEvent("destroy")]
	override public void destroy()
	{
		base.destroy();

	}

	// Constructor: Call _init
	
	
	public c__n_comdata_quote_xtra()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_quote_xtra(PBAny v)
	{
		// An unbounded any array is converted into a fresh wrapper; a result of zero or less from
		// FromUnboundedAnyArray makes the cast return null.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_quote_xtra a = new c__n_comdata_quote_xtra(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_quote_xtra)v.Value;
	}
}
