/*
 * Typed company list wrapper backed by an n_intlist_company instance, created lazily and
 * registered with the base data-object list. getinternalcompanylist returns the same object cast
 * to the company list type, and getnewinternalobjectname names that type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_company", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_company : c__n_comdataobj_list
{
	[PBFunction("getinternalcompanylist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_company getinternalcompanylist()
	{
		// Creates the internal list first if needed, through getbaseinternalobject, then narrows
		// it.
		return (c__n_intlist_company) getbaseinternalobject();
	}

	[PBFunction("getnewinternalobjectname", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override PBString getnewinternalobjectname()
	{
		PBString result_0 = new PBString("n_intlist_company");
		return result_0;
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// A null or destroyed internal list is replaced, and the replacement is handed to
		// setbaseinternalobject before being returned, so the base class and this field hold the
		// same object.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_company) CreateInstance(typeof(c__n_intlist_company));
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

	public c__n_comlist_company()
	{
		_init();
	}

	/// <summary>
	/// Unbounded any arrays give a new filled wrapper, or null when filling returns zero or less;
	/// otherwise a direct cast.
	/// </summary>
	public static explicit operator c__n_comlist_company(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_company obj = new c__n_comlist_company();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_company)v.Value;
	}
}
