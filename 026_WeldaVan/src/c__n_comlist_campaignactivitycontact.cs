/*
 * Typed list wrapper for campaign activity contacts, backed by an
 * n_intlist_campaignactivitycontact instance. The instance is created on demand, stored in
 * io_baseinternalobject and registered with the base data-object list. getinternaldescendentlist
 * and getbaseinternalobject both return this single instance, the first already narrowed to its
 * type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_campaignactivitycontact", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_campaignactivitycontact : c__n_comdataobj_list
{
	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_campaignactivitycontact getinternaldescendentlist()
	{
		return (c__n_intlist_campaignactivitycontact) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		// Reports the internal type name, the same type that getbaseinternalobject instantiates.
		PBString result_0 = new PBString("n_intlist_campaignactivitycontact");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// Only a null or destroyed object triggers creation; a valid one is returned as is, so
		// repeated calls share one list.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_campaignactivitycontact) CreateInstance(typeof(c__n_intlist_campaignactivitycontact));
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

	public c__n_comlist_campaignactivitycontact()
	{
		_init();
	}

	/// <summary>
	/// Builds and fills a new wrapper from an unbounded any array, returning null when
	/// FromUnboundedAnyArray gives zero or less; other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comlist_campaignactivitycontact(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_campaignactivitycontact obj = new c__n_comlist_campaignactivitycontact();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_campaignactivitycontact)v.Value;
	}
}
