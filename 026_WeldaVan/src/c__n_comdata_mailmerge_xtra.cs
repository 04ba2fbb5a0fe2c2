/*
 * Forwards load to a c__n_intdata_mailmerge_xtra instance. getinternaldescendentobject obtains it
 * by downcasting what getbaseinternalobject returns. That instance is built lazily and kept in the
 * inherited io_baseinternalobject field for later calls.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_mailmerge_xtra", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_mailmerge_xtra : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_mailmerge_xtra getinternaldescendentobject()
	{
		// This cast relies on getbaseinternalobject having created a c__n_intdata_mailmerge_xtra.
		// Any other object stored in the field would throw.
		return (c__n_intdata_mailmerge_xtra) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_mailmerge_xtra");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// IsValid fails on a null or destroyed reference, which triggers creation and a call to
		// setbaseinternalobject. Otherwise the existing object is returned.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_mailmerge_xtra) CreateInstance(typeof(c__n_intdata_mailmerge_xtra), new object[0]);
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
	 

	public c__n_comdata_mailmerge_xtra()
	{
		_init();
	}


	/// <summary>
	/// Unbounded any arrays produce a fresh instance, or null when FromUnboundedAnyArray returns
	/// zero or less. Any other value is cast directly and throws on a mismatched type.
	/// </summary>
	public static explicit operator c__n_comdata_mailmerge_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_mailmerge_xtra();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_mailmerge_xtra)v.Value;
	}

}
