/*
 * Forwards load(id) to a c__n_intdata_campaignactivity_xtra helper. getbaseinternalobject creates
 * that helper lazily and stores it in io_baseinternalobject. Calls flow from load through
 * getinternaldescendentobject to getbaseinternalobject. The explicit PBAny conversion turns
 * untyped values, including unbounded arrays, back into this class.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_campaignactivity_xtra", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_campaignactivity_xtra : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		return getinternaldescendentobject().load( id );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_campaignactivity_xtra getinternaldescendentobject () 
	{
		// The cast holds while the field contains the c__n_intdata_campaignactivity_xtra created
		// below; any other type stored there would throw InvalidCastException.
		return (c__n_intdata_campaignactivity_xtra)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		return new PBString( "n_intdata_campaignactivity_xtra" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			// The field is assigned before setbaseinternalobject is called, so the method returns
			// the same object it registers.
			io_baseinternalobject = (c__n_intdata_campaignactivity_xtra)CreateInstance( typeof(c__n_intdata_campaignactivity_xtra), new object[]{} );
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
	public c__n_comdata_campaignactivity_xtra() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_campaignactivity_xtra(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_campaignactivity_xtra obj = new c__n_comdata_campaignactivity_xtra();
			// The new instance is returned only when FromUnboundedAnyArray yields a value above
			// zero; otherwise the caller receives null.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// A null Value passes through as null.
			return (c__n_comdata_campaignactivity_xtra)v.Value;
		}	
	}
}

