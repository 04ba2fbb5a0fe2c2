using Sybase.PowerBuilder;

// Component c__n_comdata_sledger_offline_xtra
[PBGroup("n_comdata_sledger_offline_xtra", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_sledger_offline_xtra : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// load(): Load the extension data of the sales ledger account given by operating company and ledger code.
	[PBFunction("load", new string[] {"string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBString operatingcompany, PBString sledgercode)
	{
	// Keyed by operating company and sales ledger code, the same pair as
	// c__n_comdata_sledger.load.
	return getinternaldescendentobject().load(operatingcompany, sledgercode);
	}

	// getinternaldescendentobject(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_sledger_xtra getinternaldescendentobject()
	{
	// The internal type is c__n_intdata_sledger_xtra, without the offline part of this class name;
	// the cast holds only while getbaseinternalobject creates that type.
	return (c__n_intdata_sledger_xtra) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create - Must be overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Names the sledger extra class, not an offline-specific one, matching the type created in
	// getbaseinternalobject.
	return new PBString("n_intdata_sledger_xtra");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_sledger_xtra) this.CreateInstance(typeof(c__n_intdata_sledger_xtra)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_sledger_offline_xtra()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_sledger_offline_xtra(PBAny v)
	{
		// An array payload is rebuilt into a new wrapper; a failed conversion returns null.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_sledger_offline_xtra a = new c__n_comdata_sledger_offline_xtra(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_sledger_offline_xtra)v.Value;
	}
}
