/*
 * Forwards load to a c__n_intdata_notepad instance that is created on first use. It is cached in
 * the inherited io_baseinternalobject field, so repeated loads share one internal object.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_notepad", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_notepad : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		// Returns the unprefixed name of the c__n_intdata_notepad type built in
		// getbaseinternalobject.
		return new PBString("n_intdata_notepad");
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_notepad getinternaldescendentobject()
	{
		return (c__n_intdata_notepad) getbaseinternalobject();
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A null or destroyed reference fails IsValid, so a new notepad object is created and
		// passed to setbaseinternalobject. A valid one is reused.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_notepad) CreateInstance(typeof(c__n_intdata_notepad), new object[0]);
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
	 

	public c__n_comdata_notepad()
	{
		_init();
	}


	/// <summary>
	/// An unbounded any array becomes a new instance via FromUnboundedAnyArray, with null returned
	/// for a result of zero or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comdata_notepad(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_notepad();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_notepad)v.Value;
	}

}
