using Sybase.PowerBuilder;

// Component c__n_comdata_sledger
[PBGroup("n_comdata_sledger", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_sledger : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// load(): Load the s_ledger object passed.
	[PBFunction("load", new string[] {"string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBString operatingcompany, PBString salesledgercode)
	{
	// The account key is the pair of operating company and sales ledger code; both are needed to
	// identify one account.
	return getinternaldescendentobject().load(operatingcompany, salesledgercode);
	}

	// newrecord(): Creating a new record directly is not supported here; always returns -1.
	[PBFunction("newrecord", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBInt newrecord()
	{
	// Overrides the base so callers cannot start a blank record here; new accounts come only from
	// createfrommodelaccount or createfrommodelfordivision, so a caller checking for -1 must
	// switch to one of those.
	return new PBInt(-1);
	}

	// createfrommodelaccount(): Create sales ledger from model
	[PBFunction("createfrommodelaccount", new string[] {"string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBInt createfrommodelaccount(PBString operatingcompany, PBString modelaccount)
	{
	// Builds the account by copying a model account within the given operating company; the result
	// code comes straight from the internal object.
	return getinternaldescendentobject().createfrommodelaccount(operatingcompany, modelaccount);
	}

	// getinternaldescendentobject(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_sledger getinternaldescendentobject()
	{
	// Valid only while getbaseinternalobject creates c__n_intdata_sledger; both must change
	// together.
	return (c__n_intdata_sledger) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create - Must be overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Must name the class created in getbaseinternalobject.
	return new PBString("n_intdata_sledger");
	}

	// createfrommodelfordivision(): Create sales ledger from model for given division number
	[PBFunction("createfrommodelfordivision", new string[] {"string","long","string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBInt createfrommodelfordivision(PBString operatingcompany, PBLong divno, PBString vatcode, PBString model)
	{
	// Variant of model creation that also takes a division number and VAT code; the arguments pass
	// through unchanged, in this order.
	return getinternaldescendentobject().createfrommodelfordivision(operatingcompany, divno, vatcode, model);
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_sledger) this.CreateInstance(typeof(c__n_intdata_sledger)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_sledger()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_sledger(PBAny v)
	{
		// An array payload becomes a new wrapper; a conversion result of zero or less yields null.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_sledger a = new c__n_comdata_sledger(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_sledger)v.Value;
	}
}
