/*
 * Forwards load and setleadstatus to a c__n_intdata_lactnlog instance held in the inherited
 * io_baseinternalobject field. Each call reaches it through getinternaldescendentobject, which
 * relies on getbaseinternalobject to build the instance on first use. Because of that, load can be
 * the first call made on a new object.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_lactnlog", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_lactnlog : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("setleadstatus", new string[] {
	"long",
	"long",
	"string",
	"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt setleadstatus(PBLong row, PBLong leadno, PBString statuscode, PBString statusdetailcode)
	{
		// The four arguments and the PBInt result pass through unchanged. What row and leadno must
		// refer to is decided by the internal object, not here.
		return getinternaldescendentobject().setleadstatus(row, leadno, statuscode, statusdetailcode);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_lactnlog getinternaldescendentobject()
	{
		// The cast succeeds for instances made by getbaseinternalobject. An object of another type
		// in the field would throw InvalidCastException here.
		return (c__n_intdata_lactnlog) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_lactnlog");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A null or destroyed reference fails IsValid, so the object is rebuilt and passed to
		// setbaseinternalobject. A valid one is returned as is.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_lactnlog) CreateInstance(typeof(c__n_intdata_lactnlog), new object[0]);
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
	 

	public c__n_comdata_lactnlog()
	{
		_init();
	}


	/// <summary>
	/// Unbounded any arrays are unpacked into a new instance, returning null when
	/// FromUnboundedAnyArray gives zero or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comdata_lactnlog(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_lactnlog();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_lactnlog)v.Value;
	}

}
