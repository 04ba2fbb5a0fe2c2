/*
 * Holds one run of an integration schedule, loaded by runid into ids_data through
 * d_detail_integration_schedulerun, and records messages for that run in dba.int_message.
 * logmessage takes the schedule id and run id from row 1, so a run has to be loaded before
 * messages are logged. The insert is repeated until f_validateconnection returns true for
 * io_transactionobject and is then committed.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_integrationschedulerun", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_integrationschedulerun : c__n_internaldataobj_detail
{
	/// <summary>
	/// Wraps runid in a one-element array bounded 1 to 1, converted to unbounded any, as the only
	/// retrieval argument.
	/// </summary>
	[PBFunctionAttribute("load", new string[] { "long" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(global::Sybase.PowerBuilder.PBLong runid)
	{
		return (PBLong)of_saferetrieve_1_1875022546_1390584316(ids_data, (PBUnboundedAnyArray)(object)new PBBoundedLongArray(new global::Sybase.PowerBuilder.PBArray.ArrayBounds(new int[2]
		{
			1,
			1
		}, false), new global::Sybase.PowerBuilder.PBLong[1]
		{
			runid
		}).ToUnbounded(typeof(global::Sybase.PowerBuilder.PBAny)));
	}

	/// <summary>
	/// Inserts one message row and always returns 1. The new messageid comes from
	/// dba.getnextprimary, called inside the INSERT, so no id is read back here. Example: logging
	/// type "E" for run 7 of schedule 3 writes (next id, 3, 7, "E", messagetext).
	/// </summary>
	[PBFunctionAttribute("logmessage", new string[] { "string", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong logmessage(global::Sybase.PowerBuilder.PBString messagetype, global::Sybase.PowerBuilder.PBString messagetext)
	{
		global::Sybase.PowerBuilder.PBLong scheduleid = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBLong runid = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		// Unlike the schedule settings calls, a null scheduleid or runid is not replaced and goes
		// into the insert as it is.
		scheduleid = (global::Sybase.PowerBuilder.PBLong)getitemnumber(new global::Sybase.PowerBuilder.PBInt(1), (global::Sybase.PowerBuilder.PBString)"int_schedulerun_scheduleid");
		runid = (global::Sybase.PowerBuilder.PBLong)getitemnumber(new global::Sybase.PowerBuilder.PBInt(1), (global::Sybase.PowerBuilder.PBString)"int_schedulerun_runid");
		do
		{
			nint rTThis = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
			string[] fragments = new string[5]
			{
				"insert into dba.int_message (messageid,scheduleid,runid,messagetype,messagetext)values    (dba.getnextprimary ('int_message.messageid'),",
				",",
				",",
				",",
				")   "
			};
			DBStatement stmt = new DBStatement(fragments, new IPBValue[4]
			{
				scheduleid,
				runid,
				messagetype,
				messagetext
			});
			PBSQL.Insert(rTThis, stmt, new IPBValue[4]
			{
				scheduleid,
				runid,
				messagetype,
				messagetext
			}, io_transactionobject);
		}
		while (!global::c__f_validateconnection.f_validateconnection(io_transactionobject));
		// The commit runs once, after the attempt that f_validateconnection accepted.
		io_transactionobject.of_commit();
		return new global::Sybase.PowerBuilder.PBInt(1);
	}

	[PBEventAttribute("create")]
	public override void create()
	{
		base.create();
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

	[PBEventTokenAttribute((PBEventTokens)76)]
	[PBEventAttribute("constructor")]
	public override PBLong constructor()
	{
		base.constructor();
		// This follows base.constructor, binding ids_data to the run layout and naming
		// int_schedulerun and runid as the inherited table and key fields.
		ids_data.DataObject = (global::Sybase.PowerBuilder.PBString)"d_detail_integration_schedulerun";
		is_maintablename = (global::Sybase.PowerBuilder.PBString)"int_schedulerun";
		is_primarykeyfield = (global::Sybase.PowerBuilder.PBString)"runid";
		return new global::Sybase.PowerBuilder.PBLong(0);
	}

	/// <summary>
	/// Copies the argument array into a new unbounded array of any before calling
	/// of_saferetrieve_1_1875022546 on the given data store.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1390584316(c__n_ds this__object, PBArray args)
	{
		PBArray arguments = new PBUnboundedAnyArray();
		arguments.AssignFrom(args);
		return this__object.of_saferetrieve_1_1875022546(arguments);
	}

	public c__n_intdata_integrationschedulerun()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array becomes a new filled instance, or null when filling reports 0 or
	/// less; other values are cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_integrationschedulerun(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_integrationschedulerun instance = new c__n_intdata_integrationschedulerun();
			if (instance.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
			{
				return instance;
			}
			return null;
		}
		return (c__n_intdata_integrationschedulerun)v.Value;
	}
}
