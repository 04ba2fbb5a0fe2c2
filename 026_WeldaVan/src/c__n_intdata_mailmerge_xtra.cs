/*
 * Backs the mailmerge_xtra extension table of a mail merge record. load retrieves the xtra row by
 * mailmergeid. When none exists but the parent mailmerge row does, load adds an unsaved
 * placeholder row holding that id. overrideinsert then writes the id into mailmerge_xtra with
 * direct SQL and clears the key column's modified flag. Both run through ids_data and its
 * itr_object transaction, repeating each SQL call until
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

[PBGroup("n_intdata_mailmerge_xtra", PBGroupType.NONVISUALOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollection("is_maintablename","quote_xtra",typeof(PBString))]
partial class c__n_intdata_mailmerge_xtra : c__n_internaldataobj_detail_xtra
{
	#region "Events"
	[PBFunction("load", new string[] {
	"long"}, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public override PBLong load(PBLong id)
	{
		PBString ls_primarykey = PBString.NullValue;
		PBLong ll_rtn = PBLong.Null;
		PBInt ll_cnt = PBInt.DefaultValue;
		// Clearing first keeps criteria from an earlier load out of this retrieve.
		clearselectcriteria();
		ls_primarykey = new PBString("mailmergeid");
		addselectcriteria(ls_primarykey, PBSystemFunctions.String(id), new PBInt(1));
		ll_rtn = this.ids_data.of_saferetrieve();
		// A negative retrieve result skips the existence check and is returned directly.
		if ((bool)(ll_rtn == new PBInt(0)))
		{
			// Each failed connection check re-runs the count, so ll_cnt comes from the last
			// attempt.
			do
			{
				IPBValue[] outputvararray = new IPBValue[1];
				outputvararray[0] = ll_cnt;
				IntPtr ll_sesh = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				DBStatement sqlstatement_1 = new DBStatement(new string[] {
				"select count (*) from dba.mailmerge where mailmergeid = ", "    "}, new IPBValue[] {
				id});
				DBStatement sqlstatement = new DBStatement(sqlstatement_1, new DBOutputVarInfo[]
				{new DBOutputVarInfo(false)});
				PBSQL.Select(ll_sesh, sqlstatement, new IPBValue[] {
				id},outputvararray,new PBDataType[] {
				PBDataType.LONG}, this.ids_data.itr_object);
				ll_cnt = (PBInt)outputvararray[0];
			} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			if ((bool)(ll_cnt > new PBInt(0)))
			{
				@new();
				// The column name is built from is_maintablename, so it depends on the constructor
				// having set mailmerge_xtra. For id 7 this sets mailmerge_xtra_mailmergeid on row
				// 1 to the text 7.
				this.setitem(new PBInt(1), this.is_maintablename+new PBString("_")+ls_primarykey, PBSystemFunctions.String(id));
				// Column 0 resets the whole row's flags left by @new and setitem.
				this.ids_data.SetItemStatus(new PBInt(1), new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
				ll_rtn = new PBInt(1);
			}
		}
		return ll_rtn;
	}
	
	[PBFunction("overrideinsert", new string[] { }, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public override PBLong overrideinsert()
	{
		PBLong ll_rows = PBLong.Null;
		PBLong ll_id = PBLong.Null;
		PBString ls_name = PBString.NullValue;
		ls_name = new PBString("mailmerge_xtra_mailmergeid");
		// Only row 1 is read, and its id is the single value inserted.
		ll_id = this.ids_data.GetItemNumber(new PBInt(1), ls_name);		
		do
		{
			IntPtr ll_sesh = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			DBStatement sqlstatement_2 = new DBStatement(new string[] {
			"insert INTO \"dba\".\"mailmerge_xtra\" (\"mailmergeid\")VALUES (", ")"}, new IPBValue[] {
			ll_id});
			PBSQL.Insert(ll_sesh, sqlstatement_2, new IPBValue[] {
			ll_id}, this.ids_data.itr_object);
		} while ((bool)!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));		
		// SQLCode is taken after the loop, so only the last insert attempt decides success.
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
		// Assigned after base.constructor; load relies on this value to build the key column name.
		this.is_maintablename = new PBString("mailmerge_xtra");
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
	public c__n_intdata_mailmerge_xtra() :
		base()
	{
		this._init();
	}
	
	#endregion
	
	/// <summary>
	/// Unpacks an unbounded any array into a new instance, returning null when
	/// FromUnboundedAnyArray returns 0 or less. Other values are cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_mailmerge_xtra(PBAny v)
	{
		
		if(v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_mailmerge_xtra ret_val = new c__n_intdata_mailmerge_xtra();
			if(ret_val.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return ret_val;
			else
				return null;
		}
		else
			return (c__n_intdata_mailmerge_xtra)v.Value;
	}
}
