/*
 * Forwards load(companyid) to a c__n_intdata_company helper reached through
 * getinternaldescentdentobject. getbaseinternalobject creates that helper when the
 * io_baseinternalobject field holds no valid object and registers it with setbaseinternalobject.
 * The explicit PBAny conversion restores instances from untyped values.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_company", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_company : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong companyid ) 
	{
		// The first load also creates the helper, because getinternaldescentdentobject goes
		// through getbaseinternalobject.
		return getinternaldescentdentobject().load( companyid );
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		// Names the same type that getbaseinternalobject instantiates; change both together.
		return new PBString( "n_intdata_company" );
	}

	[PBFunction("getinternaldescentdentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_company getinternaldescentdentobject () 
	{
		return (c__n_intdata_company)getbaseinternalobject();
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// IsValid is false for null and for destroyed objects, so either case creates a new
		// c__n_intdata_company.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_company)CreateInstance( typeof(c__n_intdata_company), new object[]{} );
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
	public c__n_comdata_company() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_company(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_company obj = new c__n_comdata_company();
			// A result above zero from FromUnboundedAnyArray returns the new object; anything else
			// returns null.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			return (c__n_comdata_company)v.Value;
		}	
	}
}

