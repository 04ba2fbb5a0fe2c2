/*
 * Forwards load(id) to a lazily created c__n_intdata_campaign helper held in
 * io_baseinternalobject. load goes through getinternaldescendentobject, which goes through
 * getbaseinternalobject, so the first load also creates the helper. The explicit PBAny conversion
 * rebuilds instances from untyped values.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_campaign", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_campaign : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		return getinternaldescendentobject().load( id );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_campaign getinternaldescendentobject () 
	{
		return (c__n_intdata_campaign)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		// Returns the name of the type that getbaseinternalobject creates; change both together.
		return new PBString( "n_intdata_campaign" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// An invalid field covers both never-created and destroyed helpers, and either case leads
		// to a new c__n_intdata_campaign.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_campaign)CreateInstance( typeof(c__n_intdata_campaign), new object[]{} );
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
	public c__n_comdata_campaign() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_campaign(PBAny v) 
	{
		// An unbounded array is unpacked into a fresh instance, which is returned only when
		// FromUnboundedAnyArray reports a result above zero; otherwise the result is null.
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_campaign obj = new c__n_comdata_campaign();
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			return (c__n_comdata_campaign)v.Value;
		}	
	}
}

