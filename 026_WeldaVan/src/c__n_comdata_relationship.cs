using Sybase.PowerBuilder;

// Component c__n_comdata_relationship
[PBGroup("n_comdata_relationship", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_relationship : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// load(): load a relationship
	[PBFunction("load", new string[] {"string","string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBString relationshiptype, PBString fromid, PBString toid)
	{
	// A relationship is identified by all three strings together: type, from id and to id, in that
	// order, so swapping from and to loads a different record.
	return getinternaldescendentobject().load(relationshiptype, fromid, toid);
	}

	// getinternaldescendentobject(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_relationship getinternaldescendentobject()
	{
	// Relies on getbaseinternalobject always creating c__n_intdata_relationship; any mismatch
	// makes this cast throw.
	return (c__n_intdata_relationship) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create - Must be overidden by descendent
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Must match the class created in getbaseinternalobject.
	return new PBString("n_intdata_relationship");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_relationship) this.CreateInstance(typeof(c__n_intdata_relationship)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_relationship()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_relationship(PBAny v)
	{
		// An array payload builds a new wrapper, and a failed conversion, zero or less, returns
		// null instead of a partial object.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_relationship a = new c__n_comdata_relationship(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_relationship)v.Value;
	}
}
