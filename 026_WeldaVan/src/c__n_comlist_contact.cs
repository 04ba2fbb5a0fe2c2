/*
 * Typed contact list wrapper backed by an n_intlist_contact instance. The instance is made on
 * first need and whenever the stored one is invalid, then registered with the base data-object
 * list. getinternalcontactlist exposes it cast to its own type, and getnewinternalobjectname
 * returns that type's name.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_contact", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_contact : c__n_comdataobj_list
{
	[PBFunction("getinternalcontactlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_contact getinternalcontactlist()
	{
		// Calling getbaseinternalobject here ensures the list exists before the cast.
		return (c__n_intlist_contact) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		PBString result_0 = new PBString("n_intlist_contact");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// IsValid is false for null or destroyed objects, so both cases create a new list, which
		// setbaseinternalobject registers before it is returned.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_contact) CreateInstance(typeof(c__n_intlist_contact));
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

	public c__n_comlist_contact()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array is turned into a filled new wrapper, or null when that reports zero
	/// or less; other values are simply cast.
	/// </summary>
	public static explicit operator c__n_comlist_contact(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_contact obj = new c__n_comlist_contact();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_contact)v.Value;
	}
}
