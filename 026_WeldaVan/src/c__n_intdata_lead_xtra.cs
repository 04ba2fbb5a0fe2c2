/*
 * Backs the lead_xtra extension table of a lead, keyed by lead number. load retrieves the
 * lead_xtra row for a lead. When none exists but the lead itself does, load adds an unsaved
 * placeholder row carrying the lead number. overrideinsert then writes that key into lead_xtra
 * with direct SQL and clears the key column's modified flag. Both work through ids_data and its
 * itr_object transaction, and each SQL call repeats until
 * c__f_validateconnection.f_validateconnection accepts that transaction.
 */
using System;
using System.ComponentModel;
using System.Data;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.PowerScript;
using Sybase.PowerBuilder.Platform;
using Sybase.PowerBuilder.InteropServices;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindow;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
using Sybase.PowerBuilder.DB;

[PBGroup("n_intdata_lead_xtra", PBGroupType.NONVISUALOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollection("is_maintablename","quote_xtra",typeof(PBString))]
partial class c__n_intdata_lead_xtra : c__n_internaldataobj_detail_xtra
{
	#region "Events"
	/// <summary>
	/// Returns the retrieve result when it is non-zero. After an empty retrieve it returns 1 if
	/// dba.lead has the lead and a placeholder row was added, or 0 if the lead does not exist.
	/// </summary>
	[PBFunction("load", new string[] {
	"long"}, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public override PBLong load(PBLong id)
	{
		PBLong ll_rtn = PBLong.Null;
		PBInt ll_cnt = PBInt.DefaultValue;
		// Criteria are cleared first so only the leadno filter from this call applies to the
		// retrieve.
		clearselectcriteria();
		addselectcriteria(new PBString("leadno"), PBSystemFunctions.String(id),new PBInt(1));
		ll_rtn = this.ids_data.of_saferetrieve();
		// Only an empty retrieve reaches the existence check; any other value, including a
		// negative one, is returned unchanged.
		if ((bool)(ll_rtn == new PBInt(0)))
		{
			// The count re-runs whenever the connection check fails, so ll_cnt holds the result of
			// the last attempt.
			do
			{
				IPBValue[] outputvararray = new IPBValue[1];
				outputvararray[0] = ll_cnt;
				IntPtr ll_sesh = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				DBStatement sqlstatement_1 = new DBStatement(new string[] {
				"select count (*) from dba.lead where leadno = ", "    "}, new IPBValue[] {
				id});
				DBStatement sqlstatement = new DBStatement(sqlstatement_1, new DBOutputVarInfo[]
				{new DBOutputVarInfo(false)});
				PBSQL.Select(ll_sesh, sqlstatement, new IPBValue[] {
				id},outputvararray,new PBDataType[] {
				PBDataType.LONG}, this.ids_data.itr_object);
				ll_cnt = (PBInt)outputvararray[0];
			} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			// Example: load(1050) with no lead_xtra row but lead 1050 present counts 1, so a row
			// with lead_xtra_leadno = 1050 is added and 1 is returned.
			if ((bool)(ll_cnt > new PBInt(0)))
			{
				@new();
				this.ids_data.Object[new PBString("lead_xtra_leadno"), new PBUInt((ushort)1), new PBUnboundedLongArray(new PBLong[] {
				new PBInt(1)})] = id;
				// Column 0 applies the status to the whole row, resetting the flags set by @new
				// and the key assignment.
				this.ids_data.SetItemStatus(new PBInt(1), new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
				ll_rtn = new PBInt(1);
			}
		}
		return ll_rtn;
	}
	
	/// <summary>
	/// Returns -1 after reporting through ids_data.dberror when the insert's SQLCode is non-zero.
	/// Otherwise it returns the result of marking lead_xtra_leadno NotModified on row 1.
	/// </summary>
	[PBFunction("overrideinsert", new string[] { }, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public override PBLong overrideinsert()
	{
		PBLong ll_rows = PBLong.Null;
		PBLong ll_leadno = PBLong.Null;
		PBString ls_name = PBString.NullValue;
		ls_name = new PBString("lead_xtra_leadno");
		// Only row 1 is read, and its lead number is the single value inserted.
		ll_leadno = this.ids_data.GetItemNumber(new PBInt(1), ls_name);		
		do
		{
			IntPtr ll_sesh = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			DBStatement sqlstatement_2 = new DBStatement(new string[] {
			"insert INTO \"dba\".\"lead_xtra\" (\"leadno\")VALUES (", ")"}, new IPBValue[] {
			ll_leadno});
			PBSQL.Insert(ll_sesh, sqlstatement_2, new IPBValue[] {
			ll_leadno}, this.ids_data.itr_object);
		} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));		
		// SQLCode is read after the loop, so it reflects only the final insert attempt.
		ll_rows = this.ids_data.itr_object.SQLCode;
		if ((bool)(ll_rows != new PBInt(0)))
		{
			this.ids_data.dberror(this.ids_data.itr_object.SQLCode, this.ids_data.itr_object.SQLErrText, new PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), new PBInt(1));
			return new PBInt(-1);
		}
		ll_rows = this.ids_data.SetItemStatus(new PBInt(1), ls_name, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		return ll_rows;
	}
	
	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		// Set after base.constructor so this table name replaces any value the base constructor
		// leaves.
		this.is_maintablename = new PBString("lead_xtra");
		return new PBInt(0);
	}
	#endregion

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

	#region "Constructor"
	public c__n_intdata_lead_xtra() :
		base()
	{
		this._init();
	}
	
	#endregion
	
	/// <summary>
	/// Converts a PowerBuilder any. An unbounded any array is unpacked into a new instance, which
	/// is null when FromUnboundedAnyArray returns 0 or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_lead_xtra(PBAny v)
	{
		
		if(v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_lead_xtra ret_val = new c__n_intdata_lead_xtra();
			if(ret_val.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return ret_val;
			else
				return null;
		}
		else
			return (c__n_intdata_lead_xtra)v.Value;
	}
}
