/*
 * Wraps the application's event message object. Each method fetches that object again through
 * getinternalapplication().geteventmessage() and forwards the call by name with __invoke_method,
 * so the class keeps no data of its own. Reads and writes therefore reach whatever object that
 * call returns at the moment. The count passed with each call matches the number of items in its
 * argument array, and typed results are cast from the returned value.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comeventmessage", (PBGroupType) 2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comeventmessage : c__n_comobj
{
	/// <summary>
	/// Forwards one argument, the event id boxed as PBAny; whatever the call returns is dropped.
	/// </summary>
	[PBFunction("seteventid", new string [] {"string"}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual void seteventid(PBString eventid)
	{
		((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("seteventid"), new PBUInt((ushort) 1), new PBUnboundedAnyArray(new PBAny [] {(PBAny) eventid}), PBBoolean.True);
	}

	[PBFunction("getdatacount", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBInt getdatacount()
	{
		// With no arguments the count is 0 and the array is empty, and the result is cast straight
		// to PBInt.
		return (PBInt) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("getdatacount"), new PBUInt((ushort) 0), new PBUnboundedAnyArray(new PBAny [0]), PBBoolean.True);
	}

	[PBFunction("getdataname", new string [] {"integer"}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBString getdataname(PBInt dataitemid)
	{
		// The item number is passed through unchanged, so which numbers are valid is decided by
		// the target object, not here.
		return (PBString) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("getdataname"), new PBUInt((ushort) 1), new PBUnboundedAnyArray(new PBAny [] {(PBAny) dataitemid}), PBBoolean.True);
	}

	[PBFunction("getdatavaluestring", new string [] {"string"}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBString getdatavaluestring(PBString name)
	{
		return (PBString) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("getdatavaluestring"), new PBUInt((ushort) 1), new PBUnboundedAnyArray(new PBAny [] {(PBAny) name}), PBBoolean.True);
	}

	[PBFunction("setdatastring", new string [] {"string", "string"}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBInt setdatastring(PBString name, PBString value)
	{
		// Name then value are sent in that order as the two arguments, matching the count of 2.
		return (PBInt) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("setdatastring"), new PBUInt((ushort) 2), new PBUnboundedAnyArray(new PBAny [] {(PBAny) name, (PBAny) value}), PBBoolean.True);
	}

	[PBFunction("cleardata", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBInt cleardata()
	{
		return (PBInt) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("cleardata"), new PBUInt((ushort) 0), new PBUnboundedAnyArray(new PBAny [0]), PBBoolean.True);
	}

	[PBFunction("geteventid", new string [] {}, PBModifier.Public, (PBFunctionType) 4)]
	public virtual PBString geteventid()
	{
		return (PBString) ((PBExtObject) getinternalapplication().geteventmessage()).__invoke_method(new PBString("geteventid"), new PBUInt((ushort) 0), new PBUnboundedAnyArray(new PBAny [0]), PBBoolean.True);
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

	public c__n_comeventmessage()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array becomes a new instance filled by FromUnboundedAnyArray, returned only
	/// when that call reports more than zero and null otherwise.
	/// </summary>
	public static explicit operator c__n_comeventmessage(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unb_arr = (PBUnboundedAnyArray)v.Value;
			c__n_comeventmessage obj = new c__n_comeventmessage();
			if (obj.FromUnboundedAnyArray(unb_arr) > 0)
				return obj;
			else
				return null;
		}
		// Any other held value is cast directly to this type.
		return (c__n_comeventmessage)v.Value;
	}
}
