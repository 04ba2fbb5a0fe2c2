/*
 * Forwards load(id) to a c__n_intdata_campaignactivity helper reached through
 * getinternaldescendentobject. getbaseinternalobject builds that helper the first time it is
 * needed, or after it has been destroyed. It keeps the helper in io_baseinternalobject and
 * registers it through setbaseinternalobject. The explicit PBAny conversion restores instances
 * from untyped values.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_campaignactivity", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_campaignactivity : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		// The first call to load triggers creation of the helper through getbaseinternalobject, so
		// no separate setup call is needed before loading.
		return getinternaldescendentobject().load( id );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_campaignactivity getinternaldescendentobject () 
	{
		return (c__n_intdata_campaignactivity)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		// Must stay in step with the type created in getbaseinternalobject.
		return new PBString( "n_intdata_campaignactivity" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// IsValid returns false for null and destroyed objects alike, so either state leads to a
		// new helper.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_campaignactivity)CreateInstance( typeof(c__n_intdata_campaignactivity), new object[]{} );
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
	public c__n_comdata_campaignactivity() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_campaignactivity(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_campaignactivity obj = new c__n_comdata_campaignactivity();
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// Non-array values are cast directly; a wrong type throws InvalidCastException.
			return (c__n_comdata_campaignactivity)v.Value;
		}	
	}
}

