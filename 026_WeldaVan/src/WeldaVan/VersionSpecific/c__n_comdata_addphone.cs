/*
 * Forwards load(addphoneid) to a c__n_intdata_addphone helper. getbaseinternalobject creates that
 * helper on first use and keeps it in the io_baseinternalobject field, so callers need not build
 * it themselves. An explicit conversion rebuilds this class from an untyped PBAny.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_addphone", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_addphone : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong addphoneid ) 
	{
		return getinternaldescendentobject().load( addphoneid );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_addphone getinternaldescendentobject () 
	{
		return (c__n_intdata_addphone)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		// Must name the same type that getbaseinternalobject instantiates below, or the two will
		// disagree about which helper this object uses.
		return new PBString( "n_intdata_addphone" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// IsValid is false for null and for destroyed objects, so a helper destroyed elsewhere is
		// replaced by a fresh one on the next call.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_addphone)CreateInstance( typeof(c__n_intdata_addphone), new object[]{} );
			setbaseinternalobject( io_baseinternalobject );
		}
		return io_baseinternalobject;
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

	/**
	* Default Constructor.
	*/
	public c__n_comdata_addphone() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_addphone(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_addphone obj = new c__n_comdata_addphone();
			// If FromUnboundedAnyArray returns zero or less, the conversion returns null and the
			// new instance is dropped.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// Any other value is cast directly, and a value of another type throws
			// InvalidCastException.
			return (c__n_comdata_addphone)v.Value;
		}	
	}
}

