/*
 * Typed list wrapper for contact spend limits, backed by an n_intlist_contactspendlimit instance.
 * The instance is created on demand and registered with the base data-object list, which then
 * shares it. getinternaldescendentlist returns that single instance narrowed to its type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_contactspendlimit", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_contactspendlimit : c__n_comdataobj_list
{
	[PBVariable((VariableTypeKind) 2, @"io_list", null, @"n_comlist_contactspendlimit", null, null, PBModifier.Public, "")]
	public c__n_internaldataobj_list io_list;

	[PBFunction("getinternaldescendentlist", new string [] {}, PBModifier.Protected, (PBFunctionType) 4)]
	public virtual c__n_intlist_contactspendlimit getinternaldescendentlist()
	{
		// The cast matches the type that getbaseinternalobject creates when the stored object is
		// invalid.
		return (c__n_intlist_contactspendlimit) getbaseinternalobject();
	}

	[PBFunction("getbaseinternalobject", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public override c__n_internalobject getbaseinternalobject()
	{
		c__n_internalobject result_0;
		
		// A null or destroyed object causes a new list to be made and registered via
		// setbaseinternalobject; otherwise the existing one is returned.
		if (! (bool) PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_contactspendlimit) CreateInstance(typeof(c__n_intlist_contactspendlimit));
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

	public c__n_comlist_contactspendlimit()
	{
		_init();
	}

	/// <summary>
	/// Unbounded any arrays produce a filled new wrapper, or null on a result of zero or less;
	/// anything else is cast straight to this type.
	/// </summary>
	public static explicit operator c__n_comlist_contactspendlimit(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comlist_contactspendlimit obj = new c__n_comlist_contactspendlimit();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		return (c__n_comlist_contactspendlimit)v.Value;
	}
}
