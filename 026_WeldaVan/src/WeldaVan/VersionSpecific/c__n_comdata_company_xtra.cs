/*
 * Forwards load(id) to a c__n_intdata_company_xtra helper reached through getinternalobj.
 * getbaseinternalobject creates the helper lazily in io_baseinternalobject and registers it
 * through setbaseinternalobject. An explicit conversion maps an untyped PBAny, including an
 * unbounded array, back to this class.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_company_xtra", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_company_xtra : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		// The helper is created on demand before loading, and its PBLong result is returned as is.
		return getinternalobj().load( id );
	}

	[PBFunction("getinternalobj", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_company_xtra getinternalobj () 
	{
		// The downcast relies on the field holding the c__n_intdata_company_xtra that
		// getbaseinternalobject creates.
		return (c__n_intdata_company_xtra)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		return new PBString( "n_intdata_company_xtra" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// Creation runs only while the field is null or destroyed, so one helper is reused across
		// calls.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_company_xtra)CreateInstance( typeof(c__n_intdata_company_xtra), new object[]{} );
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
	public c__n_comdata_company_xtra() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_company_xtra(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_company_xtra obj = new c__n_comdata_company_xtra();
			// A result of zero or less from FromUnboundedAnyArray yields null.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// A wrong type throws InvalidCastException, and a null Value gives null.
			return (c__n_comdata_company_xtra)v.Value;
		}	
	}
}

