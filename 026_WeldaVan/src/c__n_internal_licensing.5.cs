/*
 * Reads the customer id from the license table, writes a new license key into that table, and
 * stores a product edition on the object. Both database methods get the system connection from the
 * application's connection manager. They repeat their statement until f_validateconnection accepts
 * that connection, so a statement can run more than once. Only the key update commits or rolls
 * back, based on the connection's SQLCode after its loop.
 */
using System.Linq;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;



internal partial class c__n_internal_licensing : c__n_internalobject
{
#line hidden
	[PBFunction("of_getcustomerid", new string[] 
	{}, PBModifier.Public, PBFunctionType.Subroutine)]
	public virtual PBLong of_getcustomerid()
	{
		c__n_tr itr_connection = null;
		PBLong ll_customerid = PBLong.DefaultValue;
		//////////////////////////////////////////////////////////////////////////////////////////////////
		// user object:               n_internal_licensing.of_getcustomerid
		// arguments:                 
		// return:                    long customerid
		// description:               get customerid from license table
		// 
		// named arguments:           
		//                            (none)
		// local variables:           
		//                            n_tr itr_connection
		//                            long ll_customerid
		//////////////////////////////////////////////////////////////////////////////////////////////////
		itr_connection = this.getappobj().getconnectionmanager().getsystemconnection();
		// The select always runs at least once and runs again each time f_validateconnection
		// returns false for the connection.
		do 
		{
			// The one-slot output array starts with the default value, and PBSQL.Select fills slot
			// 0 with the single LONG column.
			IPBValue[] lv_outputs = new IPBValue[] 
			{ll_customerid};
			// The SELECT has no WHERE clause, so it reads the customerid column from whatever rows
			// the license table holds.
			PBSQL.Select(PBSession.CurrentSession.RTThis, new DBStatement(new DBStatement(new string[] 
			{"select \"license\".\"customerid\" " + " from \"dba\".\"license\" "}, null), new DBOutputVarInfo[] 
			{new DBOutputVarInfo(false)}), null, lv_outputs, new PBDataType[] 
			{PBDataType.LONG}, itr_connection);
			// The fetched value is copied back from the output array on every pass, so the value
			// returned comes from the last attempt.
			ll_customerid = (PBLong)lv_outputs[0];
		} while (!c__f_validateconnection.f_validateconnection(itr_connection));
		//////////////////////////////////////////////////////////////////////////////////////////////////
		return ll_customerid;
	}
	[PBFunction("of_updatekeyinlicensetable", new string[] 
	{"string"}, PBModifier.Public, PBFunctionType.Subroutine)]
	public virtual PBInt of_updatekeyinlicensetable(PBString as_licensekey)
	{
		c__n_tr itr_connection = null;
		//////////////////////////////////////////////////////////////////////////////////////////////////
		// user object:               n_internal_licensing.of_updatekeyinlicensetable
		// arguments:                 string licensekey
		// return:                    integer 1 on success, -1 on failure
		// description:               update licensekey in license table
		// 
		// named arguments:           
		//                            (none)
		// local variables:           
		//                            n_tr itr_connection
		//////////////////////////////////////////////////////////////////////////////////////////////////
		itr_connection = this.getappobj().getconnectionmanager().getsystemconnection();
		do 
		{
			// The statement text is split around the bound as_licensekey value and has no WHERE
			// clause, so every row of the license table gets the same key.
			PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[] 
			{@"update ""dba"".""license"" SET ""license"".""licensekey"" = ", 
				"    "}, new IPBValue[] 
			{as_licensekey}), new IPBValue[] 
			{as_licensekey}, itr_connection);
		} while (!c__f_validateconnection.f_validateconnection(itr_connection));
		// SQLCode is read only after the retry loop, so it reflects the last attempt; any non-zero
		// code rolls back and returns -1.
		if (itr_connection.SQLCode != 0)
		{
			itr_connection.of_rollback();
			return -1;
		}
		else
		{
			// A zero SQLCode commits the update and falls through to return 1.
			itr_connection.of_commit();
		}
		return 1;
	}
	/// <summary>
	/// Assigns the edition to ii_edition unchanged, with no range check on the integer.
	/// </summary>
	[PBFunction("of_setproductedition", new string[] 
	{"integer"}, PBModifier.Public, PBFunctionType.Subroutine)]
	public virtual void of_setproductedition(PBInt ai_edition)
	{
		//////////////////////////////////////////////////////////////////////////////////////////////////
		// user object:               n_internal_licensing.of_setproductedition
		// arguments:                 int edition
		// return:                    (none)
		// 
		// named arguments:           
		//                            (none)
		// local variables:           
		//                            none
		//////////////////////////////////////////////////////////////////////////////////////////////////
		this.ii_edition = ai_edition;
	}
}
