/*
 * Brings the dba.modules table into line with the licence state held on this object, using the
 * system transaction from the application's connection manager. It sums moduleval over licensed
 * rows with a positive moduleval and compares that total with the result of
 * of_getequivalentusedvalue(). Only when the two differ are the per-module rows rewritten from the
 * ib_moduleavailable_* fields. The edition rows are then rewritten from ii_edition, unless the
 * module batch was rolled back. Every statement is retried until f_validateconnection accepts the
 * transaction. SQLCode values are summed per batch, and each batch is committed or rolled back as
 * a whole.
 */
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.DB;
using DB = Sybase.PowerBuilder.DB;

internal partial class c__n_internal_licensing : c__n_internalobject
{
	#region Methods
	#region User-defined methods
	/// <summary>
	/// Returns 1 when the edition batch, and the module batch if it ran, were committed. Returns -1
	/// when a batch's summed SQLCode was non-zero and that batch was rolled back. A caller cannot
	/// tell from the result which of the two batches failed.
	/// </summary>
	[PBFunction("of_updatemodulestable", new string[] { }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt of_updatemodulestable()
	{
		// The select, every update, and both commit and rollback run on this one transaction, so
		// the batches below are bounded by its of_commit and of_rollback calls.
		c__n_tr ltr_systemtran;
		// Accumulates the SQLCode of each update rather than a row count. It starts at the default
		// long value of zero, and any non-zero total at the end of a batch triggers a rollback.
		PBLong ll_rowsaffected = PBLong.DefaultValue;
		// Receives the SUM from the select as text; it is converted to a longlong before the
		// comparison.
		PBString ls_sqlres = PBString.DefaultValue;
		// Holds the database total parsed from ls_sqlres.
		PBLongLong lll_data;
		// Holds the total returned by of_getequivalentusedvalue, which the database total is
		// checked against.
		PBLongLong lll_data2;
		// One flag per edition row. All eight start false and at most one is set true from
		// ii_edition, then each is written into its matching edition_* row.
		PBBoolean lb_cpp;
		PBBoolean lb_ppp;
		PBBoolean lb_pp;
		PBBoolean lb_p;
		PBBoolean lb_st;
		PBBoolean lb_exp;
		PBBoolean lb_rel;
		PBBoolean lb_im;
		PBInt li_edition;
		// Output slot for the select. PBSQL.Select writes the fetched value back into this array,
		// which is why ls_sqlres is read from it again after the call.
		IPBValue[] __params_byref;
		// The system connection is fetched once and reused for every statement, so all updates in
		// a batch share the same unit of work.
		ltr_systemtran = this.getappobj().getconnectionmanager().getsystemconnection();
		lb_cpp = new PBBoolean(false);
		lb_ppp = new PBBoolean(false);
		lb_pp = new PBBoolean(false);
		lb_p = new PBBoolean(false);
		lb_st = new PBBoolean(false);
		lb_exp = new PBBoolean(false);
		lb_rel = new PBBoolean(false);
		lb_im = new PBBoolean(false);
		// Maps ii_edition to a flag: 0 gives lb_cpp, 1 lb_ppp, 2 lb_pp, 3 lb_p, 4 lb_st, 5 lb_exp,
		// 6 to 8 lb_im, and 9 lb_rel. Any other value, for example 10 or -1, sets no flag, so
		// every edition row is driven to false.
		li_edition = ii_edition;
		if (li_edition == 0)
		{
			lb_cpp = new PBBoolean(true);
		}
		else if (li_edition == 1)
		{
			lb_ppp = new PBBoolean(true);
		}
		else if (li_edition == 2)
		{
			lb_pp = new PBBoolean(true);
		}
		else if (li_edition == 3)
		{
			lb_p = new PBBoolean(true);
		}
		else if (li_edition == 4)
		{
			lb_st = new PBBoolean(true);
		}
		else if (li_edition == 5)
		{
			lb_exp = new PBBoolean(true);
		}
		else if (li_edition == 6 || li_edition == 7 || li_edition == 8)
		{
			// Three edition values share this one flag, so ii_edition 6, 7 and 8 all license only
			// the edition_easy row.
			lb_im = new PBBoolean(true);
		}
		else if (li_edition == 9)
		{
			lb_rel = new PBBoolean(true);
		}
		// Re-runs the select until f_validateconnection returns true for the transaction. The same
		// retry shape wraps every statement in this method, so a statement can run more than once,
		// and the loop ends only when that check passes.
		do {
			__params_byref = new IPBValue[] { ls_sqlres };
			// Sums moduleval over rows that are licensed and have a positive moduleval. For
			// example, licensed rows holding 1, 2 and 8 give 11, while rows with zero or a
			// negative value add nothing.
			PBSQL.Select(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new DB.DBStatement (
						new string[] { @"select sum (""modules"".""moduleval"") from ""dba"".""modules""    WHERE ""modules"".""licensed"" = 1 and ""modules"".""moduleval"" > 0    " },
						(IPBValue[]) null),
					new DB.DBOutputVarInfo[] {new DB.DBOutputVarInfo( false ) }), (IPBValue[]) null, __params_byref,
				new PBDataType[] {PBDataType.STRING_TYPE}, ltr_systemtran);
			// Reads the fetched sum back out of the by-reference array that PBSQL.Select filled.
			ls_sqlres = (PBString)__params_byref[0];
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		// Converts the text sum to a longlong so it can be compared numerically with the value
		// from of_getequivalentusedvalue.
		lll_data = Sybase.PowerBuilder.PBSystemFunctions.LongLong(ls_sqlres);
		// The table total is compared against this value. If the table gives 11 and this returns
		// 11, the module rows are skipped; 11 against 15 triggers the rewrite.
		lll_data2 = this.of_getequivalentusedvalue();
		// Only a mismatch rewrites the module rows. When the totals match, control goes straight
		// to the edition rows with ll_rowsaffected still at zero.
		if (lll_data != lll_data2)
		{
			// The notice is shown only when the application's error object is in message-box mode;
			// in any other mode the update proceeds without a prompt.
			if (this.getappobj().geterror().getmode() == c__n_internal_error._u0023_error_mode_messagebox)
			{
				Sybase.PowerBuilder.PBSystemFunctions.MessageBox(new PBString( "Licensed Modules"), new PBString( "Your licensed modules have changed and will now be updated."), new PBIconValue( PBIcon.Information));
			}

			// Each update sets licensed and enabled to the same boolean and filters on licensed <>
			// that boolean, so a row already holding the value is left untouched. All three
			// placeholders between the four SQL fragments are filled from one field, here
			// ib_moduleavailable_generalcontactmanagement for the contact_manager row.
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='contact_manager' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_generalcontactmanagement, ib_moduleavailable_generalcontactmanagement, ib_moduleavailable_generalcontactmanagement }),
					new IPBValue[] {ib_moduleavailable_generalcontactmanagement, ib_moduleavailable_generalcontactmanagement, ib_moduleavailable_generalcontactmanagement }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			// SQLCode is read after the retry loop ends, so it reflects the last attempt only. It
			// is added to the total here and judged once, after the last module update.
			ll_rowsaffected += ltr_systemtran.SQLCode;
			// The b2b and b2c contact rows each follow their own availability field, independent
			// of the contact_manager row above.
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='contact_manager_b2b' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_b2bcontact, ib_moduleavailable_b2bcontact, ib_moduleavailable_b2bcontact }),
					new IPBValue[] {ib_moduleavailable_b2bcontact, ib_moduleavailable_b2bcontact, ib_moduleavailable_b2bcontact }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='contact_manager_b2c' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_b2ccontact, ib_moduleavailable_b2ccontact, ib_moduleavailable_b2ccontact }),
					new IPBValue[] {ib_moduleavailable_b2ccontact, ib_moduleavailable_b2ccontact, ib_moduleavailable_b2ccontact }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='telephony' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_telephony, ib_moduleavailable_telephony, ib_moduleavailable_telephony }),
					new IPBValue[] {ib_moduleavailable_telephony, ib_moduleavailable_telephony, ib_moduleavailable_telephony }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// The module key in the WHERE clause need not match the field name. Here 'sledger'
				// follows ib_moduleavailable_salesledgerintegration, so renaming either one means
				// keeping this pairing in step.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='document_manager' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_documentmanager, ib_moduleavailable_documentmanager, ib_moduleavailable_documentmanager }),
					new IPBValue[] {ib_moduleavailable_documentmanager, ib_moduleavailable_documentmanager, ib_moduleavailable_documentmanager }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='campaign_manager' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_campaignmanager, ib_moduleavailable_campaignmanager, ib_moduleavailable_campaignmanager }),
					new IPBValue[] {ib_moduleavailable_campaignmanager, ib_moduleavailable_campaignmanager, ib_moduleavailable_campaignmanager }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='sledger' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_salesledgerintegration, ib_moduleavailable_salesledgerintegration, ib_moduleavailable_salesledgerintegration }),
					new IPBValue[] {ib_moduleavailable_salesledgerintegration, ib_moduleavailable_salesledgerintegration, ib_moduleavailable_salesledgerintegration }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='sales_history' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_saleshistory, ib_moduleavailable_saleshistory, ib_moduleavailable_saleshistory }),
					new IPBValue[] {ib_moduleavailable_saleshistory, ib_moduleavailable_saleshistory, ib_moduleavailable_saleshistory }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'pledger' follows ib_moduleavailable_purchaseledgerintegration, mirroring the
				// sales ledger row.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='pledger' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_purchaseledgerintegration, ib_moduleavailable_purchaseledgerintegration, ib_moduleavailable_purchaseledgerintegration }),
					new IPBValue[] {ib_moduleavailable_purchaseledgerintegration, ib_moduleavailable_purchaseledgerintegration, ib_moduleavailable_purchaseledgerintegration }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='purchase_history' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_purchasehistory, ib_moduleavailable_purchasehistory, ib_moduleavailable_purchasehistory }),
					new IPBValue[] {ib_moduleavailable_purchasehistory, ib_moduleavailable_purchasehistory, ib_moduleavailable_purchasehistory }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'proditem' follows ib_moduleavailable_productsandpricing.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='proditem' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_productsandpricing, ib_moduleavailable_productsandpricing, ib_moduleavailable_productsandpricing }),
					new IPBValue[] {ib_moduleavailable_productsandpricing, ib_moduleavailable_productsandpricing, ib_moduleavailable_productsandpricing }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'sales_cycle' follows ib_moduleavailable_salesleadtracker.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='sales_cycle' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_salesleadtracker, ib_moduleavailable_salesleadtracker, ib_moduleavailable_salesleadtracker }),
					new IPBValue[] {ib_moduleavailable_salesleadtracker, ib_moduleavailable_salesleadtracker, ib_moduleavailable_salesleadtracker }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='quotation_engine' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_quotationengine, ib_moduleavailable_quotationengine, ib_moduleavailable_quotationengine }),
					new IPBValue[] {ib_moduleavailable_quotationengine, ib_moduleavailable_quotationengine, ib_moduleavailable_quotationengine }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'quotation_sop' follows ib_moduleavailable_salesorderprocessing, separate from
				// the 'quotation_engine' row above.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='quotation_sop' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_salesorderprocessing, ib_moduleavailable_salesorderprocessing, ib_moduleavailable_salesorderprocessing }),
					new IPBValue[] {ib_moduleavailable_salesorderprocessing, ib_moduleavailable_salesorderprocessing, ib_moduleavailable_salesorderprocessing }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='problem_tracker' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_problemtracker, ib_moduleavailable_problemtracker, ib_moduleavailable_problemtracker }),
					new IPBValue[] { ib_moduleavailable_problemtracker, ib_moduleavailable_problemtracker, ib_moduleavailable_problemtracker }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'problem_infobase' follows ib_moduleavailable_infobasesearching, and the next
				// two problem_* rows follow the analysis-matrix and service-contract fields.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='problem_infobase' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_infobasesearching, ib_moduleavailable_infobasesearching, ib_moduleavailable_infobasesearching }),
					new IPBValue[] {ib_moduleavailable_infobasesearching, ib_moduleavailable_infobasesearching, ib_moduleavailable_infobasesearching }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='problem_analysis' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_problemanalysismatrix, ib_moduleavailable_problemanalysismatrix, ib_moduleavailable_problemanalysismatrix }),
					new IPBValue[] {ib_moduleavailable_problemanalysismatrix, ib_moduleavailable_problemanalysismatrix, ib_moduleavailable_problemanalysismatrix }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='problem_contracts' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_servicecontracts, ib_moduleavailable_servicecontracts, ib_moduleavailable_servicecontracts }),
					new IPBValue[] {ib_moduleavailable_servicecontracts, ib_moduleavailable_servicecontracts, ib_moduleavailable_servicecontracts }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='relationships' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_advancedrelationships, ib_moduleavailable_advancedrelationships, ib_moduleavailable_advancedrelationships }),
					new IPBValue[] {ib_moduleavailable_advancedrelationships, ib_moduleavailable_advancedrelationships, ib_moduleavailable_advancedrelationships }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='screen_editor' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_screencustomiser, ib_moduleavailable_screencustomiser, ib_moduleavailable_screencustomiser }),
					new IPBValue[] {ib_moduleavailable_screencustomiser, ib_moduleavailable_screencustomiser, ib_moduleavailable_screencustomiser }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'data_tunnel' follows ib_moduleavailable_rtdt.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='data_tunnel' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_rtdt, ib_moduleavailable_rtdt, ib_moduleavailable_rtdt }),
					new IPBValue[] { ib_moduleavailable_rtdt, ib_moduleavailable_rtdt, ib_moduleavailable_rtdt }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='xml_api' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_xmlapi, ib_moduleavailable_xmlapi, ib_moduleavailable_xmlapi }),
					new IPBValue[] { ib_moduleavailable_xmlapi, ib_moduleavailable_xmlapi, ib_moduleavailable_xmlapi }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='reporter' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_reportwriter, ib_moduleavailable_reportwriter, ib_moduleavailable_reportwriter }),
					new IPBValue[] {ib_moduleavailable_reportwriter, ib_moduleavailable_reportwriter, ib_moduleavailable_reportwriter }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				// 'inventory_register' follows ib_moduleavailable_inventory.
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='inventory_register' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_inventory, ib_moduleavailable_inventory, ib_moduleavailable_inventory }),
					new IPBValue[] { ib_moduleavailable_inventory, ib_moduleavailable_inventory, ib_moduleavailable_inventory }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			ll_rowsaffected += ltr_systemtran.SQLCode;
			do {
				PBSQL.Update(PBSession.CurrentSession.RTThis,
					new DB.DBStatement (
						new string[] {
							@"update ""dba"".""modules"" SET ""licensed"" = ",
							@",""enabled"" = ",
							@"    WHERE ""module"" ='events_and_training_manager' AND ""licensed"" <> ",
							@" " },
						new IPBValue[] {ib_moduleavailable_eventsandtrainingmanager, ib_moduleavailable_eventsandtrainingmanager, ib_moduleavailable_eventsandtrainingmanager }),
					new IPBValue[] { ib_moduleavailable_eventsandtrainingmanager, ib_moduleavailable_eventsandtrainingmanager, ib_moduleavailable_eventsandtrainingmanager }, ltr_systemtran);
			} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

			// The SQLCode of the last module update completes the running total that decides this
			// batch.
			ll_rowsaffected += ltr_systemtran.SQLCode;
			// A non-zero total rolls back every module update made in this call and returns -1
			// before the edition rows are written. For example, one statement ending with SQLCode
			// -1 while all others end with 0 leaves a total of -1.
			if (ll_rowsaffected != new PBInt( 0))
			{
				ltr_systemtran.of_rollback();
				return new PBInt(-1 );
			}
			else
			{
				// The commit closes the module batch. ll_rowsaffected is zero at this point, so
				// the edition batch starts from a clean total.
				ltr_systemtran.of_commit();
			}
		}

		// Edition rows are written whether or not the module rows changed. Each edition_* row
		// takes its flag; with ii_edition 1, for example, only edition_sbeplus is set true and the
		// other seven are set false.
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_sbe' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_cpp, lb_cpp, lb_cpp }),
				new IPBValue[] {lb_cpp, lb_cpp, lb_cpp }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		// From here the SQLCode total covers only the edition batch, because both paths that reach
		// this point leave ll_rowsaffected at zero.
		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_sbeplus' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_ppp, lb_ppp, lb_ppp }),
				new IPBValue[] {lb_ppp, lb_ppp, lb_ppp }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_disc' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_pp, lb_pp, lb_pp }),
				new IPBValue[] {lb_pp, lb_pp, lb_pp }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_pro' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_p, lb_p, lb_p }),
				new IPBValue[] {lb_p, lb_p, lb_p }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_ent' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_st, lb_st, lb_st }),
				new IPBValue[] {lb_st, lb_st, lb_st }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_corp' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_exp, lb_exp, lb_exp }),
				new IPBValue[] {lb_exp, lb_exp, lb_exp }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			// edition_easy takes lb_im, the flag shared by ii_edition 6, 7 and 8.
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_easy' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_im, lb_im, lb_im }),
				new IPBValue[] {lb_im, lb_im, lb_im }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		do {
			// edition_centralised takes lb_rel, which is set only when ii_edition is 9.
			PBSQL.Update(PBSession.CurrentSession.RTThis,
				new DB.DBStatement (
					new string[] {
						@"update ""dba"".""modules"" SET ""licensed"" = ",
						@",""enabled"" = ",
						@"    WHERE ""module"" ='edition_centralised' AND ""licensed"" <> ",
						@" " },
					new IPBValue[] {lb_rel, lb_rel, lb_rel }),
				new IPBValue[] {lb_rel, lb_rel, lb_rel }, ltr_systemtran);
		} while (!c__f_validateconnection.f_validateconnection(ltr_systemtran));

		ll_rowsaffected += ltr_systemtran.SQLCode;
		// The edition batch follows the same all-or-nothing rule as the module batch: a non-zero
		// total undoes every edition update and returns -1. A module batch already committed
		// earlier stays committed.
		if (ll_rowsaffected != new PBInt( 0))
		{
			ltr_systemtran.of_rollback();
			return new PBInt(-1 );
		}
		else
		{
			// Commit and return 1 are reached only when all eight edition updates summed to a
			// SQLCode of zero.
			ltr_systemtran.of_commit();
			return new PBInt(1 );
		}
	}
	#endregion
	#endregion
}
