/*
 * Forwards load to a c__n_intdata_lead_xtra instance reached through getinternalobj, which
 * downcasts whatever getbaseinternalobject returns. That instance is created on first use and
 * cached in the inherited io_baseinternalobject field.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_lead_xtra", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_lead_xtra : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternalobj().load(id);
	}


	[PBFunction("getinternalobj", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_lead_xtra getinternalobj()
	{
		// The cast works because getbaseinternalobject creates this exact type. A different object
		// in the field would make it throw.
		return (c__n_intdata_lead_xtra) getbaseinternalobject();
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_lead_xtra");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// Null or destroyed references fail IsValid, so the object is rebuilt and registered
		// through setbaseinternalobject before it is returned.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_lead_xtra) CreateInstance(typeof(c__n_intdata_lead_xtra), new object[0]);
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
	 

	public c__n_comdata_lead_xtra()
	{
		_init();
	}


	/// <summary>
	/// Unbounded any arrays are unpacked into a new instance, and null is returned when
	/// FromUnboundedAnyArray gives zero or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_comdata_lead_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_lead_xtra();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_lead_xtra)v.Value;
	}

}
