/*
 * Forwards load to a c__n_intdata_paymentreceipt instance that getbaseinternalobject creates on
 * first use and caches in the inherited io_baseinternalobject field. The given payment id and the
 * PBLong result pass through unchanged.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_paymentreceipt", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_paymentreceipt : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong paymentid)
	{
		return getinternaldescendentobject().load(paymentid);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_paymentreceipt getinternaldescendentobject()
	{
		// The downcast matches the type created in getbaseinternalobject. Any other object stored
		// in the field would make it throw.
		return (c__n_intdata_paymentreceipt) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_paymentreceipt");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// IsValid fails for a null or destroyed reference, so a fresh instance is built and passed
		// to setbaseinternalobject. Otherwise the cached one is returned.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_paymentreceipt) CreateInstance(typeof(c__n_intdata_paymentreceipt), new object[0]);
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
	 

	public c__n_comdata_paymentreceipt()
	{
		_init();
	}


	/// <summary>
	/// A PBAny holding an unbounded any array yields a new instance filled by
	/// FromUnboundedAnyArray, or null when that returns zero or less. Any other value is cast
	/// directly.
	/// </summary>
	public static explicit operator c__n_comdata_paymentreceipt(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_paymentreceipt();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_paymentreceipt)v.Value;
	}

}
