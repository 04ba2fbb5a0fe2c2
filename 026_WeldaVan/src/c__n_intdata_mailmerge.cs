/*
 * Manages the mailmerge detail record and its companion mailmerge_xtra row. The constructor binds
 * the table name, the key field and the d_detail_mailmerge data object. load retrieves by id
 * through a wrapper that repackages arguments for ids_data. save delegates to the base save and,
 * for a record that was new before saving, adds the matching mailmerge_xtra key row.
 */
using System;
using System.ComponentModel;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.PowerScript;
using Sybase.PowerBuilder.Platform;
using Sybase.PowerBuilder.InteropServices;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindow;
using Sybase.PowerBuilder.WinWebDataWindowCommon;
using Sybase.PowerBuilder.DB;

[PBGroup("n_intdata_mailmerge", PBGroupType.NONVISUALOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intdata_mailmerge : c__n_internaldataobj_detail
{
	#region "Events"
	[PBFunction("load", new string[] {
	"long"}, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public virtual PBLong load(PBLong id)
	{
		// The id is the only retrieve argument. It is converted to text and wrapped in a
		// one-element array bounded 1 to 1 before becoming an unbounded any array.
		return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {
		1, 1}, false), new PBString[] {
		PBSystemFunctions.String(id)}).ToUnbounded(typeof(PBAny)));
	}
	
	[PBFunction("save", new string[] {
	"boolean"}, PBModifier.Implicit, PBFunctionType.User, PBAccess.Implicit, PBPassRef.None) ]
	public override PBInt save(PBBoolean autocommit)
	{
		// Returns the base save result, or -1 when the data does not hold exactly one row.
		PBInt li_rtn = PBInt.Null;
		PBLong ll_mailmergeid = PBLong.Null;
		PBDWItemStatusValue lds_itemstatus;
		lds_itemstatus = new PBDWItemStatusValue();
		// The argument is overwritten, so base.save receives true whatever the caller passed.
		autocommit = new PBBoolean(true);
		// The row status is captured before base.save runs, so the later test sees the pre-save
		// state.
		lds_itemstatus = this.ids_data.GetItemStatus(new PBInt(1), new PBInt(0), new PBDWBufferValue(PBDWBuffer.Primary));
		li_rtn = base.save(new PBBoolean(true));
		if ((bool)(this.rowcount() != new PBInt(1)))
		{
			li_rtn = new PBInt(-1);
		}
		if ((bool)(li_rtn >= new PBInt(0)))
		{
			ll_mailmergeid = PBSystemFunctions.Long(this.getitem(new PBInt(1), new PBString("mailmerge_mailmergeid")));
			// Only a row that was NewModified before saving gets an xtra row, and ON EXISTING SKIP
			// leaves an existing mailmerge_xtra row with that id untouched. Example: saving a new
			// mailmerge given id 42 inserts mailmergeid 42 into mailmerge_xtra.
			if ((bool)(lds_itemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified)))
			{
				IntPtr ll_sesh = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				DBStatement sqlstatement_1 = new DBStatement(new string[] {
				"insert INTO dba.mailmerge_xtra (mailmergeid)ON EXISTING SKIP VALUES (",
				")"}, new IPBValue[] {
				ll_mailmergeid});
				PBSQL.Insert(ll_sesh, sqlstatement_1, new IPBValue[] {
				ll_mailmergeid}, this.ids_data.itr_object);
			}
		}
		return li_rtn;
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

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		this.is_maintablename = new PBString("mailmerge");
		this.is_primarykeyfield = new PBString("mailmergeid");
		// The table name is assigned first because it forms part of the data object name, giving
		// d_detail_mailmerge.
		this.ids_data.DataObject = new PBString("d_detail_")+this.is_maintablename;
		return new PBInt(0);
	}

	/// <summary>
	/// Copies the given array into an unbounded any array, forwards it to this__object's retrieve
	/// and returns its result unchanged.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		PBArray argsx = new PBUnboundedAnyArray();
		argsx.AssignFrom(args);
		PBInt ret = this__object.of_saferetrieve_1_1875022546(argsx);
		return ret;
	}
	#endregion

	#region "Constructor"
	public c__n_intdata_mailmerge() :
		base()
	{
		this._init();
	}
	
	#endregion
	
	public static explicit operator c__n_intdata_mailmerge(PBAny v)
	{
		
		if(v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_mailmerge ret_val = new c__n_intdata_mailmerge();
			if(ret_val.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return ret_val;
			else
				return null;
		}
		else
			return (c__n_intdata_mailmerge)v.Value;
	}
}
