/*
 * Holds one integration schedule, loaded by scheduleid into ids_data through the
 * d_detail_integration_schedule data object. It reads and writes named settings, grouped by
 * section, in dba.int_schedulesetting. Both settings calls take the schedule id from row 1, so a
 * schedule should be loaded first; when that id is null they use 0. setsetting goes through the
 * database function dba.int_setschedulesetting on io_transactionobject and commits, while
 * getsetting selects directly on ids_data.itr_object without a commit. Each statement is repeated
 * until f_validateconnection returns true for its transaction.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_integrationschedule", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_integrationschedule : c__n_internaldataobj_detail
{
	/// <summary>
	/// The id is packed into a one-element array bounded 1 to 1 and converted to an unbounded array
	/// of any. That array is handed to the retrieve helper as the argument list, and the retrieve
	/// result is returned as a long.
	/// </summary>
	[PBFunctionAttribute("load", new string[] { "long" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong load(global::Sybase.PowerBuilder.PBLong scheduleid)
	{
		return (PBLong)of_saferetrieve_1_1875022546_1390584316(ids_data, (PBUnboundedAnyArray)(object)new PBBoundedLongArray(new global::Sybase.PowerBuilder.PBArray.ArrayBounds(new int[2]
		{
			1,
			1
		}, false), new global::Sybase.PowerBuilder.PBLong[1]
		{
			scheduleid
		}).ToUnbounded(typeof(global::Sybase.PowerBuilder.PBAny)));
	}

	/// <summary>
	/// Returns whatever dba.int_setschedulesetting gives back for the schedule id, section, setting
	/// name and value, then commits. Example: with a null scheduleid in row 1 the call becomes
	/// int_setschedulesetting(0, sectionname, settingname, value).
	/// </summary>
	[PBFunctionAttribute("setsetting", new string[] { "string", "string", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong setsetting(global::Sybase.PowerBuilder.PBString sectionname, global::Sybase.PowerBuilder.PBString settingname, global::Sybase.PowerBuilder.PBString value)
	{
		global::Sybase.PowerBuilder.PBLong scheduleid = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBLong output_variable = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		scheduleid = (global::Sybase.PowerBuilder.PBLong)getitemnumber(new global::Sybase.PowerBuilder.PBInt(1), (global::Sybase.PowerBuilder.PBString)"int_schedule_scheduleid");
		if (PBSystemFunctions.IsNull(scheduleid))
		{
			// A null id is sent to the database as 0 rather than as null.
			scheduleid = new global::Sybase.PowerBuilder.PBInt(0);
		}
		do
		{
			IPBValue[] output_variable_list = new IPBValue[1]
			{
				output_variable
			};
			nint rTThis = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
			// Selecting the function from sys.dummy, a one-row system table, makes the database
			// evaluate it once and return its result as a single value.
			string[] fragments = new string[5]
			{
				"select dba.int_setschedulesetting (",
				",",
				",",
				",",
				") from sys.dummy    "
			};
			DBStatement stmt = new DBStatement(fragments, new IPBValue[4]
			{
				scheduleid,
				sectionname,
				settingname,
				value
			});
			DBStatement dBStatement = new DBStatement(stmt, new DBOutputVarInfo[1]
			{
				new DBOutputVarInfo(false)
			});
			IPBValue[] input_variable_list = new IPBValue[4]
			{
				scheduleid,
				sectionname,
				settingname,
				value
			};
			global::Sybase.PowerBuilder.PBDataType[] output_variable_datatypes = new global::Sybase.PowerBuilder.PBDataType[1]
			{
				(global::Sybase.PowerBuilder.PBDataType)8
			};
			PBSQL.Select(rTThis, dBStatement, input_variable_list, output_variable_list, output_variable_datatypes, io_transactionobject);
			// The result arrives in element 0 of the output list, not in output_variable, so it is
			// copied back after each attempt.
			output_variable = (global::Sybase.PowerBuilder.PBLong)output_variable_list[0];
		}
		while (!global::c__f_validateconnection.f_validateconnection(io_transactionobject));
		// The commit follows the retry loop, so it runs once, after the attempt that
		// f_validateconnection accepted.
		io_transactionobject.of_commit();
		return output_variable;
	}

	/// <summary>
	/// Reads one setting for the current schedule, matching scheduleid, sectionname and
	/// settingname. It returns "" in place of a null value, so callers always get a string.
	/// </summary>
	[PBFunctionAttribute("getsetting", new string[] { "string", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getsetting(global::Sybase.PowerBuilder.PBString sectionname, global::Sybase.PowerBuilder.PBString settingname)
	{
		global::Sybase.PowerBuilder.PBLong scheduleid = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBString output_variable = global::Sybase.PowerBuilder.PBString.DefaultValue;
		scheduleid = (global::Sybase.PowerBuilder.PBLong)getitemnumber(new global::Sybase.PowerBuilder.PBInt(1), (global::Sybase.PowerBuilder.PBString)"int_schedule_scheduleid");
		if (PBSystemFunctions.IsNull(scheduleid))
		{
			scheduleid = new global::Sybase.PowerBuilder.PBInt(0);
		}
		do
		{
			IPBValue[] output_variable_list = new IPBValue[1]
			{
				output_variable
			};
			nint rTThis = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
			string[] fragments = new string[4]
			{
				"select settingvalue  from dba.int_schedulesetting where scheduleid = ",
				"    and sectionname = ",
				" and settingname = ",
				" "
			};
			DBStatement stmt = new DBStatement(fragments, new IPBValue[3]
			{
				scheduleid,
				sectionname,
				settingname
			});
			DBStatement dBStatement = new DBStatement(stmt, new DBOutputVarInfo[1]
			{
				new DBOutputVarInfo(false)
			});
			IPBValue[] input_variable_list = new IPBValue[3]
			{
				scheduleid,
				sectionname,
				settingname
			};
			global::Sybase.PowerBuilder.PBDataType[] output_variable_datatypes = new global::Sybase.PowerBuilder.PBDataType[1]
			{
				(global::Sybase.PowerBuilder.PBDataType)10
			};
			// Unlike setsetting, this query runs on ids_data.itr_object and is not followed by a
			// commit.
			PBSQL.Select(rTThis, dBStatement, input_variable_list, output_variable_list, output_variable_datatypes, ids_data.itr_object);
			output_variable = (global::Sybase.PowerBuilder.PBString)output_variable_list[0];
		}
		while (!global::c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		if (PBSystemFunctions.IsNull(output_variable))
		{
			output_variable = (global::Sybase.PowerBuilder.PBString)"";
		}
		return output_variable;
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
		// This runs after base.constructor and binds ids_data to the schedule layout.
		// is_maintablename and is_primarykeyfield are inherited, so base code sees int_schedule
		// and scheduleid as the table and key column.
		ids_data.DataObject = (global::Sybase.PowerBuilder.PBString)"d_detail_integration_schedule";
		is_maintablename = (global::Sybase.PowerBuilder.PBString)"int_schedule";
		is_primarykeyfield = (global::Sybase.PowerBuilder.PBString)"scheduleid";
		return new global::Sybase.PowerBuilder.PBLong(0);
	}

	/// <summary>
	/// Copies the given array into a new unbounded array of any, then calls
	/// of_saferetrieve_1_1875022546 on the given data store with that copy.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1390584316(c__n_ds this__object, PBArray args)
	{
		PBArray arguments = new PBUnboundedAnyArray();
		arguments.AssignFrom(args);
		return this__object.of_saferetrieve_1_1875022546(arguments);
	}

	public c__n_intdata_integrationschedule()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array becomes a new instance filled from it, or null when filling reports 0
	/// or less; other values are cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_integrationschedule(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_integrationschedule instance = new c__n_intdata_integrationschedule();
			if (instance.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
			{
				return instance;
			}
			return null;
		}
		return (c__n_intdata_integrationschedule)v.Value;
	}
}
