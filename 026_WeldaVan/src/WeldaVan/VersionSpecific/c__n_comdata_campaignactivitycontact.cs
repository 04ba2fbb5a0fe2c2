/*
 * Forwards a two-key load, by campaignactivityid and contactid, to a
 * c__n_intdata_campaignactivitycontact helper. getbaseinternalobject creates the helper on first
 * use and keeps it in io_baseinternalobject. Every load therefore goes through that lazy creation
 * step. An explicit conversion rebuilds instances from an untyped PBAny.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_campaignactivitycontact", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_campaignactivitycontact : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long", "long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong campaignactivityid, PBLong contactid ) 
	{
		// Both keys are passed on in the same order they arrive, and the helper's PBLong result is
		// returned unchanged.
		return getinternaldescendentobject().load( campaignactivityid, contactid );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_campaignactivitycontact getinternaldescendentobject () 
	{
		// Relies on io_baseinternalobject holding a c__n_intdata_campaignactivitycontact, which
		// getbaseinternalobject guarantees whenever it creates the helper.
		return (c__n_intdata_campaignactivitycontact)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		return new PBString( "n_intdata_campaignactivitycontact" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		// A null or destroyed helper fails IsValid and is replaced, while a valid one is reused
		// across calls.
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			io_baseinternalobject = (c__n_intdata_campaignactivitycontact)CreateInstance( typeof(c__n_intdata_campaignactivitycontact), new object[]{} );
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
	public c__n_comdata_campaignactivitycontact() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_campaignactivitycontact(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_campaignactivitycontact obj = new c__n_comdata_campaignactivitycontact();
			// When FromUnboundedAnyArray returns zero or less, the conversion returns null.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			// Other values are cast directly, and an unrelated type throws InvalidCastException.
			return (c__n_comdata_campaignactivitycontact)v.Value;
		}	
	}
}

