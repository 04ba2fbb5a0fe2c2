/*
 * Wraps a c__n_intlist_sledger behind the shared list base class. getbaseinternalobject creates
 * the inner object on first use and registers it with the base. getinternaldescendentobject
 * returns that object cast back to its concrete type.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_sledger", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comlist_sledger : c__n_comdataobj_list
{
	
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_intlist_sledger getinternaldescendentobject()
	{
		// The cast holds because getbaseinternalobject only ever stores a c__n_intlist_sledger
		// here.
		return (c__n_intlist_sledger) getbaseinternalobject();
	}
	
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intlist_sledger");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// IsValid is false before first use and also after the held object is destroyed, so a
		// destroyed inner object gets replaced.
		if ((bool) ! PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_sledger) (CreateInstance(typeof(c__n_intlist_sledger), new object[0]));
			// Registering the new object lets the base class's list operations act on this same
			// instance.
			setbaseinternalobject(io_baseinternalobject);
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
	
	public c__n_comlist_sledger()
	{
		_init();
	}
	
	public static explicit operator c__n_comlist_sledger(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comlist_sledger result = new c__n_comlist_sledger();
			// A result of zero or less means the array could not be loaded, so the conversion
			// yields null instead of a partly filled list.
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comlist_sledger) (v.Value);
	}
}
