/*
 * Holds the license state of one instance and serves it in several forms. Key text is rewritten
 * from letters to digits, the user counts and expiry dates are written to the system database,
 * named modules are checked against per-module flags, and those flags are packed into one number.
 * Every method reads fields already held on the instance: the il_ user counts, the id_ dates,
 * ii_edition and the ib_moduleavailable_ flags. of_getequivalentusedvalue and
 * of_checkifmodulevalid must use the same name-to-flag pairing for a given module, and
 * of_getnumavailmobilelicenses checks il_nummobileusers against the database.
 */
using System.ComponentModel;
using System.Linq;
using System.Security.Cryptography;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using pbl7020000;

internal partial class c__n_internal_licensing : c__n_internalobject {
	[PBFunction("of_substitutelettersfornumbers", new string[] { "string" }, PBModifier.Protected, PBFunctionType.Function)]
	public virtual PBString of_substitutelettersfornumbers(PBString as_licensekey) {
		// A string helper instance does the replacements. Each call to of_globalreplace returns a
		// new string, which is stored back into as_licensekey before the next letter is handled.
		c__n_cst_string ln_string = (c__n_cst_string)base.CreateInstance(typeof(c__n_cst_string));
		// Ten letters are mapped to the digits 0 to 9. No step replaces a digit, so the order of
		// these steps does not change the result. For example, "VUNX" becomes "012X".
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("V"), new PBString("0"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("U"), new PBString("1"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("N"), new PBString("2"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("G"), new PBString("3"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("Z"), new PBString("4"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("P"), new PBString("5"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("W"), new PBString("6"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("I"), new PBString("7"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("Q"), new PBString("8"));
		as_licensekey = ln_string.of_globalreplace(as_licensekey, new PBString("L"), new PBString("9"));
		// Lowering runs after the substitutions, so only characters outside the ten mapped letters
		// are lowered. For example, "AVB" becomes "A0B" and then "a0b".
		as_licensekey = PBSystemFunctions.Lower(as_licensekey);
		return as_licensekey;
	}

	/// <summary>
	/// Updates the license table on the server with any changes to the number of users, number of mobile users etc.
	/// </summary>
	[PBFunction("of_updatelicensetable", new string[] {  }, PBModifier.Protected, PBFunctionType.Function)]
	public virtual void of_updatelicensetable() {
		// The connection comes from the application's connection manager and is reused for all
		// four updates and the commit.
		c__n_tr ln_systemconnection = null;
		//update license table with new licensing requirements
		ln_systemconnection = base.getappobj().getconnectionmanager().getsystemconnection();
		// None of the updates has a WHERE clause, so each one sets the column on every row of
		// dba.license. The value is bound as a parameter from the instance field. If
		// f_validateconnection returns false, the same update is run again, and this repeats until
		// it returns true.
		do {
			PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update \"dba\".\"license\" SET \"numbernetworkusers\" = ", "    "}, new IPBValue[] {this.il_numnetworkusers}), new IPBValue[] {this.il_numnetworkusers}
			, ln_systemconnection);
		} while (!c__f_validateconnection.f_validateconnection(ln_systemconnection));
		// The loop shape is the same as the first one, this time for the mobile user count.
		do {
			PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update \"dba\".\"license\" SET \"numbermobileusers\" = ", "    "}, new IPBValue[] {this.il_nummobileusers}), new IPBValue[] {this.il_nummobileusers}
			, ln_systemconnection);
		} while (!c__f_validateconnection.f_validateconnection(ln_systemconnection));
		// This writes id_expirydate, the same field that of_getexpirydate returns.
		do {
			PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update \"dba\".\"license\" SET \"expirydate\" = ", "    "}, new IPBValue[] {this.id_expirydate}), new IPBValue[] {this.id_expirydate}
			, ln_systemconnection);
		} while (!c__f_validateconnection.f_validateconnection(ln_systemconnection));
		// This writes id_tempexpirydate, the same field that of_gettempexpirydate returns.
		do {
			PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update \"dba\".\"license\" SET \"tempexpirydate\" = ", "    "}, new IPBValue[] {this.id_tempexpirydate}), new IPBValue[] {this.id_tempexpirydate}
			, ln_systemconnection);
		} while (!c__f_validateconnection.f_validateconnection(ln_systemconnection));
		// The single commit comes only after all four updates have passed their connection checks.
		ln_systemconnection.of_commit();
	}

	/// <summary>
	/// The platform text from of_getserverplatform is passed to in_encryptor.encrypt with a fixed
	/// key literal. The result is whatever encrypt returns for that pair.
	/// </summary>
	[PBFunction("of_getencryptedserverplatform", new string[] {  }, PBModifier.Protected, PBFunctionType.Function)]
	public virtual PBString of_getencryptedserverplatform() {
		//  Description:  This function encrypts the server platform
		return this.in_encryptor.encrypt(this.of_getserverplatform(), new PBString("<encryption-key>"));
	}

	/// <summary>
	/// Converts a boolean value to 1 or 0
	/// </summary>
	[PBFunction("of_convertboolto1or0", new string[] { "boolean" }, PBModifier.Protected, PBFunctionType.Function)]
	public virtual PBInt of_convertboolto1or0(PBBoolean ab_bool) {
		// The 0 or 1 result is used in two places: of_checkifmodulevalid returns it directly, and
		// of_getequivalentusedvalue uses it as the multiplier for each bit.
		if (ab_bool)
			return new PBInt(1);
		else
			return new PBInt(0);
	}

	/// <summary>
	/// Returns whether or not any modules on the license are enabled.  This is used to determine whether or not the api calls should be intercepted by the client module check.  If no modules are enbled then all
	/// should pass through.
	/// </summary>
	[PBFunction("of_checkforenabledmodules", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_checkforenabledmodules() {
		// 1 is returned unconditionally, and none of the ib_moduleavailable_ flags is read.
		return new PBInt(1);
	}

	/// <summary>
	/// Checks whether the named module is available on the license.  Returns 1 if it is, 0 if it is not and -1 if the module name is not recognised.
	/// </summary>
	[PBFunction("of_checkifmodulevalid", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_checkifmodulevalid(PBString as_modulename) {
		// returnvalue starts at the PBInt default and is always overwritten before the return,
		// either by a matching branch or by -1.
		PBInt returnvalue;
		returnvalue = PBInt.DefaultValue;
		PBString ls_modulename = null;
		ls_modulename = as_modulename;
		// The do...while(false) block works like a switch. The first exact match sets the result
		// and breaks out, and a name that matches nothing falls through to -1. For example,
		// "telephony" with ib_moduleavailable_telephony true returns 1, and "payroll" returns -1.
		do {
			if (ls_modulename == new PBString("contact_manager")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_generalcontactmanagement);
				break;
			}
			if (ls_modulename == new PBString("contact_manager_b2b")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_b2bcontact);
				break;
			}
			if (ls_modulename == new PBString("contact_manager_b2c")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_b2ccontact);
				break;
			}
			if (ls_modulename == new PBString("telephony")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_telephony);
				break;
			}
			if (ls_modulename == new PBString("document_manager")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_documentmanager);
				break;
			}
			// Two names share the campaign flag. The single | evaluates both comparisons, but the
			// result is the same as with ||.
			if (ls_modulename == new PBString("marketing_campaign") | ls_modulename == new PBString("campaign_manager")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_campaignmanager);
				break;
			}
			if (ls_modulename == new PBString("sledger")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_salesledgerintegration);
				break;
			}
			if (ls_modulename == new PBString("sales_history")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_saleshistory);
				break;
			}
			if (ls_modulename == new PBString("pledger")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_purchaseledgerintegration);
				break;
			}
			if (ls_modulename == new PBString("purchase_history")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_purchasehistory);
				break;
			}
			// "proditem" and "prodcatg" both map to the products and pricing flag.
			if (ls_modulename == new PBString("proditem") | ls_modulename == new PBString("prodcatg")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_productsandpricing);
				break;
			}
			if (ls_modulename == new PBString("sales_cycle")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_salesleadtracker);
				break;
			}
			if (ls_modulename == new PBString("quotation_engine")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_quotationengine);
				break;
			}
			if (ls_modulename == new PBString("quotation_sop")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_salesorderprocessing);
				break;
			}
			if (ls_modulename == new PBString("problem_tracker")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_problemtracker);
				break;
			}
			if (ls_modulename == new PBString("problem_infobase")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_infobasesearching);
				break;
			}
			if (ls_modulename == new PBString("problem_analysis")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_problemanalysismatrix);
				break;
			}
			if (ls_modulename == new PBString("problem_contracts")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_servicecontracts);
				break;
			}
			if (ls_modulename == new PBString("relationships")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_advancedrelationships);
				break;
			}
			if (ls_modulename == new PBString("screen_editor")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_screencustomiser);
				break;
			}
			if (ls_modulename == new PBString("data_tunnel")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_rtdt);
				break;
			}
			if (ls_modulename == new PBString("xml_api")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_xmlapi);
				break;
			}
			if (ls_modulename == new PBString("reporter")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_reportwriter);
				break;
			}
			if (ls_modulename == new PBString("inventory_register")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_inventory);
				break;
			}
			if (ls_modulename == new PBString("events_and_training_manager")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_eventsandtrainingmanager);
				break;
			}
			// "job" is recognised here, but of_getequivalentusedvalue has no bit for
			// ib_moduleavailable_job.
			if (ls_modulename == new PBString("job")) {
				returnvalue = this.of_convertboolto1or0(this.ib_moduleavailable_job);
				break;
			}
			// This line runs only when no branch above matched and broke out.
			returnvalue = new PBInt(- 1);
		} while (false);
		return returnvalue;
	}

	/// <summary>
	/// Generates the equivalent used value to pass back to the client to indicate which modules are in use.
	/// </summary>
	[PBFunction("of_getequivalentusedvalue", new string[] {  }, PBModifier.Protected, PBFunctionType.Function)]
	public virtual PBLongLong of_getequivalentusedvalue() {
		// Each flag is turned into 0 or 1 and multiplied by a power of two, so every module sets
		// its own bit. Bits 0 to 22 follow the order of of_checkifmodulevalid. Inventory is at bit
		// 39, bit 40 is always 0, and events and training is at bit 41. Bits 23 to 38 are never
		// set. For example, contact manager plus telephony plus inventory gives 1 + 8 +
		// 549755813888 = 549755813897. The largest possible sum stays below 2^42, so it fits in a
		// long long.
		PBLongLong ll_module;
		ll_module = PBLongLong.DefaultValue;
		//2^0 = 1, contact_manager
		ll_module = (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_generalcontactmanagement) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(0)));
		//2^1 = 2, contact_manager_b2b
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_b2bcontact) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(1)));
		//2^2 = 4, contact_manager_b2c
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_b2ccontact) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(2)));
		//  2^3 = 8, telephony
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_telephony) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(3)));
		//2^4 = 16, document_manager
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_documentmanager) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(4)));
		//2^5 = 32, marketing_campaign
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_campaignmanager) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(5)));
		//2^6 = 64, sledger
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_salesledgerintegration) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(6)));
		//2^7 = 128, sales_history
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_saleshistory) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(7)));
		//2^8 = 256, pledger
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_purchaseledgerintegration) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(8)));
		//2^9 = 512, purchase_history
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_purchasehistory) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(9)));
		//2^10 = 1024, proditem, prodcatg
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_productsandpricing) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(10)));
		//2^11 = 2048, sales_cycle
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_salesleadtracker) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(11)));
		//2^12 = 4096, quotation_engine
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_quotationengine) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(12)));
		//2^13 = 8192, quotation_sop
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_salesorderprocessing) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(13)));
		//2^14 = 16384, problem_tracker
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_problemtracker) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(14)));
		//2^15 = 32768, problem_infobase
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_infobasesearching) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(15)));
		//2^16 = 65536, problem_analysis
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_problemanalysismatrix) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(16)));
		//2^17 = 131072, problem_contracts
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_servicecontracts) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(17)));
		//2^18 = 262144, relationships
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_advancedrelationships) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(18)));
		//2^19 = 524288, screen_editor
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_screencustomiser) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(19)));
		//2^20 = 1048576, data_tunnel
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_rtdt) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(20)));
		//2^21 = 2097152, XML_API
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_xmlapi) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(21)));
		//2^22 = 4194304, reporter   
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_reportwriter) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(22)));
		//2^39 = 549755813888, inventory_register    
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_inventory) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(39)));
		//2^40 = 1099511627776, unused
		ll_module += (PBLongLong)this.of_convertboolto1or0(new PBBoolean(false)) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(40)));
		//2^41 = 2199023255552, events_and_training_manager   
		ll_module += (PBLongLong)this.of_convertboolto1or0(this.ib_moduleavailable_eventsandtrainingmanager) * (PBLongLong)PBSystemFunctions.Pow(new PBInt(2), PBSystemFunctions.LongLong(new PBInt(41)));
		// Because the bits never overlap, the sum is the same as OR-ing the bits together, and a
		// caller can test any bit alone.
		return ll_module;
	}

	/// <summary>
	/// Determines the number of available mobile licenses by comparing the number of configured mobile users, from of_getnumconfiguredmobileusers, with the number of mobile users on the license.
	/// </summary>
	[PBFunction("of_getnumavailmobilelicenses", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_getnumavailmobilelicenses() {
		// Configured mobile users are subtracted from the licensed mobile count. For example, 10
		// licensed and 7 configured gives 3, and 10 licensed and 12 configured gives -2. The
		// result is not clamped at zero.
		c__n_tr ln_systemconnection;
		PBLong ll_numinuse;
		c__n_internal_dbuserinfo ln_userinfo;
		PBLong ll_mobileleft;
		ln_systemconnection = base.getappobj().getconnectionmanager().getsystemconnection();
		ll_numinuse = PBLong.DefaultValue;
		// A user-info object counts the configured mobile users through the system connection,
		// which is passed by reference.
		ln_userinfo = (c__n_internal_dbuserinfo)base.CreateInstance(typeof(c__n_internal_dbuserinfo));
		ll_numinuse = ln_userinfo.of_getnumconfiguredmobileusers(ref ln_systemconnection);
		// il_nummobileusers is the same field that of_updatelicensetable writes to
		// numbermobileusers.
		ll_mobileleft = this.il_nummobileusers - ll_numinuse;
		return ll_mobileleft;
	}

	/// <summary>
	/// The stored expiry date is returned as held, with no database read.
	/// </summary>
	[PBFunction("of_getexpirydate", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBDate of_getexpirydate() {
		return this.id_expirydate;
	}

	/// <summary>
	/// The temporary expiry date is returned from the field, and no check is made here against the
	/// current date.
	/// </summary>
	[PBFunction("of_gettempexpirydate", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBDate of_gettempexpirydate() {
		return this.id_tempexpirydate;
	}

	/// <summary>
	/// The stored edition number is returned unchanged.
	/// </summary>
	[PBFunction("of_getproductedition", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_getproductedition() {
		return this.ii_edition;
	}

	/// <summary>
	/// This is the licensed network user count, the same field written to numbernetworkusers. It is
	/// not reduced by users in use.
	/// </summary>
	[PBFunction("of_gettotalnumnetworklicenses", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_gettotalnumnetworklicenses() {
		return this.il_numnetworkusers;
	}

	/// <summary>
	/// This is the licensed mobile total. of_getnumavailmobilelicenses subtracts configured users
	/// from this same field.
	/// </summary>
	[PBFunction("of_gettotalnummobilelicenses", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong of_gettotalnummobilelicenses() {
		return this.il_nummobileusers;
	}
}
