/*
 * Exposes SQL-syntax handling through the shared list base class by delegating to a
 * c__n_intlist_sqlsyntax. generatefromsyntax reaches the inner object through
 * getinternaldescendentobject, which calls getbaseinternalobject. Callers therefore never need to
 * create the inner object first.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_sqlsyntax", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comlist_sqlsyntax : c__n_comdataobj_list
{
	
	[PBFunction("generatefromsyntax", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt generatefromsyntax(PBString sqlsyntax)
	{
		// The inner call's result is discarded, so the returned 1 says only that the call was
		// made, not how the syntax was handled.
		getinternaldescendentobject().generatefromsyntax(sqlsyntax);
		return new PBInt(1);
	}
	
	[PBFunction("getinternaldescendentobject", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_intlist_sqlsyntax getinternaldescendentobject()
	{
		// The cast holds because getbaseinternalobject only stores a c__n_intlist_sqlsyntax here.
		return (c__n_intlist_sqlsyntax) getbaseinternalobject();
	}
	
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intlist_sqlsyntax");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A null or destroyed inner object is rebuilt here and registered with the base, so both
		// levels keep working on the same instance.
		if ((bool) ! PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_sqlsyntax) (CreateInstance(typeof(c__n_intlist_sqlsyntax), new object[0]));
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
	
	public c__n_comlist_sqlsyntax()
	{
		_init();
	}
	
	public static explicit operator c__n_comlist_sqlsyntax(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comlist_sqlsyntax result = new c__n_comlist_sqlsyntax();
			// Zero or less from FromUnboundedAnyArray gives null rather than a partly loaded
			// object.
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comlist_sqlsyntax) (v.Value);
	}
}
