/*
 * Forwards load(id) to a c__n_intdata_address helper. getbaseinternalobject creates that helper on
 * demand and stores it in io_baseinternalobject. The explicit PBAny conversion turns untyped
 * values, including unbounded arrays, back into this class.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_address", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_address : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		// Whatever c__n_intdata_address.load returns is handed back unchanged, and the helper is
		// created first if none is valid yet.
		return getinternaldescendentobject().load( id );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_address getinternaldescendentobject () 
	{
		// The cast relies on the field holding a c__n_intdata_address, which getbaseinternalobject
		// ensures whenever it has to create the helper.
		return (c__n_intdata_address)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		return new PBString( "n_intdata_address" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_address)CreateInstance( typeof(c__n_intdata_address), new object[]{} );
			// The new helper is kept in the field and also passed to setbaseinternalobject. Later
			// calls therefore find it valid and skip creation.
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
	public c__n_comdata_address() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_address(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_address obj = new c__n_comdata_address();
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// A null Value casts to null; a Value of an unrelated type throws
			// InvalidCastException.
			return (c__n_comdata_address)v.Value;
		}	
	}
}

