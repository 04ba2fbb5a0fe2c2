using Sybase.PowerBuilder;

// Component c__n_comdata_quoteline_xtra
[PBGroup("n_comdata_quoteline_xtra", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_quoteline_xtra : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// load(): Load the object passed
	[PBFunction("load", new string[] {"long"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBLong lineid)
	{
	// Forwards to the internal object, which is created on first use by getbaseinternalobject, so
	// calling load on a fresh wrapper never needs a prior setup step.
	return getinternalobj().load(lineid);
	}

	// getinternalobj(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternalobj", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_quoteline_xtra getinternalobj()
	{
	// The cast holds only because getbaseinternalobject here always creates a
	// c__n_intdata_quoteline_xtra; changing one without the other fails at runtime.
	return (c__n_intdata_quoteline_xtra) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create - overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Must name the same class that getbaseinternalobject creates, or the two creation paths would
	// produce different internal types.
	return new PBString("n_intdata_quoteline_xtra");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_quoteline_xtra) this.CreateInstance(typeof(c__n_intdata_quoteline_xtra)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_quoteline_xtra()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_quoteline_xtra(PBAny v)
	{
		// A PBAny holding an unbounded any array is rebuilt into a new wrapper; if
		// FromUnboundedAnyArray reports zero or less the cast yields null rather than throwing.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_quoteline_xtra a = new c__n_comdata_quoteline_xtra(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_quoteline_xtra)v.Value;
	}
}
