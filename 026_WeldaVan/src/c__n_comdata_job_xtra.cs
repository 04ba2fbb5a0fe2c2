/*
 * Forwards load to a c__n_intdata_job_xtra instance, so callers reach the internal data object
 * only through this class. getbaseinternalobject builds that instance on first use and caches it
 * in the inherited io_baseinternalobject field. Every forwarding call goes through it, so no setup
 * call is needed before load.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_job_xtra", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_job_xtra : c__n_comdataobj_detail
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
		return new PBString("n_intdata_job_xtra");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// IsValid is false for a null or destroyed reference, so a new instance is created on the
		// first call or after the old one is gone. Later calls reuse the cached one.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_job_xtra) CreateInstance(typeof(c__n_intdata_job_xtra), new object[0]);
			setbaseinternalobject(io_baseinternalobject);
		}

		return io_baseinternalobject;
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_job_xtra getinternaldescendentobject()
	{
		return (c__n_intdata_job_xtra) getbaseinternalobject();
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
	 

	public c__n_comdata_job_xtra()
	{
		_init();
	}


	/// <summary>
	/// A PBAny holding an unbounded any array yields a fresh instance filled by
	/// FromUnboundedAnyArray, or null when that returns zero or less. Any other value is cast
	/// directly, which throws if it is of another type.
	/// </summary>
	public static explicit operator c__n_comdata_job_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_job_xtra();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_job_xtra)v.Value;
	}

}
