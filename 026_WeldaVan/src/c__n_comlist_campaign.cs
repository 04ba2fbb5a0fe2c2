/*
 * Typed list wrapper for campaigns, backed by an n_intlist_campaign instance that is created
 * lazily and registered with the base data-object list. Later calls reuse it while it stays valid.
 * getinternaldescendentlist hands out that instance already cast, and getnewinternalobjectname
 * reports its type name.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_campaign", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_campaign : c__n_comdataobj_list
{
	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_campaign getinternaldescendentlist()
	{
		return (c__n_intlist_campaign) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		// Names the same type that getbaseinternalobject creates.
		PBString result_0 = new PBString("n_intlist_campaign");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// A null or destroyed list is replaced with a new one, which is registered through
		// setbaseinternalobject before it is returned.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_campaign) CreateInstance(typeof(c__n_intlist_campaign));
			setbaseinternalobject(io_baseinternalobject);
		};
		result_0 = io_baseinternalobject;
		return result_0;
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

	public c__n_comlist_campaign()
	{
		_init();
	}

	/// <summary>
	/// Arrays are converted into a filled new wrapper, or null if FromUnboundedAnyArray returns
	/// zero or less; otherwise a plain cast.
	/// </summary>
	public static explicit operator c__n_comlist_campaign(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_campaign obj = new c__n_comlist_campaign();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_campaign)v.Value;
	}
}
