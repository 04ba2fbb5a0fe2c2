using Sybase.PowerBuilder;

// Component c__n_comdata_stockbywarehouse
[PBGroup("n_comdata_stockbywarehouse", PBGroupType.HasInstVars, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdo 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
partial class c__n_comdata_stockbywarehouse : c__n_comdataobj_detail
{
	// Instance variables ------------------------------------------------------




	// Functions ---------------------------------------------------------------

	// getitemquantity(): Get a formatted quantity from the internal object; only row 1 is supported
	[PBFunction("getitemquantity", new string[] {"long","string","integer","integer"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBString getitemquantity(PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
	{
		// The wrapper exposes a single stock record, so any row other than 1 is refused before
		// reaching the internal object.
		if (row != 1)
		{
		// An out-of-range row gives an empty string, not an error, so callers cannot tell it from
		// an empty quantity. For example, row 2 returns "".
		return new PBString("");
		}
		return getinternalstockbywarehouse().getitemquantity(row, column, formatstyle, roundingstyle);
	}

	// setitemquantity(): Set a quantity from a formatted value; only row 1 is supported
	[PBFunction("setitemquantity", new string[] {"long","string","string","integer","integer"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong setitemquantity(PBLong row, PBString column, PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
	{
		if (row != 1)
		{
		// An out-of-range row returns 0 and writes nothing; the internal object is never called.
		return 0;
		}
		// The formatted text is parsed using the given format and rounding styles; only row 1 ever
		// gets this far.
		return getinternalstockbywarehouse().setitemquantity(row, column, formattedquantity, formatstyle, roundingstyle);
	}

	// load(): Load the stock of a product in a warehouse for an operating company.
	[PBFunction("load", new string[] {"string","string","string"}, PBModifier.Public, PBFunctionType.Creator)]
	public virtual PBLong load(PBString operatingcompany, PBString product, PBString warehouse)
	{
	// One record per operating company, product and warehouse combination; the argument order must
	// match the internal load.
	return getinternalstockbywarehouse().load(operatingcompany, product, warehouse);
	}

	// getinternalstockbywarehouse(): return the value of inherited io_baseinternalobject field with the correct cast
	[PBFunction("getinternalstockbywarehouse", new string[] {}, PBModifier.Protected, PBFunctionType.Creator)]
	public virtual c__n_intdata_stockbywarehouse getinternalstockbywarehouse()
	{
	// Holds only while getbaseinternalobject creates c__n_intdata_stockbywarehouse.
	return (c__n_intdata_stockbywarehouse) getbaseinternalobject();
	}

	// getnewinternalobjectname(): Get internal object classname to create
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public PBString getnewinternalobjectname()
	{
	// Must match the class created in getbaseinternalobject.
	return new PBString("n_intdata_stockbywarehouse");
	}

	// getbaseinternalobject(): Get the io_baseinternalobject and create an instance of this if it doesn't already exist
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Creator)]
	override public c__n_internalobject getbaseinternalobject() { if (!PBSystemFunctions.IsValid(io_baseinternalobject)) { io_baseinternalobject = (c__n_intdata_stockbywarehouse) this.CreateInstance(typeof(c__n_intdata_stockbywarehouse)); setbaseinternalobject(io_baseinternalobject); }  return io_baseinternalobject;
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
	
	
	public c__n_comdata_stockbywarehouse()
	{
		this._init();
	}

	// Operator to support Cast
	public static explicit operator c__n_comdata_stockbywarehouse(PBAny v)
	{
		// An array payload builds a new wrapper, and a result of zero or less returns null.
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray c = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_stockbywarehouse a = new c__n_comdata_stockbywarehouse(); 
			if (a.FromUnboundedAnyArray(c) > 0)
			    return a; 
			else
			    return null;
		}
		else 
			return (c__n_comdata_stockbywarehouse)v.Value;
	}
}
