/*
 * Answers questions about the connected database for the caller: how many rows fall into various
 * user, server and connection groups, whether the server and the current user hold certain roles,
 * and when replication data was last sent and received. Each method takes a c__n_tr transaction by
 * reference and either runs a single-row embedded SELECT or retrieves a c__n_ds datastore through
 * it. SELECT-based methods retry their query until c__f_validateconnection.f_validateconnection
 * accepts the transaction, then check SQLCode from the last attempt. No state is kept between
 * calls, so the methods can be called in any order.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBGroup("n_internal_dbuserinfo", PBGroupType.Class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_dbuserinfo : c__n_internalobject
{
	/// <summary>
	/// Counts entries in sys.sysremoteusers whose user_name is shorter than 4 characters, so a name
	/// such as "AB1" (length 3) is counted. Together with of_getnumconfiguredremoteservers, which
	/// counts names longer than 3, this splits the table by name length without overlap.
	/// </summary>
	[PBFunction("of_getnumconfiguredmobileusers", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumconfiguredmobileusers_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			// The output variable is passed inside an IPBValue array, and the selected value comes
			// back through that array slot rather than through ll_Count itself.
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			// The query is sent again for as long as f_validateconnection returns false for
			// an_dbconn.
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select COUNT (\"user_name\")    from \"sys\".\"sysremoteusers\"    WHERE LENGTH (\"user_name\")< 4    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			// Copies the fetched value out of the array, because the local ll_Count is not updated
			// by the Select call.
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		// SQLCode is read only after the loop, so it reflects the last attempt; a negative code
		// makes the method return 999999999 instead of a count.
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return 999999999;
		}
		return ll_Count;
	}
	
	/// <summary>
	/// Returns whatever of_saferetrieve gives for datastore
	/// "d_distinct_pscrm_connections_no_remotes", with -1 mapped to 999999999 so that all count
	/// methods share one failure value.
	/// </summary>
	[PBFunction("of_getnumdistinctpscrmconnections", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumdistinctpscrmconnections_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		c__n_ds lds_Count = null;
		// The datastore instance is created fresh on each call and is bound to the caller's
		// transaction before it is retrieved.
		lds_Count = ((c__n_ds)(this.CreateInstance(typeof(c__n_ds))));
		
		lds_Count.DataObject = "d_distinct_pscrm_connections_no_remotes";
		lds_Count.SetTransObject(an_dbconn);
		
		ll_Count = (PBLong)lds_Count.of_saferetrieve();
		
		if (ll_Count == new PBInt(- 1)) {
			return 999999999;
		}
		return ll_Count;
		}  
		/// <summary>
		/// Same steps as of_getnumdistinctpscrmconnections, but retrieving through
		/// "d_distinct_pscrm_connections_all_apps".
		/// </summary>
		[PBFunction("of_getnumdistinctpscrmconnectionsallapps", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong of_getnumdistinctpscrmconnectionsallapps_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
		{
		PBLong ll_Count = PBLong.DefaultValue;
		c__n_ds lds_Count = null;
		lds_Count = ((c__n_ds)(this.CreateInstance(typeof(c__n_ds))));
		
		lds_Count.DataObject = "d_distinct_pscrm_connections_all_apps";
		lds_Count.SetTransObject(an_dbconn);
		
		ll_Count = (PBLong)lds_Count.of_saferetrieve();
		
		if (ll_Count == new PBInt(- 1)) {
			return 999999999;
		}
		return ll_Count;
		}  
		/// <summary>
		/// Counts sys.sysremoteusers entries with user_name longer than 3 characters;
		/// "Consolidated" (12 characters) would be counted here, not by
		/// of_getnumconfiguredmobileusers.
		/// </summary>
		[PBFunction("of_getnumconfiguredremoteservers", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong of_getnumconfiguredremoteservers_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
		{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select COUNT (\"user_name\")    from \"sys\".\"sysremoteusers\"    WHERE LENGTH (\"user_name\")> 3    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return 999999999;
		}
		return ll_Count;
	}
	
	/// <summary>
	/// Counts rows in dba."user" with obsolete = 0, leaving out the row whose usercode is 'DBA'. A
	/// failed query returns 999999999.
	/// </summary>
	[PBFunction("of_getnumsetupusers", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumsetupusers_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select count (*) from dba.\"user\" WHERE obsolete = 0 AND \"user\".usercode <>'DBA'    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return 999999999;
		}
		return ll_Count;
	}
	
	/// <summary>
	/// Reads the server property IsNetworkServer from sys.dummy as a string.
	/// </summary>
	[PBFunction("of_isnetworkserver", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean of_isnetworkserver_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBString ls_isns = PBString.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ls_isns};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select property ('IsNetworkServer') from \"sys\".\"dummy\" " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.String }, 
				an_dbconn );
			ls_isns = (PBString)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		// A failed query is treated as a network server rather than reported as an error.
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return new PBBoolean(true);
		}
		// The comparison ignores case because of Lower: "NO" or "no" gives false, and any other
		// value, including "Yes" or an empty string, gives true.
		if (PBSystemFunctions.Lower(ls_isns) != new PBString("no")) {
			return true;
		}
		return false;
	}

	/// <summary>
	/// Same steps as the other datastore counts, retrieving through
	/// "d_distinct_pscrm_connections_currentuser".
	/// </summary>
	[PBFunction("of_getnumdistinctpscrmconnectionscuruser", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumdistinctpscrmconnectionscuruser_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		c__n_ds lds_Count = null;
		lds_Count = ((c__n_ds)(this.CreateInstance(typeof(c__n_ds))));
		
		lds_Count.DataObject = "d_distinct_pscrm_connections_currentuser";
		lds_Count.SetTransObject(an_dbconn);
		
		ll_Count = (PBLong)lds_Count.of_saferetrieve();
		
		if (ll_Count == new PBInt(- 1)) {
			return 999999999;
		}
		return ll_Count;
		}  
		/// <summary>
		/// Counts dba.contact_extranet rows whose password is not null; 999999999 on a failed
		/// query.
		/// </summary>
		[PBFunction("of_getnumconfiguredecrmusers", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong of_getnumconfiguredecrmusers_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
		{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select count (*) from \"dba\".\"contact_extranet\"    WHERE \"password\" IS NOT NULL    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return 999999999;
		}
		return ll_Count;
	}
	
	/// <summary>
	/// The current user counts as remote only when CURRENT USER appears in sys.sysremoteusers with
	/// a name shorter than 4 characters, which matches the filter used by
	/// of_getnumconfiguredmobileusers.
	/// </summary>
	[PBFunction("of_isremoteuser", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean of_isremoteuser_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select count (\"sys\".\"sysremoteusers\".\"user_name\") from \"sys\".\"sysremoteusers\"    WHERE \"user_name\" = CURRENT USER AND    length (\"user_name\")< 4    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		// Here a failed query gives false, unlike of_isnetworkserver, which answers true on
		// failure.
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return false;
		}
		// Any positive count gives true, so one matching row is enough.
		if (ll_Count > new PBInt(0)) {
			return true;
		}
		return false;
	}
	
	/// <summary>
	/// Looks for a 'Consolidated' remote user marked consolidate = 'Y' while the current publisher
	/// name is longer than 3 characters and differs from that user name.
	/// </summary>
	[PBFunction("of_isremoteserver", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean of_isremoteserver_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		
		do {
			IPBValue[] lv_values = new IPBValue[] { ll_Count};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select count (\"sys\".\"sysremoteusers\".\"user_name\") from \"sys\".\"sysremoteusers\"    WHERE \"user_name\" ='Consolidated'    AND length (current publisher)> 3    AND current publisher <> \"user_name\"    AND consolidate ='Y'    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Long }, 
				an_dbconn );
			ll_Count = (PBLong)lv_values[0];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return false;
		}
		// Only a count of exactly 1 gives true; a count of 0 or of 2 or more gives false.
		if (ll_Count == new PBInt(1)) {
			return true;
		}
		return false;
	}
	
	/// <summary>
	/// Uses the same WHERE clause as of_isremoteserver to fetch time_sent and time_received, and
	/// returns them as dates through ab_sent and ab_received.
	/// </summary>
	[PBFunction("of_getlastreplicated", new string[] {"ref n_tr", "ref date", "ref date"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_getlastreplicated_3_1438818035<T0>(ref T0 an_dbconn, ref PBDate ab_sent, ref PBDate ab_received) where T0 : c__n_tr
	{
		do {
			// Both ref parameters go into the value array in the same order as the selected
			// columns, and are read back from slots 0 and 1 below.
			IPBValue[] lv_values = new IPBValue[] { ab_sent, ab_received};
			PBSQL.Select(
				PBSession.CurrentSession.RTThis, 
				new DBStatement(new DBStatement(new string[] { 
					"select \"sys\".\"sysremoteusers\".\"time_sent\",\"sys\".\"sysremoteusers\".\"time_received\"  from \"sys\".\"sysremoteusers\"    WHERE \"user_name\" ='Consolidated'    AND length (current publisher)> 3    AND current publisher <> \"user_name\"    AND consolidate ='Y'    " }, 
				(IPBValue[])null), 
				new DBOutputVarInfo[] { 
				new DBOutputVarInfo(false), 
				new DBOutputVarInfo(false)}), 
				(IPBValue[])null, 
				lv_values, 
				new PBDataType[] { 
				PBDataType.Date , 
				PBDataType.Date }, 
				an_dbconn );
			ab_sent = (PBDate)lv_values[0];
			ab_received = (PBDate)lv_values[1];
		} while (!c__f_validateconnection.f_validateconnection(an_dbconn));
		
		// Returns -1 on a negative SQLCode and 1 otherwise; callers learn whether the dates were
		// filled from this status.
		if (an_dbconn.SQLCode < new PBInt(0)) {
			return - 1;
		}
		return 1;
	}
	
	/// <summary>
	/// Same steps as the other datastore counts, retrieving through "d_distinct_pscrm_connections"
	/// with no narrowing in its name.
	/// </summary>
	[PBFunction("of_getnumdistinctpscrmconnectionsalluser", new string[] {"ref n_tr"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumdistinctpscrmconnectionsalluser_1_1438818035<T0>(ref T0 an_dbconn) where T0 : c__n_tr
	{
		PBLong ll_Count = PBLong.DefaultValue;
		c__n_ds lds_Count = null;
		lds_Count = ((c__n_ds)(this.CreateInstance(typeof(c__n_ds))));
		
		lds_Count.DataObject = "d_distinct_pscrm_connections";
		lds_Count.SetTransObject(an_dbconn);
		
		ll_Count = (PBLong)lds_Count.of_saferetrieve();
		
		if (ll_Count == new PBInt(- 1)) {
			return 999999999;
		}
		return ll_Count;
		}  
		[PBEvent("create")]
		public override void create() { base.create();
		}  
		[PBEvent("destroy")]
		public override void destroy() { base.destroy();
		}  
		public c__n_internal_dbuserinfo() { _init(); 
		}  
		/// <summary>
		/// Converts a PBAny to this type. An unbounded any-array is loaded into a new instance
		/// through FromUnboundedAnyArray, giving null unless that call returns a positive value;
		/// any other content is cast directly, which throws InvalidCastException if it is not of
		/// this type.
		/// </summary>
		public static explicit operator c__n_internal_dbuserinfo(PBAny v) 
		{
			if (v.Value is PBUnboundedAnyArray) 
			{
				PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
				c__n_internal_dbuserinfo nvo = new c__n_internal_dbuserinfo();
				if (nvo.FromUnboundedAnyArray(array) > 0)
					return nvo;
				return null;
			}
			else
				return (c__n_internal_dbuserinfo) v.Value;
		}
}
