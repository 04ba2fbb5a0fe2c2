/*
 * Wraps the inventory detail record held in row 1 of the ids_data datastore. The constructor
 * points the datastore at the inventory detail DataWindow, and load retrieves by id. save writes
 * through the base class and, for a newly inserted row, adds a companion inventory_xtra row.
 * addtocontractschedule links the loaded item to a contract schedule: it checks for an existing
 * active link, enforces the item's instance limit when the schedule is active, allocates a new id,
 * then inserts and commits. For single-instance items it then stores the schedule's contract id on
 * the record and saves again. Each embedded SQL statement is repeated until f_validateconnection
 * accepts the transaction.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using System;
using System.Windows.Forms;

[PBGroup("n_intdata_inventory",PBGroupType.UserObject,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
internal partial class c__n_intdata_inventory : c__n_internaldataobj_detail 
{
	/// <summary>
	/// Converts the id to a string and passes it as the only retrieval argument. Returns the
	/// integer result of of_saferetrieve widened to a long.
	/// </summary>
	[PBFunction("load", new string[]{"long"}, 0, PBFunctionType.PBFunctionType_Function)]
	public virtual PBLong load ( PBLong id ) 
	{
		return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1, 1}, false), new PBString[1] { PBSystemFunctions.String((PBAny)id) }).ToUnbounded(typeof(PBAny)));
	}

	[PBFunction("save", new string[]{"boolean"}, 0, PBFunctionType.PBFunctionType_Function)]
	public override PBInt save ( PBBoolean autocommit ) 
	{
		PBInt ret = PBInt.DefaultValue;
		PBLong inventory_id = PBLong.DefaultValue;
		// Row 1's status is captured before base.save runs, so step 3 tests the state the row had
		// going into the save, not its state afterwards.
		PBDWItemStatusValue l_itm_sts = new PBDWItemStatusValue();
		
		// 1. SET-UP
		// -------------------
		autocommit = new PBBoolean(true);
		
		// The incoming autocommit argument is overwritten with true and base.save also receives a
		// literal true, so the caller's value has no effect here.
		l_itm_sts = ids_data.GetItemStatus((PBLong)new PBInt(1),new PBInt(0),new PBDWBufferValue(PBDWBuffer.Primary));
		
		// -------------------
		// 2. UPDATE
		// -------------------
		ret = base.save((PBBoolean)new PBBoolean(true));
		
		// Any row count other than exactly one, whether zero or several, forces -1 even when
		// base.save succeeded. This also skips step 3.
		if((PBBoolean)(this.rowcount() != (PBLong)new PBInt(1))) 
		{
			ret = (PBInt)new PBInt(-1);
		}

		
		// -------------------
		// 3. CREATE XTRA ROW IF NEW INVENTORY RECORD
		// -------------------
		if((PBBoolean)((PBLong)ret >= (PBLong)new PBInt(0))) 
		{
			// The id is read from row 1 after the save and is only used by the insert below.
			inventory_id = PBSystemFunctions.Long((PBAny)getitem((PBLong)new PBInt(1),new PBString("inventory_inventoryid")));
			
			// Only a row that was NewModified before the save gets a companion row. ON EXISTING
			// SKIP turns the insert into a no-op when an inventory_xtra row with that id already
			// exists.
			if((PBBoolean)(l_itm_sts == new PBDWItemStatusValue(PBDWItemStatus.NewModified))) 
			{
				IntPtr p_0 = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				// The single bound value inventory_id goes between these two fragments, giving
				// VALUES (id).
				string[] p_1 = new string[] { "insert INTO dba.inventory_xtra (inventoryid)ON EXISTING SKIP VALUES (", ")"};
				IPBValue[] p_2 = new IPBValue[1] { (IPBValue)inventory_id };
				
				DBStatement p_3 = new DBStatement(p_1,p_2);
				
				IPBValue[] p_4 = new IPBValue[1] { (IPBValue)inventory_id };
				// Runs on ids_data's transaction object, not io_transactionobject. Its outcome is
				// not checked, so ret reflects only the update step.
				PBSQL.Insert(p_0, p_3,p_4,ids_data.itr_object);
			}
		}
		
		// -------------------		
		return ret;
	}

	/// <summary>
	/// Returns -2 when row 1 has no inventory id, 0 when the item is already actively linked to
	/// this schedule, and -3 when the instance limit is reached. Returns -1 when the commit leaves
	/// a non-zero SQLDBCode, 1 for a linked multi-instance item, and otherwise the result of save.
	/// </summary>
	[PBFunction("addtocontractschedule", new string[]{"long"}, 0, PBFunctionType.PBFunctionType_Function)]
	public virtual PBLong addtocontractschedule ( PBLong ai_scheduleid ) 
	{
		PBLong ll_count = PBLong.DefaultValue;
		PBLong ll_instances = PBLong.DefaultValue;
		PBLong ll_newitemid = PBLong.DefaultValue;
		PBLong ll_used = PBLong.DefaultValue;
		PBString ls_status = PBString.DefaultValue;
		PBLong ll_productid = PBLong.DefaultValue;
		PBLong ll_inventoryid = PBLong.DefaultValue;
		
		
		c__n_autoincrement lnv_increment_manager = null;
		
		ll_inventoryid = (PBLong)ids_data.GetItemNumber((PBLong)new PBInt(1),new PBString("inventory_inventoryid"));
		
		if((PBBoolean)PBSystemFunctions.IsNull(ll_inventoryid)) {
			return (PBLong)new PBInt(-2);
		}
		
		// The query counts active contractitem rows for this schedule and item; the value is read
		// back from p_4 after each attempt. For example, a count of 1 means the link already
		// exists.
		do { 
			IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			string[] p_0 = new string[] {"select count (*) from \"dummy\" WHERE " +
"   EXISTS (SELECT \"contractitemid\" FROM \"dba\".\"contractitem\" where \"scheduleid\" = ","" +
" and inventoryid = ",    "" +
" and statusflag ='A')   "};
			IPBValue[] p_1 = new IPBValue[2] { (IPBValue)ai_scheduleid,(IPBValue)ll_inventoryid };
			
			DBStatement p_2 = new DBStatement(new DBStatement(p_0,p_1),new DBOutputVarInfo[1] { new DBOutputVarInfo(false) });
			
			IPBValue[] p_3 = new IPBValue[2] { (IPBValue)ai_scheduleid,(IPBValue)ll_inventoryid };
			IPBValue[] p_4 = new IPBValue[1] { (IPBValue)ll_count };
			PBDataType[] p_5 = new PBDataType[1]{PBDataType.PBLong};
			PBSQL.Select(rt,p_2,p_3,p_4,p_5,
										   io_transactionobject);ll_count = (PBLong)p_4[0];
		} while(! (c__f_validateconnection.f_validateconnection(io_transactionobject)));
		
		
		// Returning 0 means nothing was inserted because the link is already present.
		if((PBBoolean)(ll_count >= (PBLong)new PBInt(1))) {
			return (PBLong)new PBInt(0);
		}
		
		// A null numinstances is treated as 1, so such an item may sit on only one active
		// schedule.
		ll_instances = (PBLong)ids_data.GetItemNumber((PBLong)new PBInt(1),new PBString("inventory_numinstances"));
		if((PBBoolean)PBSystemFunctions.IsNull(ll_instances)) {
			ll_instances = (PBLong)new PBInt(1);
		}
		// Looks up the status flag for the schedule's status code. If no schedule matches,
		// ls_status stays null.
		do { 
			IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			string[] p_6 = new string[] {"select contractschedulestatus.statusflag " + 
" from dba.contractschedule,dba.contractschedulestatus " + 
"   where contractschedule.scheduleid = ", " " +
"   and contractschedule.statuscode = contractschedulestatus.statuscode " +
"   "};
			IPBValue[] p_7 = new IPBValue[1] { (IPBValue)ai_scheduleid };
			
			DBStatement p_8 = new DBStatement(new DBStatement(p_6,p_7),new DBOutputVarInfo[1] { new DBOutputVarInfo(false) });
			
			IPBValue[] p_9 = new IPBValue[1] { (IPBValue)ai_scheduleid };
			IPBValue[] p_10 = new IPBValue[1] { (IPBValue)ls_status };
			PBDataType[] p_11 = new PBDataType[1]{PBDataType.PBString};
			PBSQL.Select(rt,p_8,p_9,p_10,p_11,
										   io_transactionobject);ls_status = (PBString)p_10[0];
		} while(! (c__f_validateconnection.f_validateconnection(io_transactionobject)));
		
		
		// A null status is treated as active, so an unmatched schedule still goes through the
		// instance check.
		if((PBBoolean)PBSystemFunctions.IsNull(ls_status)) {
			ls_status = (PBString)new PBString("A");
		}
		
		// The comparison is case-insensitive through Upper. Schedules whose status is not active
		// skip the limit check entirely.
		if((PBBoolean)(PBSystemFunctions.Upper(ls_status) == (PBString)new PBString("A"))) {
			// Counts the item's links across all schedules where the link, the schedule and the
			// schedule status are all flagged 'A'.
			do { 
				IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				string[] p_12 = new string[] {"select count (contractitemid) from dba.contractitem," + 
"dba.contractschedule,dba.contractschedulestatus " + 
"   where contractitem.scheduleid = contractschedule.scheduleid " + 
"   and contractschedule.statuscode = contractschedulestatus.statuscode " + 
"   and contractitem.inventoryid = ", " " + 
"   and contractitem.statusflag ='A' " + 
"   and contractschedule.statusflag ='A' " + 
"   and contractschedulestatus.statusflag ='A' " + 
"   "};
				IPBValue[] p_13 = new IPBValue[1] { (IPBValue)ll_inventoryid };
				
				DBStatement p_14 = new DBStatement(new DBStatement(p_12,p_13),new DBOutputVarInfo[1] { new DBOutputVarInfo(false) });
				
				IPBValue[] p_15 = new IPBValue[1] { (IPBValue)ll_inventoryid };
				IPBValue[] p_16 = new IPBValue[1] { (IPBValue)ll_used };
				PBDataType[] p_17 = new PBDataType[1]{PBDataType.PBLong};
				PBSQL.Select(rt,p_14,p_15,p_16,p_17,
											   io_transactionobject);ll_used = (PBLong)p_16[0];
			} while(! (c__f_validateconnection.f_validateconnection(io_transactionobject)));
			
			
			// Example: numinstances 2 with 2 active links returns -3; with 1 active link the
			// insert goes ahead.
			if((PBBoolean)(ll_used >= ll_instances)) {
				return (PBLong)new PBInt(-3);
			}
		}
		
		
		// The new contractitemid comes from the application's auto-increment manager, keyed on
		// "contractitem.contractitemid" and given io_transactionobject by reference.
		lnv_increment_manager = getappobj().getautoincrement();
		ll_newitemid = (PBLong)lnv_increment_manager.of_increment_2_1438818035<c__n_tr>(ref io_transactionobject, new PBString("contractitem.contractitemid"));
		
		// ON EXISTING UPDATE overwrites a row with the same key instead of failing. statusflag is
		// always written as 'A'.
		do { 
			IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			string[] p_18 = new string[] {"insert into dba.contractitem " + 
"(contractitemid,scheduleid,inventoryid,statusflag) " +  
"  ON EXISTING UPDATE " + 
"VALUES (", ",", ",", ",'A') " + 
"  "};
			IPBValue[] p_19 = new IPBValue[3] { (IPBValue)ll_newitemid,(IPBValue)ai_scheduleid,(IPBValue)ll_inventoryid };
			
			DBStatement p_20 = new DBStatement(p_18,p_19);
			
			IPBValue[] p_21 = new IPBValue[3] { (IPBValue)ll_newitemid,(IPBValue)ai_scheduleid,(IPBValue)ll_inventoryid };
			PBSQL.Insert(rt,p_20,p_21,
										   io_transactionobject);
		} while(! (c__f_validateconnection.f_validateconnection(io_transactionobject)));
		// The SQLDBCode left by this commit decides the outcome below.
		io_transactionobject.of_commit();
		
		if((PBBoolean)(io_transactionobject.SQLDBCode == (PBLong)new PBInt(0))) {
			// Only for single-instance items, the schedule's contractid is fetched into
			// ll_productid. It is written to inventory_contractref as a string and persisted by
			// save(true), whose result is returned.
			if((PBBoolean)(ll_instances == (PBLong)new PBInt(1))) {
				do { 
					IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
					string[] p_22 = new string[] {"select contractid " + 
" from dba.contractschedule where scheduleid = ", "    "};
					IPBValue[] p_23 = new IPBValue[1] { (IPBValue)ai_scheduleid };
					
					DBStatement p_24 = new DBStatement(new DBStatement(p_22,p_23),new DBOutputVarInfo[1] { new DBOutputVarInfo(false) });
					
					IPBValue[] p_25 = new IPBValue[1] { (IPBValue)ai_scheduleid };
					IPBValue[] p_26 = new IPBValue[1] { (IPBValue)ll_productid };
					PBDataType[] p_27 = new PBDataType[1]{PBDataType.PBLong};
					PBSQL.Select(rt,p_24,p_25,p_26,p_27,
												   io_transactionobject);ll_productid = (PBLong)p_26[0];
				} while(! (c__f_validateconnection.f_validateconnection(io_transactionobject)));
				this.setitem((PBLong)new PBInt(1),new PBString("inventory_contractref"),PBSystemFunctions.String((PBAny)ll_productid));
				return (PBLong)this.save((PBBoolean)new PBBoolean(true));
			}
			else {
				return (PBLong)new PBInt(1);
			}
		}
		else {
			return (PBLong)new PBInt(-1);
		}
		
	}

	[PBEvent("create")]
	public override void create (  )
	{
		base.create();
	}

	[PBEvent("destroy")]
	public override void destroy (  )
	{
		base.destroy();
	}

	[PBEventToken(PBEventTokens.pbm_constructor)]
	[PBEvent("constructor")]
	public override PBLong constructor (  )
	{
		PBLong ll_rc = PBLong.DefaultValue;
		
		
		base.constructor();
		// Both names must be set before the next step, which builds the DataObject name
		// "d_detail_inventory" from is_maintablename.
		is_maintablename = new PBString("inventory");
		is_primarykeyfield = new PBString("inventoryid");
		
		
		this.ids_data.DataObject = (PBString)new PBString("d_detail_") + this.is_maintablename;
		
		return new PBLong(0);
	}

	/// <summary>
	/// Assigns the argument array into a new unbounded any array, then forwards it to the
	/// datastore's of_saferetrieve.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533( c__n_ds this__object, PBArray args) 
	{
		PBArray mp__1 = (PBArray)new PBUnboundedAnyArray();
		mp__1.AssignFrom(args);
		PBInt RetVal = (PBInt)this__object.of_saferetrieve_1_1875022546((PBArray)mp__1);
		return RetVal;
	}

	public c__n_intdata_inventory() 
	{
		_init();
	}

	/// <summary>
	/// A PBAny holding an unbounded any array is unpacked into a new instance, giving null when
	/// FromUnboundedAnyArray returns 0 or less. Any other held value is cast directly.
	/// </summary>
	public static explicit operator c__n_intdata_inventory(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_inventory inst = new c__n_intdata_inventory();
			if( inst.FromUnboundedAnyArray(arr) > 0 ) 
			{
				return inst;
			} 
			else 
			{
				return null;
			}
		} else {
			return (c__n_intdata_inventory)v.Value;
		}
	}

}
