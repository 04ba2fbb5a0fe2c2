/*
 * Typed list wrapper whose internal object is an n_intlist_campaignactivity. It is built on the
 * first call to getbaseinternalobject, or whenever the stored one is no longer valid, and passed
 * to setbaseinternalobject so the base data-object list shares it. getinternaldescendentlist
 * returns it cast to that type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_campaignactivity", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_campaignactivity : c__n_comdataobj_list
{
	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_campaignactivity getinternaldescendentlist()
	{
		// The cast holds for the instance created below, since that is exactly this type.
		return (c__n_intlist_campaignactivity) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		PBString result_0 = new PBString("n_intlist_campaignactivity");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// IsValid is false for null as well as destroyed objects, so both lead to a fresh
		// instance; registering it before returning keeps the field and the base class in step.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_campaignactivity) CreateInstance(typeof(c__n_intlist_campaignactivity));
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

	public c__n_comlist_campaignactivity()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array gives a newly filled wrapper or null on a result of zero or less;
	/// anything else is cast.
	/// </summary>
	public static explicit operator c__n_comlist_campaignactivity(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_campaignactivity obj = new c__n_comlist_campaignactivity();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_campaignactivity)v.Value;
	}
}
