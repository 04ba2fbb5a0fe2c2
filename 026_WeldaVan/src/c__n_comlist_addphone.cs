/*
 * Typed list wrapper whose base data-object list is backed by an n_intlist_addphone instance. The
 * instance is created on first use and registered with the base class, so inherited list behaviour
 * works on it. getinternaldescendentlist returns that same instance narrowed to its own type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_addphone", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_addphone : c__n_comdataobj_list
{
	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_addphone getinternaldescendentlist()
	{
		// Goes through getbaseinternalobject, so a fresh wrapper gets its internal list created
		// before the cast.
		return (c__n_intlist_addphone) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		PBString result_0 = new PBString("n_intlist_addphone");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// IsValid is false for a null or destroyed object, so either case rebuilds the list, and
		// setbaseinternalobject is called before returning so the base class holds this same
		// instance.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_addphone) CreateInstance(typeof(c__n_intlist_addphone));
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

	public c__n_comlist_addphone()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array yields a new wrapper filled from it, or null when filling reports
	/// zero or less; other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comlist_addphone(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_addphone obj = new c__n_comlist_addphone();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_addphone)v.Value;
	}
}
