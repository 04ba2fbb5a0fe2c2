/*
 * Fetches the next key for a table from the database function getnextprimary and repeats the
 * select while the connection check reports a reconnect. It then turns a failure or a zero key
 * into null and commits the transaction.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using System;

[PBGroupAttribute("n_autoincrement", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 kmt 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_autoincrement : PBNonVisualObject
{
	public c__n_autoincrement()
	{
		_init();
	}

	[PBFunctionAttribute("of_increment", new string[] { "ref n_tr", "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBLong of_increment_2_1438818035<T0>(ref T0 atr_transobject, PBString as_tablename) where T0 : c__n_tr
	{
		PBLong ll_next = PBLong.DefaultValue;

		// retry the select as long as the connection had to be re-established
		do
		{
			// Example: if the first attempt runs on a dropped connection and f_validateconnection
			// then returns false, the select runs again and the second result is the one kept.
			IPBValue[] lv_outputs = new IPBValue[] { ll_next };
			IntPtr lp_this = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			// The table name is bound as the single input between the two statement fragments,
			// giving select getnextprimary(<table>) from dummy.
			DBStatement lst_select = new DBStatement(new string[] { "select getnextprimary (", ") from dummy " }, new IPBValue[] { as_tablename });
			DBStatement lst_query = new DBStatement(lst_select, new DBOutputVarInfo[] { new DBOutputVarInfo(false) });
			PBSQL.Select(lp_this, lst_query, new IPBValue[] { as_tablename }, lv_outputs, new PBDataType[] { (PBDataType)8 }, atr_transobject);
			ll_next = (PBLong)lv_outputs[0];
		} while (!(bool)c__f_validateconnection.f_validateconnection(atr_transobject));

		// A nonzero SQLCode is raised through the application's error object with the code and the
		// error text, and the key becomes null.
		if ((bool)(atr_transobject.SQLCode != new PBLong(0)))
		{
			atr_transobject.of_getapplication().geterror().throwerror(new PBString("db error ") + PBSystemFunctions.String((PBAny)atr_transobject.SQLCode), atr_transobject.SQLErrText);
			ll_next.SetNull();
		}
		// Zero is not a usable key, so it is also reported as null.
		if ((bool)(ll_next == new PBLong(0)))
		{
			ll_next.SetNull();
		}

		// The commit runs on every path that reaches this line, including the ones that return
		// null.
		atr_transobject.of_commit();
		return ll_next;
	}

	// Events
	[PBEventAttribute("create")]
	public override void create()
	{
		base.create();

		this.TriggerEvent(new PBString("constructor"));
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		this.TriggerEvent(new PBString("destructor"));

		base.destroy();
	}

	public static explicit operator c__n_autoincrement(PBAny av_value)
	{
		if (av_value.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray la_values = (PBUnboundedAnyArray)av_value.Value;
			c__n_autoincrement lo_object = new c__n_autoincrement();
			if (lo_object.FromUnboundedAnyArray(la_values) > 0)
			{
				return lo_object;
			}
			return null;
		}
		return (c__n_autoincrement)av_value.Value;
	}
}
