/*
 * Typed list wrapper for contact authorisations, backed by an n_intlist_contactauthorisation
 * instance. The instance is created lazily, stored in io_baseinternalobject and registered with
 * the base data-object list, so inherited list operations act on it. getinternaldescendentlist
 * returns it cast to its own type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_contactauthorisation", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_contactauthorisation : c__n_comdataobj_list
{
	[PBVariable((VariableTypeKind) 2, @"io_list", null, @"n_comlist_contactauthorisation", null, null, PBModifier.Public, "")]
	public c__n_internaldataobj_list io_list;

	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_contactauthorisation getinternaldescendentlist()
	{
		// Routes through getbaseinternalobject, so the cast applies to a list that has just been
		// made valid.
		return (c__n_intlist_contactauthorisation) getbaseinternalobject();
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// A missing or destroyed list is rebuilt and registered with setbaseinternalobject before
		// returning; a valid one is reused unchanged.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_contactauthorisation) CreateInstance(typeof(c__n_intlist_contactauthorisation));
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

	public c__n_comlist_contactauthorisation()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array becomes a freshly filled wrapper, or null if FromUnboundedAnyArray
	/// returns zero or less; other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comlist_contactauthorisation(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_contactauthorisation obj = new c__n_comlist_contactauthorisation();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_contactauthorisation)v.Value;
	}
}
