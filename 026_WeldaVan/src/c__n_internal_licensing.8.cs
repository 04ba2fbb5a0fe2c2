/*
 * Checks a license key by reading its encoded fields, rebuilding a hash from those fields plus
 * hashed machine, login and database identity values, and comparing that hash with the rest of the
 * key. A failover key stored in the license table is tried when the main key fails to parse or
 * match. The code can also write a license application file of those identity values, build a hash
 * of the opco codes and their created dates, and test for users with an mme id. The retrieve calls
 * fill instance fields (edition, user counts, expiry dates, verification flags) that the hash and
 * the later availability and expiry checks read, so those calls must run first.
 */
using System;
using Sybase.PowerBuilder;
using Win = Sybase.PowerBuilder.Win;
using DB = Sybase.PowerBuilder.DB;

internal partial class c__n_internal_licensing : c__n_internalobject
{
    #region of_validatelicensekeystring
	
	/// <summary>
	/// Returns -1 if any field fails to parse, the hash differs or the customer id differs; -8 if
	/// the modules table update fails; -5 if there are no network licenses and -9 on a negative
	/// count; -6 on a negative mobile count. Otherwise it returns an expiry status: with no temp
	/// expiry, 1 (valid), 0 (lapsed by less than 30 days) or -2; with a temp expiry, 2, -3 (10 days
	/// or fewer left) or -4 (expired).
	/// </summary>
	[PBFunction("of_validatelicensekeystring", new string[] {
		"string",
		"boolean"}, PBModifier.Protected, PBFunctionType.User)]
	public virtual PBInt of_validatelicensekeystring(PBString as_licensekey, PBBoolean ab_updatedatabase)
	{
		PBInt li_return = PBInt.DefaultValue;
		PBString ls_licensekey = PBString.DefaultValue;
		PBLong ll_return = PBLong.DefaultValue;
		PBString ls_networkverificationinfo = PBString.DefaultValue;
		PBString ls_driveverificationinfo = PBString.DefaultValue;
		PBString ls_editioninfo = PBString.DefaultValue;
		PBString ls_networkusersinfo = PBString.DefaultValue;
		PBString ls_mobileusersinfo = PBString.DefaultValue;
		PBString ls_ecrmusersinfo = PBString.DefaultValue;
		PBString ls_pocketusersinfo = PBString.DefaultValue;
		PBString ls_licensedmodules = PBString.DefaultValue;
		PBString ls_expirydateinfoone = PBString.DefaultValue;
		PBString ls_expirydateinfotwo = PBString.DefaultValue;
		PBString ls_expirydateinfothree = PBString.DefaultValue;
		PBString ls_expirydateinfofour = PBString.DefaultValue;
		PBString ls_expirydateinfofive = PBString.DefaultValue;
		PBString ls_expirydateinfosix = PBString.DefaultValue;
		PBString ls_expirydateinfoseven = PBString.DefaultValue;
		PBString ls_tempexpirydateinfoone = PBString.DefaultValue;
		PBString ls_tempexpirydateinfotwo = PBString.DefaultValue;
		PBString ls_tempexpirydateinfothree = PBString.DefaultValue;
		PBString ls_tempexpirydateinfofour = PBString.DefaultValue;
		PBString ls_tempexpirydateinfofive = PBString.DefaultValue;
		PBString ls_tempexpirydateinfosix = PBString.DefaultValue;
		PBString ls_tempexpirydateinfoseven = PBString.DefaultValue;
		PBString ls_customerverificationinfo = PBString.DefaultValue;
		PBString ls_expirydateverificationinfo = PBString.DefaultValue;
		PBString ls_tempexpirydateverificationinfo = PBString.DefaultValue;
		PBString ls_mergehashingkey = PBString.DefaultValue;
		PBString ls_mergedauthenticationkey = PBString.DefaultValue;
		PBString ls_hashedmacindex = PBString.DefaultValue;
		PBString ls_hasheddiskindex = PBString.DefaultValue;
		PBString ls_hashedprocessorindex = PBString.DefaultValue;
		PBString ls_hashedserveridentification = PBString.DefaultValue;
		PBString ls_hashedrequestindex = PBString.DefaultValue;
		PBString ls_hashedlogindetailsindex = PBString.DefaultValue;
		PBString ls_hashedopcolettersanddatesindex = PBString.DefaultValue;
		PBString ls_hashedwindowsproductidindex = PBString.DefaultValue;
		PBString ls_hasheddbhostname = PBString.DefaultValue;
		PBString ls_encryptednetworkinfoindex = PBString.DefaultValue;
		PBLong ll_customerid = PBLong.DefaultValue;
		PBLong ll_licensekeycustomerid = PBLong.DefaultValue;
		
		// The raw key, dashes included, is kept in the instance field; only the local copy is
		// stripped.
		is_licensekey = as_licensekey;
		
		ls_licensekey = is_licensekey;
		
		// Every later extraction and the final comparison work on this dash-free copy.
		ls_licensekey = this.of_removedashcharactersfromkey(ls_licensekey);
		
		// Each retrieve call writes a parsed value into an instance field through ref, and the
		// characters it read into a local. Those characters go into the hash input. Any negative
		// result ends the method with -1, the same code as a hash mismatch, so callers can't tell
		// the two apart.
		ll_return = this.of_retrieveusenetworkverificationfromkey(ls_licensekey, ref ib_usingnetworkverification, ref ls_networkverificationinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrieveusedrivecverificationfromkey(ls_licensekey, ref ib_usingdriveverification, ref ls_driveverificationinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrieveeditionfromkey(ls_licensekey, ref ii_edition, ref ls_editioninfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievenumnetworkusersfromkey(ls_licensekey, ref il_numnetworkusers, ref ls_networkusersinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievenummobileusersfromkey(ls_licensekey, ref il_nummobileusers, ref ls_mobileusersinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievenumecrmusersfromkey(ls_licensekey, ref il_numecrmusers, ref ls_ecrmusersinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievenumpocketusersfromkey(ls_licensekey, ref il_numpdausers, ref ls_pocketusersinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		// Licensed modules set no instance field here. The string goes into the hash input twice.
		ll_return = this.of_retrievelicensedmodulesfromkey(ls_licensekey, ref ls_licensedmodules);
		if (ll_return < 0)
		{
			return -1;
		}
		
		// The expiry date comes back as a date plus seven separate info pieces, which are joined
		// below in a fixed order.
		ll_return = this.of_retrieveexpirydatefromkey(ls_licensekey, ref id_expirydate, ref ls_expirydateinfoone, ref ls_expirydateinfotwo, ref ls_expirydateinfothree, ref ls_expirydateinfofour, ref ls_expirydateinfofive, ref ls_expirydateinfosix, ref ls_expirydateinfoseven);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievetempexpirydatefromkey(ls_licensekey, ref id_tempexpirydate, ref ls_tempexpirydateinfoone, ref ls_tempexpirydateinfotwo, ref ls_tempexpirydateinfothree, ref ls_tempexpirydateinfofour, ref ls_tempexpirydateinfofive, ref ls_tempexpirydateinfosix, ref ls_tempexpirydateinfoseven);
		if (ll_return < 0)
		{
			return -1;
		}
		
		ll_return = this.of_retrievecustomeridfromkey(ls_licensekey, ref ll_licensekeycustomerid, ref ls_customerverificationinfo);
		if (ll_return < 0)
		{
			return -1;
		}
		
		// The pieces are joined in the order five, six, seven, three, four, one, two. The temp
		// expiry uses the same order. Any other order gives a different hash, and the key stops
		// matching.
		ls_expirydateverificationinfo = ls_expirydateinfofive + ls_expirydateinfosix + ls_expirydateinfoseven + ls_expirydateinfothree + ls_expirydateinfofour + ls_expirydateinfoone + ls_expirydateinfotwo;
		ls_tempexpirydateverificationinfo = ls_tempexpirydateinfofive + ls_tempexpirydateinfosix + ls_tempexpirydateinfoseven + ls_tempexpirydateinfothree + ls_tempexpirydateinfofour + ls_tempexpirydateinfoone + ls_tempexpirydateinfotwo;
		
		// This is the customer id the system holds. It is later compared with the one read from
		// the key.
		ll_customerid = this.of_getcustomerid();
		
		// These identity values are all appended to the hash input, so a change in any one of them
		// makes the comparison fail.
		ls_hashedrequestindex = this.of_gethashedcurrentrequest();
		ls_hashedopcolettersanddatesindex = this.of_gethashedopcolettersanddates();
		ls_hashedlogindetailsindex = this.of_gethashedlogindetails();
		ls_hashedserveridentification = this.of_gethashedserverplatform();
		ls_hashedprocessorindex = this.of_gethashedprocessordetailsfromdb();
		ls_hashedwindowsproductidindex = this.of_gethashedwindowsproductidfromdb();
		ls_hashedmacindex = this.of_gethashedmoboserialnofromdb();
		ls_hasheddiskindex = this.of_gethasheddiskserialnofromdb();
		ls_encryptednetworkinfoindex = this.of_getencryptednetworkinfo();
		ls_hasheddbhostname = this.of_gethasheddbhostname();
		
		ls_mergehashingkey = "jmmapox32185FhvX.SSeqkfX";
		
		// This flag was set by the drive verification retrieve call above. The disk segment is
		// added only when the key asks for it.
		if (ib_usingdriveverification)
		{
			ls_mergehashingkey += ls_hasheddiskindex + "0pxcVVV";
		}
		
		ls_mergehashingkey += ls_hashedlogindetailsindex + ls_hashedserveridentification + "D3d1Hdeh@gMdot-c55sAHI" + ls_hashedprocessorindex + "6l...qdfasweq" + ls_hashedopcolettersanddatesindex + "opSas" + ls_hashedwindowsproductidindex + "JHART4AScxzRzz";
		
		// The network segment is likewise added only when the key's network verification flag is
		// set.
		if (ib_usingnetworkverification)
		{
			ls_mergehashingkey += ls_encryptednetworkinfoindex + "iirwiitfW7";
		}
		
		// Counts are converted with String(), dates are formatted as yyyy-mm-dd, and flags go
		// through of_convertbooleantovbstring. The MAC hash appears twice here, and the processor
		// hash appears both here and in the segment above. The exact order and repetition are part
		// of the hash input, so reordering breaks every existing key.
		ls_mergehashingkey += PBSystemFunctions.String(il_numnetworkusers) + ls_networkusersinfo + "75sdf0-iuHVpWEEQXxybdf" + ls_hasheddbhostname + PBSystemFunctions.String(id_expirydate, "yyyy-mm-dd") + "9kjsdfpIGxcvGesad" + PBSystemFunctions.String(il_numecrmusers) + "9sdfpqrk" + this.of_convertbooleantovbstring(ib_usingnetworkverification) + "10374" + ls_editioninfo + "ofbvnw" + ls_licensedmodules + ls_hashedrequestindex + "BGFG7in3daq6vx" + ls_tempexpirydateverificationinfo + "lsfb" + PBSystemFunctions.String(il_numpdausers) + ls_mobileusersinfo + ls_driveverificationinfo + "88mdel7rl39lm129ukINw" + this.of_convertbooleantovbstring(ib_usingdriveverification) + PBSystemFunctions.String(il_nummobileusers) + "eistbEaH" + PBSystemFunctions.String(ii_edition) + "edi8m0qhaso" + ls_networkverificationinfo + PBSystemFunctions.String(id_tempexpirydate, "yyyy-mm-dd") + ls_ecrmusersinfo + "hfxbquxiopa.rj.Ds.nDS" + ls_licensedmodules + "V" + ls_expirydateverificationinfo + "99fxc3asd" + ls_pocketusersinfo + "aiahlh33" + ls_hashedmacindex + ls_hashedmacindex + "KvdeVaSpiBd65u12s2342T613Y" + ls_hashedprocessorindex + "0mxcnvkjhsdfSFOTB" + PBSystemFunctions.String(ll_customerid) + "qQmol2ml2m3";
		
		ls_mergedauthenticationkey = this.of_hashwithwinapi(ls_mergehashingkey);
		
		// Once the info characters are removed and letters are substituted, the remaining key must
		// equal the computed hash exactly, character for character.
		ls_licensekey = this.of_removeinfocharsfromkey(ls_licensekey);
		ls_licensekey = this.of_substitutelettersfornumbers(ls_licensekey);
		
		if (ls_licensekey != ls_mergedauthenticationkey)
		{
			return -1;
		}
		
		// A key whose hash matches is still rejected if it was issued for another customer id.
		if (ll_customerid != ll_licensekeycustomerid)
		{
			return -1;
		}
		
		if (ab_updatedatabase)
		{
			// The result of the license table update is ignored. When the modules update then
			// fails with -8, the license table has already been written.
			this.of_updatelicensetable();
		}
		
		if (ab_updatedatabase && this.of_updatemodulestable() == -1)
		{
			return -8;
		}
		
		// Enabled modules are checked after any table updates, so they reflect the newly stored
		// state.
		this.of_checkforenabledmodules();
		
		ll_return = this.of_getnumavailnetworklicenses();
		
		// Zero available network licenses gives -5, and a negative result gives -9. Mobile
		// licenses below are rejected only when negative, so zero is allowed.
		if (ll_return == 0)
		{
			return -5;
		}
		else if (ll_return < 0)
		{
			return -9;
		}
		
		ll_return = this.of_getnumavailmobilelicenses();
		
		if (ll_return < 0)
		{
			return -6;
		}
		
		ll_return = this.of_getdaystotemplicenseexpiry();
		
		// -999999999 is the value that means no temp expiry, and the main expiry is used instead.
		// For example, -45 days gives -2, -10 gives 0 and 5 gives 1.
		if (ll_return == -999999999)
		{
			ll_return = this.of_getdaystolicenseexpiry();
			
			if (ll_return <= -30)
			{
				li_return = -2;
			}
			else if (ll_return <= 0)
			{
				li_return = 0;
			}
			else
			{
				li_return = 1;
			}
		}
		else
		{
			// With a temp expiry, 0 or fewer days gives -4, 1 to 10 days gives -3 and 11 or more
			// gives 2.
			if (ll_return <= 0)
			{
				li_return = -4;
			}
			else if (ll_return <= 10)
			{
				li_return = -3;
			}
			else
			{
				li_return = 2;
			}
		}
		
		return li_return;
		
	}
	#endregion
	
	#region of_checkiffailoverlicensingenabled
	
	[PBFunction("of_checkiffailoverlicensingenabled", new string[] {}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBBoolean of_checkiffailoverlicensingenabled()
	{
		PBString ls_value = PBString.DefaultValue;
		
		// Only the exact string "1" turns failover on. An empty or any other value counts as off.
		ls_value = this.getappobj().getsystemoption("enable failover licence key");
		if (ls_value == "1")
		{
			return true;
		}
		
		return false;
		
	}
	#endregion
	
	#region of_getfailoverlicensekey
	
	/// <summary>
	/// Reads the failoverkey column from the license table; the select has no WHERE clause. If the
	/// connection check fails, the select is run again until it passes.
	/// </summary>
	[PBFunction("of_getfailoverlicensekey", new string[] {}, PBModifier.Protected, PBFunctionType.User)]
	public virtual PBString of_getfailoverlicensekey()
	{
		c__n_tr n_tr_system = null;
		PBString ls_licensekey = PBString.DefaultValue;
		n_tr_system = this.getappobj().getconnectionmanager().getsystemconnection();
		
		do
		{
			// The output array is rebuilt on each pass, so a retried select starts from the last
			// value read.
			IPBValue[] lv_outputs = new IPBValue[] { ls_licensekey};
			DB.PBSQL.Select(((PBSessionBase)Win.PBSession.CurrentSession).RTThis, new DB.DBStatement(new DB.DBStatement(new String[] { "select \"failoverkey\"  from \"dba\".\"license\" "},  null), new DB.DBOutputVarInfo[] { new DB.DBOutputVarInfo(false) }), null, lv_outputs, new PBDataType[] {PBDataType.String},  n_tr_system);
			ls_licensekey = (PBString)lv_outputs[0];
			  
		} while (!c__f_validateconnection.f_validateconnection(n_tr_system));
		
		return ls_licensekey;
	}
	#endregion
	
	#region of_validatelicensekey
	
	/// <summary>
	/// Entry point for validation. It returns the same codes as of_validatelicensekeystring, plus
	/// -1 when storing system info fails. It reports through the ref argument whether the failover
	/// key was used.
	/// </summary>
	[PBFunction("of_validatelicensekey", new string[] {
		"boolean",
		"ref boolean"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt of_validatelicensekey(PBBoolean ab_updatedatabase, ref PBBoolean ab_isusingfailoverkey)
	{
		PBInt li_return = PBInt.DefaultValue;
		PBString ls_licensekey = PBString.DefaultValue;
		
		// The flag is cleared first, so callers see false unless the failover path was taken.
		ab_isusingfailoverkey = false;
		
		if (ab_updatedatabase)
		{
			// System info is stored before validation so the database-backed identity values read
			// during hashing are current. A failure here returns -1, the same as an invalid key.
			if (this.of_retrieveandstoresysteminfo() == -1)
			{
				return -1;
			}
		}
		
		ls_licensekey = this.of_getlicensekey();
		
		li_return = this.of_validatelicensekeystring(ls_licensekey, ab_updatedatabase);
		
		// Only -1 triggers failover. License-count and expiry codes such as -5 or -2 are returned
		// as they are. The flag stays true even if the failover key also fails.
		if (li_return == -1)
		{
			if (this.of_checkiffailoverlicensingenabled())
			{
				ab_isusingfailoverkey = true;
				
				ls_licensekey = this.of_getfailoverlicensekey();
				
				li_return = this.of_validatelicensekeystring(ls_licensekey, ab_updatedatabase);
			}
		}
		
		return li_return;
	}
	#endregion
	
	#region of_updatefailoverkeyinlicensetable
	
	/// <summary>
	/// Writes the given key into failoverkey. The update has no WHERE clause, so it sets every row
	/// of the license table. It returns 1 on commit and -1 after a rollback.
	/// </summary>
	[PBFunction("of_updatefailoverkeyinlicensetable", new string[] {
		"string"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt of_updatefailoverkeyinlicensetable(PBString as_failoverkey)
	{
		c__n_tr n_tr_system = null;
		n_tr_system = this.getappobj().getconnectionmanager().getsystemconnection();
		
		do
		{
			DB.PBSQL.Update(((PBSessionBase)Win.PBSession.CurrentSession).RTThis, new DB.DBStatement(new String[] { "update \"dba\".\"license\" SET \"license\".\"failoverkey\" = ", "    "},  new IPBValue[] { as_failoverkey}), new IPBValue[] { as_failoverkey},  n_tr_system);
			 
		} while (!c__f_validateconnection.f_validateconnection(n_tr_system));
		
		// SQLCode is checked only after the loop, so it reflects the last attempt.
		if (n_tr_system.SQLCode != 0)
		{
			n_tr_system.of_rollback();
			return -1;
		}
		else
		{
			n_tr_system.of_commit();
		}
		
		return 1;
	}
	#endregion
	
	#region of_createlicenseapplicationfile
	
	/// <summary>
	/// Returns -2 or -3 when the first-login update returns -1 or another negative value, and -1
	/// when advancing the next request time fails. Otherwise it returns 1 after writing fourteen
	/// lines, one value per line in the order below.
	/// </summary>
	[PBFunction("of_createlicenseapplicationfile", new string[] {
		"string",
		"boolean"}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBInt of_createlicenseapplicationfile(PBString as_filepath, PBBoolean ab_createforfailover)
	{
		PBInt li_return = PBInt.DefaultValue;
		PBLong ll_fileptr = PBLong.DefaultValue;
		
		li_return = this.of_updatedbafirstlogintime();
		
		if (li_return < 0)
		{
			if (li_return == -1)
			{
				return -2;
			}
			else
			{
				return -3;
			}
		}
		
		// A failover file does not advance the next request time. It also writes the current
		// request hash instead of the next one.
		if (!ab_createforfailover)
		{
			if (this.of_updatenextrequestdatetime() == -1)
			{
				return -1;
			}
		}
		
		// Replace mode overwrites any existing file at the path.
		ll_fileptr = PBSystemFunctions.FileOpen(as_filepath, new PBFileModeValue(PBFileMode.LineMode), new PBFileAccessValue(PBFileAccess.Write), new PBFileLockValue(PBFileLock.LockReadWrite), new PBWriteModeValue(PBWriteMode.Replace));
		
		PBSystemFunctions.FileWrite(ll_fileptr, PBSystemFunctions.String(this.of_getcustomerid()));
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedmoboserialno());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedappropriaterequest(ab_createforfailover));
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedprocessordetails());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethasheddiskserialno());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_getencryptednetworkinfo());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_getencrypteddbhostname());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedlogindetails());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedopcolettersanddates());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_getencrypteddiskserialno());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedserverplatform());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethasheddbhostname());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_getencryptedserverplatform());
		PBSystemFunctions.FileWrite(ll_fileptr, this.of_gethashedwindowsproductid());
		
		PBSystemFunctions.FileClose(ll_fileptr);
		
		return 1;
	}
	#endregion
	
	#region of_gethashedappropriaterequest
	
	[PBFunction("of_gethashedappropriaterequest", new string[] {"boolean"}, PBModifier.Protected, PBFunctionType.User)]
	public virtual PBString of_gethashedappropriaterequest(PBBoolean ab_isusingfailover)
	{
		// Failover requests use the current request hash, and normal requests use the next one.
		if (ab_isusingfailover)
		{
			return this.of_gethashedcurrentrequest();
		}
		else
		{
			return this.of_gethashednextrequest();
		}
		
	}
	#endregion
	
	#region of_gethashedopcolettersanddates
	
	[PBFunction("of_gethashedopcolettersanddates", new string[] {}, PBModifier.Public, PBFunctionType.User)]
	public virtual PBString of_gethashedopcolettersanddates()
	{
		c__n_tr n_tr_system = null;
		c__n_ds ds_home = null;
		PBLong ll_rows = PBLong.DefaultValue;
		PBString ls_hashedopcoletters = PBString.DefaultValue;
		PBLong i = PBLong.DefaultValue;
		n_tr_system = this.getappobj().getconnectionmanager().getsystemconnection();
		
		// Created dates are updated before the datastore is read, so the rows hashed below carry
		// them.
		this.of_updateopcocreateddate();
		
		ds_home = (c__n_ds)this.CreateInstance(typeof(c__n_ds));
		
		ds_home.DataObject = "d_admin_homecurrency";
		
		ds_home.SetTransObject(n_tr_system);
		
		ll_rows = ds_home.ue_retrieve();
		
		// Each row adds its opco code, a separator, its formatted created date and an end marker.
		// With zero rows, or a negative retrieve result, only the fixed prefix and suffix are
		// hashed.
		for (i = 1; i <= ll_rows; i += 1)
		{
			
			ls_hashedopcoletters += ds_home.GetItemString(i,"opco_code");
			ls_hashedopcoletters += " .::. ";
			ls_hashedopcoletters += this.of_formatdatetimeasstring(ds_home.GetItemDateTime(i,"created")) + ".*.";
			
		}
		
		return this.of_hashwithwinapi("0hsdfaPBS67dscvjhsas" + ls_hashedopcoletters + "8apgnv83ffhaKhglqq3stxrgpjyt");
	}
	#endregion
	
	#region of_checkemmusercount
	
    [PBFunction("of_checkemmusercount", new string[] {}, PBModifier.Protected, PBFunctionType.User)]
	public virtual PBBoolean of_checkemmusercount()
	{
		c__n_tr n_tr_alias = null;
		PBLong ll_count = PBLong.DefaultValue;
		n_tr_alias = this.getappobj().getconnectionmanager().getsystemconnection();
		
		do
		{
			IPBValue[] lv_outputs = new IPBValue[] { ll_count};
			// The dummy row is counted only if some user has an mme_userid greater than the empty
			// string. So the count is nonzero exactly when at least one such user exists.
			DB.PBSQL.Select(((PBSessionBase)Win.PBSession.CurrentSession).RTThis, new DB.DBStatement(new DB.DBStatement(new String[] { "select count (*) from \"dummy\" WHERE    EXISTS (SELECT \"mme_userid\" FROM \"dba\".\"user\" WHERE \"dba\".\"user\".\"mme_userid\" >'')   "},  null), new DB.DBOutputVarInfo[] { new DB.DBOutputVarInfo(false) }), null, lv_outputs, new PBDataType[] {PBDataType.Long},  n_tr_alias);
			ll_count = (PBLong)lv_outputs[0];
			  
		} while (!c__f_validateconnection.f_validateconnection(n_tr_alias));
		
		if (ll_count > 0)
		{
			return true;
		}
		else
		{
			return false;
		}
		
	}
	#endregion
	


}
