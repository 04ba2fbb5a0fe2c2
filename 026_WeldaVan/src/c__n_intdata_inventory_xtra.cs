/*
 * Handles the inventory_xtra companion row of an inventory item, with is_maintablename set to
 * "inventory_xtra" by the constructor. load retrieves the row by inventoryid. When nothing comes
 * back but the parent inventory row exists, load calls new, puts the id into row 1 and marks that
 * row NotModified. overrideinsert inserts the row directly with SQL using the id in row 1. On
 * failure it reports through the datastore's dberror and rolls back. Both methods run their SQL on
 * ids_data's transaction and repeat it until f_validateconnection accepts the connection.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using System;
using System.Windows.Forms;

[PBFieldInfoCollection(new object[] {"is_maintablename", "quote_xtra", typeof(PBString)})]
[PBGroup("n_intdata_inventory_xtra",PBGroupType.UserObject,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
internal partial class c__n_intdata_inventory_xtra : c__n_internaldataobj_detail_xtra 
{
	[PBFunction("load", new string[]{"long"}, 0, PBFunctionType.PBFunctionType_Function)]
	public override PBLong load ( PBLong id ) 
	{
		PBString thiscol = PBString.DefaultValue;
		PBLong found = PBLong.DefaultValue;
		PBInt ll_count = PBInt.DefaultValue;
		
		// Criteria are cleared first so filters from an earlier load do not carry over. The id is
		// then added as a string against inventoryid.
		this.clearselectcriteria();
		thiscol = (PBString)new PBString("inventoryid");
		this.addselectcriteria(thiscol,PBSystemFunctions.String((PBAny)id),
			new PBInt(1));
		found = (PBLong)this.ids_data.of_saferetrieve();
		if((PBBoolean)(found == (PBLong)new PBInt(0))) {
			// of_saferetrieve() can fail to return a row that exists on the server,
			// so check whether the row really exists using this query.
			do { 
				IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
				// Counts rows in the parent inventory table, not in inventory_xtra.
				string[] p_0 = new string[] {"select count (*) from dba.inventory where inventoryid = ","    "};
				IPBValue[] p_1 = new IPBValue[1] { (IPBValue)id };
				
				DBStatement p_2 = new DBStatement(new DBStatement(p_0,p_1),new DBOutputVarInfo[1] { new DBOutputVarInfo(false) });
				
				IPBValue[] p_3 = new IPBValue[1] { (IPBValue)id };
				IPBValue[] p_4 = new IPBValue[1] { (IPBValue)ll_count };
				PBDataType[] p_5 = new PBDataType[1]{PBDataType.PBInt};
				PBSQL.Select(rt,p_2,p_3,p_4,p_5,
											   this.ids_data.itr_object);ll_count = (PBInt)p_4[0];
			} while(!(c__f_validateconnection.f_validateconnection(this.ids_data.itr_object)));
			// check ll_count because itr_object.SQLCode can report no data found
			// even though a row is returned
			if((PBBoolean)(((PBLong) ll_count ) > (PBLong)new PBInt(0)))  {
				
				// Example: id 42 is missing from inventory_xtra but present in inventory. Row 1
				// gets inventory_xtra_inventoryid "42", its status is set to NotModified, and load
				// returns 1. With a count of 0, found stays 0.
				this.@new();
				this.setitem((PBLong)new PBInt(1),this.is_maintablename + (PBString)new PBString("_") + thiscol,
					PBSystemFunctions.String((PBAny)id));
				
				this.ids_data.SetItemStatus((PBLong)new PBInt(1),new PBInt(0),
										   new PBDWBufferValue(PBDWBuffer.Primary),
										   new PBDWItemStatusValue(PBDWItemStatus.NotModified));
				found = (PBLong)new PBInt(1);
			}
		}
		
		return found;
	}

	[PBFunction("overrideinsert", new string[]{}, 0, PBFunctionType.PBFunctionType_Function)]
	public override PBLong overrideinsert (  ) 
	{
		PBLong ll_newid = PBLong.DefaultValue;
		PBLong ll_SQLCode = PBLong.DefaultValue;
		PBString thiscol = PBString.DefaultValue;
		
		thiscol = (PBString)new PBString("inventory_xtra_inventoryid");
		// The id comes from row 1, which must already hold the inventory id.
		ll_newid = (PBLong)this.ids_data.GetItemNumber((PBLong)new PBInt(1),thiscol);
		// since this is totally dependent upon inventory, we can
		// just add the matching xtra row
		do { 
			IntPtr rt = ((PBSessionBase)PBSession.CurrentSession).RTThis;
			string[] p_0 = new string[] {"insert INTO \"dba\".\"inventory_xtra\" (\"inventoryid\")VALUES (",")"};
			IPBValue[] p_1 = new IPBValue[1] { (IPBValue)ll_newid };
			
			DBStatement p_2 = new DBStatement(p_0,p_1);
			
			IPBValue[] p_3 = new IPBValue[1] { (IPBValue)ll_newid };
			PBSQL.Insert(rt,p_2,p_3,
										   this.ids_data.itr_object);
		} while(!(c__f_validateconnection.f_validateconnection(this.ids_data.itr_object)));
		
		// SQLCode is read after the retry loop, so it reflects the last attempt. Any non-zero
		// code, including 100, takes the error path: dberror for row 1 of the primary buffer, a
		// rollback, and -1.
		ll_SQLCode = this.ids_data.itr_object.SQLCode;
		if((PBBoolean)(ll_SQLCode != (PBLong)new PBInt(0))) {
			// only indicate error if something other than DBMS_SUCCESS
			this.ids_data.dberror(this.ids_data.itr_object.SQLCode,this.ids_data.itr_object.SQLErrText,
				new PBString(""),new PBDWBufferValue(PBDWBuffer.Primary),(PBLong)new PBInt(1));
			this.ids_data.itr_object.of_rollback();
			return (PBLong)new PBInt(-1);
		} else {
			// On success the id column is marked NotModified, so a later update of the datastore
			// does not write it again. The result of SetItemStatus is returned.
			ll_SQLCode = (PBLong)this.ids_data.SetItemStatus((PBLong)new PBInt(1),thiscol,
													new PBDWBufferValue(PBDWBuffer.Primary),
													new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		}
		
		return ll_SQLCode;
	}

	[PBEventToken(PBEventTokens.pbm_constructor)]
	[PBEvent("constructor")]
	public override PBLong constructor (  )
	{
		PBLong ll_rc = PBLong.DefaultValue;
		
		
		base.constructor();
		this.is_maintablename = new PBString("inventory_xtra");
		return new PBLong(0);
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

	public c__n_intdata_inventory_xtra() 
	{
		_init();
	}
	
	// A PBAny holding an unbounded any array is unpacked into a new instance, giving null when
	// FromUnboundedAnyArray returns 0 or less. Any other held value is cast directly.
	public static explicit operator c__n_intdata_inventory_xtra(PBAny v) 
	{
		if (v.Value is PBUnboundedAnyArray) 
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intdata_inventory_xtra inst = new c__n_intdata_inventory_xtra();
			if( inst.FromUnboundedAnyArray(arr) > 0 ) 
			{
				return inst;
			} 
			else 
			{
				return null;
			}
		} else {
			return (c__n_intdata_inventory_xtra)v.Value;
		}
	}

}
