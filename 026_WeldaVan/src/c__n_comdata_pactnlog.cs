/*
 * Forwards load and setproblemstatus to a c__n_intdata_pactnlog instance.
 * getinternaldescendentobject reaches it by downcasting the lazily created object from
 * getbaseinternalobject, which is cached in the inherited io_baseinternalobject field. Because of
 * that, either public method may be the first one called.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_pactnlog", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_pactnlog : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("setproblemstatus", new string[] {
	"long",
	"long",
	"string",
	"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt setproblemstatus(PBLong row, PBLong probno, PBString statuscode, PBString statusdetailcode)
	{
		// Row, problem number and both status codes pass through unchanged. Any check on them is
		// left to the internal object, and its PBInt result is returned as is.
		return getinternaldescendentobject().setproblemstatus(row, probno, statuscode, statusdetailcode);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_pactnlog getinternaldescendentobject()
	{
		// The cast holds for the object getbaseinternalobject creates. A different type in the
		// field would throw InvalidCastException.
		return (c__n_intdata_pactnlog) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_pactnlog");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			// Runs only when IsValid fails, that is for a null or destroyed reference. The new
			// object is then handed to setbaseinternalobject.
			io_baseinternalobject = (c__n_intdata_pactnlog) CreateInstance(typeof(c__n_intdata_pactnlog), new object[0]);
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
	 

	public c__n_comdata_pactnlog()
	{
		_init();
	}


	/// <summary>
	/// Unbounded any arrays are unpacked into a new instance, or null if FromUnboundedAnyArray
	/// returns zero or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comdata_pactnlog(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_pactnlog();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_pactnlog)v.Value;
	}

}
