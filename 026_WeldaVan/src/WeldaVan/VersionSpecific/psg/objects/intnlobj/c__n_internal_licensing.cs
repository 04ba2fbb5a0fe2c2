/*
 * Reads and writes licensing data through the application's system connection, plus one datastore
 * bound to the current application's transaction. of_loadmodulesfromdb retrieves the
 * installed-module list and turns each expected module name into an ib_moduleavailable_ flag, and
 * the first matching edition row into ii_edition. of_checkifmodulevalidfromdb reads the used value
 * of a single module. The renewal methods keep one licenserenewal row per customer id, stamp it
 * with the server's now() and hash its formatted value. Every embedded statement sits in a
 * do/while that reruns it until f_validateconnection accepts the transaction, and writes end in a
 * commit or rollback chosen by SQLCode.
 */
using System;
using System.Data;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Controls;
using Sybase.PowerBuilder.Data;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Runtime;

	internal partial class c__n_internal_licensing : c__n_internalobject
	{
		/// <summary>
		/// Returns the integer in the used column of the modules row whose module column equals
		/// as_module. A missing row, a null value or any SQL error all give 0. A missing row also
		/// raises a warning, but only when getconsolidated() is true.
		/// </summary>
		[PBFunction("of_checkifmodulevalidfromdb", new string[]{"string"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt of_checkifmodulevalidfromdb(PBString as_module)
		{
			PBInt li_ret = PBInt.DefaultValue;
			c__n_tr ln_systemtransaction;
			// The system connection from the connection manager is used instead of the
			// application's default transaction, so this read goes through the same transaction as
			// the other licensing queries here.
			ln_systemtransaction = (c__n_tr) this.getappobj().getconnectionmanager().getsystemconnection();
			// The select is rerun until f_validateconnection returns true for the system
			// transaction. li_ret and SQLCode therefore reflect the last attempt only.
			do
			{
				IPBValue[] lv_outputs = new IPBValue[]{li_ret};
				PBSQL.Select(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{"select \"dba\".\"modules\".\"used\"     from \"dba\".\"modules\"    WHERE \"dba\".\"modules\".\"module\" = ", "    "}, new IPBValue[]{as_module}), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), new IPBValue[]{as_module}, lv_outputs, new PBDataType[]{PBDataType.Integer}, ln_systemtransaction);
				li_ret = (PBInt) lv_outputs[0];
			}
			while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			// A null used value is normalised to 0 so callers can test the result numerically.
			if (PBSystemFunctions.IsNull(li_ret))
			{
				li_ret = (PBInt) (0);
			}
			// Any non-zero SQLCode forces the result to 0, whatever the select put into li_ret.
			if (ln_systemtransaction.SQLCode != (PBLong) (0))
			{
				// SQLCode 100 is the embedded-SQL "no row found" code, so the warning names a
				// module that has no row. Other failures return 0 silently.
				if (ln_systemtransaction.SQLCode == (PBLong) (100) & this.getappobj().getconsolidated())
				{
					this.getappobj().geterror().throwerror((PBString) ("Module not found"), (PBString) ("Warning - the module '") + as_module + (PBString) ("' was not found in the database."), (PBAny) (new PBIconValue(PBIcon.Exclamation)));
				}
				li_ret = (PBInt) (0);
			}
			return li_ret;
		} // of_checkifmodulevalidfromdb

		/// <summary>
		/// Fills the module-availability flags and ii_edition from the d_list_licensing_usedmodules
		/// datastore. Each flag is true when Find returns a row number of at least 1 for that
		/// module name. A name that is absent gives 0 from Find and leaves the flag false.
		/// </summary>
		[PBFunction("of_loadmodulesfromdb", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
		public virtual void of_loadmodulesfromdb()
		{
			c__n_ds lds_installedmodules;
			PBInt li_i = PBInt.DefaultValue;
			PBBoolean lb_b = PBBoolean.DefaultValue;
			PBBoolean lb_c = PBBoolean.DefaultValue;
			PBBoolean lb_d = PBBoolean.DefaultValue;
			PBBoolean lb_e = PBBoolean.DefaultValue;
			PBBoolean lb_f = PBBoolean.DefaultValue;
			PBBoolean lb_g = PBBoolean.DefaultValue;
			PBBoolean lb_h = PBBoolean.DefaultValue;
			lds_installedmodules = (c__n_ds) (base.CreateInstance(typeof(c__n_ds), new object[]{}));
			lds_installedmodules.DataObject = (PBString) ("d_list_licensing_usedmodules");
			// The datastore must have its transaction set before of_saferetrieve, otherwise the
			// retrieve has no connection to run on.
			lds_installedmodules.of_settransobject(c__dotnetxmlapi.GetCurrentApplication().sqlca);
			lds_installedmodules.of_saferetrieve();
			// Find searches rows 1 through RowCount(). With an empty result the range is 1 to 0,
			// nothing matches, and every flag below becomes false.
			this.ib_moduleavailable_b2bcontact = lds_installedmodules.Find((PBString) ("module = 'contact_manager_b2b'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_b2ccontact = lds_installedmodules.Find((PBString) ("module = 'contact_manager_b2c'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_telephony = lds_installedmodules.Find((PBString) ("module = 'telephony'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_documentmanager = lds_installedmodules.Find((PBString) ("module = 'document_manager'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_campaignmanager = lds_installedmodules.Find((PBString) ("module = 'campaign_manager'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_salesledgerintegration = lds_installedmodules.Find((PBString) ("module = 'sledger'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_saleshistory = lds_installedmodules.Find((PBString) ("module = 'sales_history'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_purchaseledgerintegration = lds_installedmodules.Find((PBString) ("module = 'pledger'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_purchasehistory = lds_installedmodules.Find((PBString) ("module = 'purchase_history'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_productsandpricing = lds_installedmodules.Find((PBString) ("module = 'proditem'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_salesleadtracker = lds_installedmodules.Find((PBString) ("module = 'sales_cycle'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_quotationengine = lds_installedmodules.Find((PBString) ("module = 'quotation_engine'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_salesorderprocessing = lds_installedmodules.Find((PBString) ("module = 'quotation_sop'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_problemtracker = lds_installedmodules.Find((PBString) ("module = 'problem_tracker'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_infobasesearching = lds_installedmodules.Find((PBString) ("module = 'problem_infobase'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_problemanalysismatrix = lds_installedmodules.Find((PBString) ("module = 'problem_analysis'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_servicecontracts = lds_installedmodules.Find((PBString) ("module = 'problem_contracts'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_advancedrelationships = lds_installedmodules.Find((PBString) ("module = 'relationships'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_screencustomiser = lds_installedmodules.Find((PBString) ("module = 'screen_editor'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_rtdt = lds_installedmodules.Find((PBString) ("module = 'data_tunnel'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_xmlapi = lds_installedmodules.Find((PBString) ("module = 'xml_api'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_reportwriter = lds_installedmodules.Find((PBString) ("module = 'reporter'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_inventory = lds_installedmodules.Find((PBString) ("module = 'inventory_register'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_eventsandtrainingmanager = lds_installedmodules.Find((PBString) ("module = 'events_and_training_manager'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			this.ib_moduleavailable_job = lds_installedmodules.Find((PBString) ("module = 'job'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			// General contact management does not depend on any row and is set to true on every
			// load.
			this.ib_moduleavailable_generalcontactmanagement = (PBBoolean) (true);
			// The edition flags are collected first and then resolved by the if/else chain below.
			lb_b = lds_installedmodules.Find((PBString) ("module = 'edition_sbe'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_c = lds_installedmodules.Find((PBString) ("module = 'edition_sbeplus'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_d = lds_installedmodules.Find((PBString) ("module = 'edition_disc'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_e = lds_installedmodules.Find((PBString) ("module = 'edition_pro'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_f = lds_installedmodules.Find((PBString) ("module = 'edition_ent'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_g = lds_installedmodules.Find((PBString) ("module = 'edition_corp'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			lb_h = lds_installedmodules.Find((PBString) ("module = 'edition_easy'"), (PBLong) (1), lds_installedmodules.RowCount()) >= (PBLong) (1);
			// The checks run in a fixed order, and the first edition present wins, mapping sbe to
			// 0 through easy to 6. For example, rows for both edition_pro and edition_ent give 3.
			// If no edition row exists, ii_edition keeps whatever value it already had.
			if (lb_b)
			{
				this.ii_edition = (PBInt) (0);
			}
			else if (lb_c)
			{
				this.ii_edition = (PBInt) (1);
			}
			else if (lb_d)
			{
				this.ii_edition = (PBInt) (2);
			}
			else if (lb_e)
			{
				this.ii_edition = (PBInt) (3);
			}
			else if (lb_f)
			{
				this.ii_edition = (PBInt) (4);
			}
			else if (lb_g)
			{
				this.ii_edition = (PBInt) (5);
			}
			else if (lb_h)
			{
				this.ii_edition = (PBInt) (6);
			}
		} // of_loadmodulesfromdb

		/// <summary>
		/// Maps a stored integer flag to a boolean. Only the value 1 gives true; 0, 2 or any other
		/// value gives false.
		/// </summary>
		[PBFunction("of_convert1or0toboolean", new string[]{"integer"}, PBModifier.Private, PBFunctionType.Function)]
		public virtual PBBoolean of_convert1or0toboolean(PBInt al_int)
		{
			if (al_int == (PBInt) (1))
			{
				return (PBBoolean) (true);
			}
			else
			{
				return (PBBoolean) (false);
			}
		} // of_convert1or0toboolean

		/// <summary>
		/// Reads the nextrequest datetime stored for this customer id and formats it with
		/// of_formatdatetimeasstring. It then wraps the text in fixed leading and trailing strings
		/// and returns the result of of_hashwithwinapi on that combined string.
		/// </summary>
		[PBFunction("of_gethashednextrequest", new string[]{}, PBModifier.Private, PBFunctionType.Function)]
		public virtual PBString of_gethashednextrequest()
		{
			c__n_tr ln_systemtransaction;
			PBLong ll_customerid = PBLong.DefaultValue;
			PBDateTime ldt_nextrequest = PBDateTime.DefaultValue;
			PBString ls_date = PBString.DefaultValue;
			ln_systemtransaction = (c__n_tr) this.getappobj().getconnectionmanager().getsystemconnection();
			// The customer id comes from of_getcustomerid, so the row read matches the one written
			// by of_updatenextrequestdatetime.
			ll_customerid = this.of_getcustomerid();
			do
			{
				IPBValue[] lv_outputs = new IPBValue[]{ldt_nextrequest};
				PBSQL.Select(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{"select \"licenserenewal\".\"nextrequest\"  from \"dba\".\"licenserenewal\" WHERE    \"licenserenewal\".\"customerid\" = ", " "}, new IPBValue[]{ll_customerid}), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), new IPBValue[]{ll_customerid}, lv_outputs, new PBDataType[]{PBDataType.DateTime}, ln_systemtransaction);
				ldt_nextrequest = (PBDateTime) lv_outputs[0];
			}
			while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			ls_date = this.of_formatdatetimeasstring(ldt_nextrequest);
			// The fixed text before and after the date is part of the hashed input. Changing
			// either string, or the date format, changes every hash this method produces.
			return this.of_hashwithwinapi((PBString) ("<HASH_PREFIX_SALT>") + ls_date + (PBString) ("<HASH_SUFFIX_SALT>"));
		} // of_gethashednextrequest

		/// <summary>
		/// Sets this customer's licenserenewal.nextrequest to the database server's now(), creating
		/// the row on first use. Returns 1 after a commit, or -1 when the count query fails or the
		/// write fails. Only the write failure triggers a rollback.
		/// </summary>
		[PBFunction("of_updatenextrequestdatetime", new string[]{}, PBModifier.Private, PBFunctionType.Function)]
		public virtual PBInt of_updatenextrequestdatetime()
		{
			c__n_tr ln_systemtransaction;
			PBLong ll_customerid = PBLong.DefaultValue;
			PBLong ll_rowcount = PBLong.DefaultValue;
			ln_systemtransaction = (c__n_tr) this.getappobj().getconnectionmanager().getsystemconnection();
			ll_customerid = this.of_getcustomerid();
			do
			{
				IPBValue[] lv_outputs = new IPBValue[]{ll_rowcount};
				PBSQL.Select(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{"select count (\"licenserenewal\".\"customerid\") from \"dba\".\"licenserenewal\" WHERE \"licenserenewal\".\"customerid\" = ", "    "}, new IPBValue[]{ll_customerid}), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), new IPBValue[]{ll_customerid}, lv_outputs, new PBDataType[]{PBDataType.Long}, ln_systemtransaction);
				ll_rowcount = (PBLong) lv_outputs[0];
			}
			while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			// A failed count returns -1 before any write, so no row is inserted or changed.
			if (ln_systemtransaction.SQLCode != (PBLong) (0))
			{
				return (PBInt) (-1);
			}
			// The count decides between insert and update, which keeps the table at one row per
			// customer id. For example, a count of 0 inserts (customerid, now()), and a count of 1
			// updates that row.
			if (ll_rowcount == (PBLong) (0))
			{
				do
				{
					PBSQL.Insert(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[]{"insert INTO \"dba\".\"licenserenewal\" (\"customerid\",\"nextrequest\")   VALUES (", ",now ())"}, new IPBValue[]{ll_customerid}), new IPBValue[]{ll_customerid}, ln_systemtransaction);
				}
				while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			}
			else
			{
				do
				{
					// now() is evaluated by the database, so the stored time is the server's
					// clock, not this machine's.
					PBSQL.Update(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[]{"update \"dba\".\"licenserenewal\" SET \"licenserenewal\".\"nextrequest\" = now ()WHERE    \"licenserenewal\".\"customerid\" = ", " "}, new IPBValue[]{ll_customerid}), new IPBValue[]{ll_customerid}, ln_systemtransaction);
				}
				while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			}
			// SQLCode here belongs to whichever write ran last, after the reconnect loop. Success
			// commits the system transaction; failure rolls it back.
			if (ln_systemtransaction.SQLCode != (PBLong) (0))
			{
				ln_systemtransaction.of_rollback();
				return (PBInt) (-1);
			}
			else
			{
				ln_systemtransaction.of_commit();
				return (PBInt) (1);
			}
		} // of_updatenextrequestdatetime

		/// <summary>
		/// Returns true when the HOST value in this connection's AppInfo property equals
		/// of_getdbhostname(). The check compares the host recorded for the connection with the
		/// database host name.
		/// </summary>
		[PBFunction("of_isservermachine", new string[]{}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBBoolean of_isservermachine()
		{
			c__n_tr ln_systemtransaction;
			PBString ls_connectionstring = PBString.DefaultValue;
			PBLong ll_start = PBLong.DefaultValue;
			PBLong ll_end = PBLong.DefaultValue;
			PBString ls_hostname = PBString.DefaultValue;
			PBString ls_localhost = PBString.DefaultValue;
			ln_systemtransaction = (c__n_tr) this.getappobj().getconnectionmanager().getsystemconnection();
			do
			{
				IPBValue[] lv_outputs = new IPBValue[]{ls_connectionstring};
				// connection_property('AppInfo') is selected from sys.dummy, a one-row table, so
				// the select yields exactly one string.
				PBSQL.Select(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{"select connection_property ('AppInfo') from \"sys\".\"dummy\" "}, null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, lv_outputs, new PBDataType[]{PBDataType.String}, ln_systemtransaction);
				ls_connectionstring = (PBString) lv_outputs[0];
			}
			while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			// Pos is 1-based, so adding 5 skips the five characters of "HOST=". For
			// "...;HOST=pc1;OS=..." where "HOST=" starts at 10, ll_start is 15.
			ll_start = PBSystemFunctions.Pos(ls_connectionstring, (PBString) ("HOST=")) + (PBLong) (5);
			// The search for ";" starts at ll_start, so it finds the separator that ends the host
			// value and not an earlier one.
			ll_end = PBSystemFunctions.Pos(ls_connectionstring, (PBString) (";"), ll_start);
			// The length is ll_end - ll_start. In the example, the ";" at 18 gives length 3 and
			// ls_hostname "pc1".
			ls_hostname = PBSystemFunctions.Mid(ls_connectionstring, ll_start, ll_end - ll_start);
			ls_localhost = this.of_getdbhostname();
			if (ls_hostname == ls_localhost)
			{
				return (PBBoolean) (true);
			}
			else
			{
				return (PBBoolean) (false);
			}
		} // of_isservermachine

		/// <summary>
		/// Inserts a license row that carries only al_customerid and leaves every other column to
		/// its database default. Returns 1 after a commit, or -1 after a rollback.
		/// </summary>
		[PBFunction("of_insertcustomeridonlyintodb", new string[]{"long"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt of_insertcustomeridonlyintodb(PBLong al_customerid)
		{
			c__n_tr ln_systemtransaction;
			ln_systemtransaction = (c__n_tr) this.getappobj().getconnectionmanager().getsystemconnection();
			do
			{
				PBSQL.Insert(((PBSessionBase) Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[]{"insert INTO \"dba\".\"license\" (\"customerid\")VALUES (", ")"}, new IPBValue[]{al_customerid}), new IPBValue[]{al_customerid}, ln_systemtransaction);
			}
			while (!c__f_validateconnection.f_validateconnection((PBTransaction) (ln_systemtransaction)));
			// The outcome is judged by SQLCode from the last insert attempt in the reconnect loop.
			// Any non-zero code rolls back the system transaction.
			if (ln_systemtransaction.SQLCode != (PBLong) (0))
			{
				ln_systemtransaction.of_rollback();
				return (PBInt) (-1);
			}
			else
			{
				ln_systemtransaction.of_commit();
				return (PBInt) (1);
			}
		} // of_insertcustomeridonlyintodb
	}

