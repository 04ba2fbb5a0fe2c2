using Sybase.PowerBuilder;

// Component c__n_comerror
[PBGroup("n_comerror", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comerror : c__n_comobj
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// geterrorsource(): Get the source of the actual error from the error object
	[PBFunction("geterrorsource", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBString geterrorsource()
	{
	   // Every member reads the application's shared error object, not state held by this wrapper,
	   // so all instances see the same last error.
	   return getinternalapplication().geterror().geterrorsource();
	}

	// geterrortext(): Get description of the actual error from the error object
	[PBFunction("geterrortext", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBString geterrortext()
	{
	   return getinternalapplication().geterror().geterrortext();
	}

	// geterrorcode(): Get the actual error code from the error object
	[PBFunction("geterrorcode", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong geterrorcode()
	{
	   return getinternalapplication().geterror().geterrorcode();
	}

	// getmode(): Get the value of the mode attribute of the error class
	[PBFunction("getmode", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong getmode()
	{
	   // Mode is held on the shared error object, so a value set through one wrapper is seen
	   // through every other one.
	   return getinternalapplication().geterror().getmode();
	}

	// setlogoptions(): Set the logging options on the error object
	[PBFunction("setlogoptions", new string[] {"string","boolean"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBInt setlogoptions(PBString loglocation, PBBoolean multifiles)
	{
	   // Return code comes from the shared error object; once locksettings has been called, this
	   // change may be refused there.
	   return getinternalapplication().geterror().setlogoptions(loglocation, multifiles);
	}

	// setmode(): Set the mode attribute of the error object
	[PBFunction("setmode", new string[] {"long"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBInt setmode(PBLong mode)
	{
	   // Changes the mode for the whole application, not just this wrapper.
	   return getinternalapplication().geterror().setmode(mode);
	}

	// locksettings(): Lock the logging settings so they can't be changed.
	[PBFunction("locksettings", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBInt locksettings()
	{
	   // Locking applies to the shared error object, so it affects every caller; no unlock is
	   // exposed here.
	   return getinternalapplication().geterror().locksettings();
	}

	// getloglocation(): Get the log location
	[PBFunction("getloglocation", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBString getloglocation()
	{
	   return getinternalapplication().geterror().getloglocation();
	}

	// getlogmultifiles(): should multifiles be used?
	[PBFunction("getlogmultifiles", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBBoolean getlogmultifiles()
	{
	   // Reports the flag stored by setlogoptions on the shared error object.
	   return getinternalapplication().geterror().getlogmultifiles();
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
	
	
	public c__n_comerror()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comerror(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comerror a = new c__n_comerror(); 
			// An array payload builds a new wrapper; a result of zero or less makes the cast
			// return null.
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comerror)v.Value;
	}
}
