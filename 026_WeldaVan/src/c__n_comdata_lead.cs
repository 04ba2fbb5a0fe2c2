/*
 * Exposes lead operations by forwarding each to a c__n_intdata_lead instance: loading, adding
 * notes in three overload forms, reading the notepad and setting a status. getbaseinternalobject
 * creates that instance on first use and caches it in the inherited io_baseinternalobject field.
 * All calls therefore share one internal object and its state until the reference becomes invalid.
 */
using Sybase.PowerBuilder;
using System;
using System.CodeDom;

#pragma warning disable

[PBGroup("n_comdata_lead", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
class c__n_comdata_lead : c__n_comdataobj_detail
{

	[PBFunction("load", new string[] {
	"long"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong load(PBLong id)
	{
		return getinternaldescendentobject().load(id);
	}


	[PBFunction("addnote", new string[] {
	"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt addnote(PBString note)
	{
		// This overload passes only the note text. The other two add a spoke code, or a spoke code
		// plus recall user, date and time.
		return getinternaldescendentobject().addnote(note);
	}


	[PBFunction("getnotepad", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBString getnotepad()
	{
		return getinternaldescendentobject().getnotepad();
	}


	[PBFunction("setleadstatus", new string[] {
	"long",
	"string",
	"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBLong setleadstatus(PBLong row, PBString statuscode, PBString statusdetailcode)
	{
		// The result is cast explicitly to PBLong to match this method's declared long return
		// type.
		return (PBLong) getinternaldescendentobject().setleadstatus(row, statuscode, statusdetailcode);
	}


	[PBFunction("getinternaldescendentobject", new string[] {
	}, PBModifier.Private, PBFunctionType.User)]
	public virtual c__n_intdata_lead getinternaldescendentobject()
	{
		return (c__n_intdata_lead) getbaseinternalobject();
	}


	[PBFunction("addnote", new string[] {
	"string",
	"string",
	"string",
	"date",
	"time"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt addnote(PBString note, PBString spokecode, PBString recalluser, PBDate recalldate, PBTime recalltime)
	{
		// All five values go straight through. The recall date and time are passed as PBDate and
		// PBTime with no checks here.
		return getinternaldescendentobject().addnote(note, spokecode, recalluser, recalldate, recalltime);
	}


	[PBFunction("addnote", new string[] {
	"string",
	"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt addnote(PBString note, PBString spokecode)
	{
		return getinternaldescendentobject().addnote(note, spokecode);
	}


	[PBFunction("getnewinternalobjectname", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intdata_lead");
	}


	[PBFunction("getbaseinternalobject", new string[] {
	}, PBModifier.Public, PBFunctionType.User)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A null or destroyed reference fails IsValid, so a fresh c__n_intdata_lead is built and
		// handed to setbaseinternalobject. Otherwise the cached one is reused.
		if (!PBSystemFunctions.IsValid(io_baseinternalobject))
		{
			io_baseinternalobject = (c__n_intdata_lead) CreateInstance(typeof(c__n_intdata_lead), new object[0]);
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
	 

	public c__n_comdata_lead()
	{
		_init();
	}


	/// <summary>
	/// An unbounded any array becomes a new instance filled by FromUnboundedAnyArray, or null if
	/// that returns zero or less. Any other value is cast directly and throws if it is another
	/// type.
	/// </summary>
	public static explicit operator c__n_comdata_lead(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			var minp = (PBUnboundedAnyArray)v.Value;

			var x = new c__n_comdata_lead();
			if (x.FromUnboundedAnyArray(minp) > 0)
				return x;
			else
				return null;

		}
		else
			return (c__n_comdata_lead)v.Value;
	}

}
