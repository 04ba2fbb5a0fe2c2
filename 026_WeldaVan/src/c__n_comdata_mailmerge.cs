/*
 * Forwards load to a c__n_intdata_mailmerge instance. getbaseinternalobject creates it on first
 * use and caches it in the inherited io_baseinternalobject field. The id and the PBLong result
 * pass through unchanged.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_mailmerge", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_mailmerge : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_mailmerge getinternaldescendentobject()
	{
		return (c__n_intdata_mailmerge) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		// Names the internal type that getbaseinternalobject creates, c__n_intdata_mailmerge,
		// without the c__ prefix.
		return new PBString("n_intdata_mailmerge");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A null or destroyed reference fails IsValid, so a new instance is built and passed to
		// setbaseinternalobject. A valid one is reused.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_mailmerge) CreateInstance(typeof(c__n_intdata_mailmerge), new object[0]);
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
	 

	public c__n_comdata_mailmerge()
	{
		_init();
	}


	/// <summary>
	/// A PBAny holding an unbounded any array gives a new instance filled by FromUnboundedAnyArray,
	/// or null when that returns zero or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comdata_mailmerge(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_mailmerge();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_mailmerge)v.Value;
	}

}
