/*
 * Forwards load(id) to a c__n_intdata_campaign_xtra helper. The helper is created on first demand
 * and kept in io_baseinternalobject for reuse by later calls. An explicit conversion maps an
 * untyped PBAny back to this class.
 */
using Sybase.PowerBuilder;   
[PBGroup("n_comdata_campaign_xtra", PBGroupType.DATAWINDOW, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_campaign_xtra : c__n_comdataobj_detail
{
	[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public virtual PBLong load ( PBLong id ) 
	{
		// Passes the helper's return value back as is, so the meaning of the returned PBLong comes
		// from c__n_intdata_campaign_xtra.load.
		return getinternaldescendentobject().load( id );
	}

	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.PRIVATE, PBFunctionType.FUNCTION)]
	public virtual c__n_intdata_campaign_xtra getinternaldescendentobject () 
	{
		// The downcast works as long as io_baseinternalobject holds a c__n_intdata_campaign_xtra,
		// which is the type getbaseinternalobject creates.
		return (c__n_intdata_campaign_xtra)getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override PBString getnewinternalobjectname () 
	{
		return new PBString( "n_intdata_campaign_xtra" );
	}

	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.PUBLIC, PBFunctionType.FUNCTION)]
	public override c__n_internalobject getbaseinternalobject () 
	{
		if ((!PBSystemFunctions.IsValid(io_baseinternalobject)))
		{
			// Creation happens only while the field is invalid, so repeated calls reuse one helper
			// instead of building a new one each time.
			io_baseinternalobject = (c__n_intdata_campaign_xtra)CreateInstance( typeof(c__n_intdata_campaign_xtra), new object[]{} );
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
	public c__n_comdata_campaign_xtra() :  base()
	{
		_init();
	}

	public static explicit operator c__n_comdata_campaign_xtra(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_comdata_campaign_xtra obj = new c__n_comdata_campaign_xtra();
			// A result of zero or less from FromUnboundedAnyArray makes the conversion yield null.
			if (obj.FromUnboundedAnyArray(arr) > 0) 
				return obj;
			else 
				return null;
		}
		else
		{
			return (c__n_comdata_campaign_xtra)v.Value;
		}	
	}
}

