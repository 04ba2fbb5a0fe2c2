using Sybase.PowerBuilder;

// Component c__n_comdata_user
[PBGroup("n_comdata_user", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_user : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// getinternaldescendentobject(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_user getinternaldescendentobject()
	{
	// Valid only while getbaseinternalobject creates c__n_intdata_user; the two must change
	// together.
	return (c__n_intdata_user) getbaseinternalobject();
	}

	// load(): load a user
	[PBFunction("load", new string[] {"string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBString usercode)
	{
	// Users are keyed by user code alone; the internal object is created on the first call.
	return getinternaldescendentobject().load(usercode);
	}

	// getnewinternalobjectname(): Get internal object classname to create - Must be overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Must name the same class that getbaseinternalobject creates.
	return new PBString("n_intdata_user");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_user) this.CreateInstance(typeof(c__n_intdata_user)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_user()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_user(PBAny v)
	{
		// Array payloads become a new wrapper; a failed conversion, zero or less, returns null.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_user a = new c__n_comdata_user(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_user)v.Value;
	}
}
