/*
 * Licensing helpers that check for a hosted server and build a hashed system value.
 * of_isonhostedserver sends a time-stamped license string to an OLE verification object and
 * compares its reply with a local hash made by of_hashwithwinapi. The of_getsysupdp variants each
 * read the DBA user's firstlogin on the system connection, retrying until that connection
 * validates. When firstlogin is null they return the fixed of_getsysupdp_old value; otherwise they
 * hash salts with the hashed login details, and the older variants also mix in a customer id.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

// ReSharper disable InconsistentNaming
	internal partial class c__n_internal_licensing : c__n_internalobject
	{
		#region User Methods
		#endregion User Methods

		#region User Events
		#endregion User Events

		#region PB Events
		/// <summary>
		/// Returns true only when the OLE verifier's uppercased answer equals the local uppercased
		/// hash of the same input; any other outcome returns false.
		/// </summary>
		[PBFunction("of_isonhostedserver")]
		public virtual PBBoolean of_isonhostedserver()
		{
			var li_return = PBInt.DefaultValue;
			var lstr_publickey = PBString.DefaultValue;
			var ls_encval = PBString.DefaultValue;
			var ls_hashedvalue = PBString.DefaultValue;
			var ls_chekcsum = PBString.DefaultValue;
			PBOleObject lole_verify = null;
			lole_verify = (PBOleObject) CreateInstance(typeof (PBOleObject));
			

			// A result of 0 means the OLE object was created; any other value skips verification
			// and returns false.
			li_return = lole_verify.connectToNewObject(@"PSHostedVerification.VerificationManager");
			if (li_return == 0)
			{
				lstr_publickey = of_getlicensekey();
				// The license key, today's date and the current time are joined once into
				// ls_encval. Both sides hash this same string, so they see one timestamp even if
				// the clock moves between the calls.
				ls_encval = lstr_publickey + PBSystemFunctions.String((PBAny) PBSystemFunctions.Today()) + PBSystemFunctions.String((PBAny) PBSystemFunctions.Now());

				ls_chekcsum = PBSystemFunctions.Upper((PBString) @lole_verify.__invoke_method(@"verify", new PBUInt((ushort) 1), new PBUnboundedAnyArray(new PBAny[] { (PBAny) ls_encval }), PBBoolean.True));
				// The hash input is salt one, the first 3 characters of ls_encval, salt two, the
				// whole ls_encval, salt three, then its last 6 characters. With ls_encval
				// "ABCDEFGHIJ" the pieces are "ABC", "ABCDEFGHIJ" and "EFGHIJ".
				ls_hashedvalue = PBSystemFunctions.Upper(of_hashwithwinapi(@"<verify-salt-1>" + PBSystemFunctions.Left(ls_encval, 3) + @"<verify-salt-2>" + ls_encval + @"<verify-salt-3>" + PBSystemFunctions.Right(ls_encval, 6)));
				// Both values were passed through Upper, so the case of letters in either hash
				// does not affect the match.
				if (ls_chekcsum == ls_hashedvalue)
				{
					return true;
				}
				return false;
			}
				return false;
		}
		/// <summary>
		/// The current form of the system value, built only from the fixed salts and the hashed
		/// login details.
		/// </summary>
		[PBFunction("of_getsysupdp")]
		public virtual PBString of_getsysupdp()
		{
			var ls_key = PBString.DefaultValue;
			var ls_hashkey = PBString.DefaultValue;
			var ls_int = PBString.DefaultValue;
			var ls_encodeval = PBString.DefaultValue;
			var ldt_firstlogin = PBDateTime.DefaultValue;
		// The select is repeated each time f_validateconnection reports the system connection as
		// invalid, so ldt_firstlogin holds the value read on a validated connection.
		do {
			var lv_firstlogin = new IPBValue[]{ldt_firstlogin};
			PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select ""user"".""firstlogin""  from ""dba"".""user"" WHERE ""user"".""usercode"" ='DBA'    "}, (IPBValue[]) null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, lv_firstlogin, new PBDataType[]{PBDataType.DateTime}, getappobj().getsystemconnection());
			ldt_firstlogin = (PBDateTime) lv_firstlogin[0];
		} while(!c__f_validateconnection.f_validateconnection(getappobj().getsystemconnection()));
			// A null firstlogin for the DBA user returns the fixed of_getsysupdp_old string in
			// place of a hash.
			if (PBSystemFunctions.IsNull((PBAny) ldt_firstlogin)) {
				return of_getsysupdp_old();
			}
			ls_key = @"<key-salt>";
			ls_int = @"<int-salt>";
			
			ls_hashkey = of_gethashedlogindetails();
			// In PowerBuilder a null joined to a string gives null, so a null login hash is
			// replaced with "" to keep the concatenation below usable.
			if (PBSystemFunctions.IsNull((PBAny) ls_hashkey)) {
				ls_hashkey = @"";
			}
			// The hash input is key, login hash, key, login hash, then the int salt twice.
			ls_encodeval = of_hashwithwinapi(ls_key + ls_hashkey + ls_key + ls_hashkey + ls_int + ls_int);
			return ls_encodeval;
		}
		[PBFunction("of_getsysupdp_old")]
		public virtual PBString of_getsysupdp_old()
		{
			//// Return password
			//// Changing this string will cause problems with firstlogin being
			//// unreadable. If changed all users will need to relogin however this
			//// is not the best answer. Therefore after years of use and code changes
			//// It is now using a hardcoded value that should not be changed.
			return @"<default-password>";
		}
		/// <summary>
		/// Like of_getsysupdp, but the customer id from of_getcustomerid is added between the
		/// second login hash and the int salts.
		/// </summary>
		[PBFunction("of_getsysupdp_old2")]
		public virtual PBString of_getsysupdp_old2()
		{
			var ls_key = PBString.DefaultValue;
			var ls_hashkey = PBString.DefaultValue;
			var ls_int = PBString.DefaultValue;
			var ls_ckey = PBString.DefaultValue;
			var ls_encodeval = PBString.DefaultValue;
			var ldt_firstlogin = PBDateTime.DefaultValue;
			setapplication(getappobj());
		do {
			var lv_firstlogin = new IPBValue[]{ldt_firstlogin};
			PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select ""user"".""firstlogin""  from ""dba"".""user"" WHERE ""user"".""usercode"" ='DBA'    "}, (IPBValue[]) null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, lv_firstlogin, new PBDataType[]{PBDataType.DateTime}, getappobj().getsystemconnection());
			ldt_firstlogin = (PBDateTime) lv_firstlogin[0];
		} while(!c__f_validateconnection.f_validateconnection(getappobj().getsystemconnection()));
			if (PBSystemFunctions.IsNull((PBAny) ldt_firstlogin)) {
				return of_getsysupdp_old();
			}
			ls_key = @"<key-salt>";
			ls_int = @"<int-salt>";
			
			// The customer id is turned into a string before the null check, and a null result
			// becomes "".
			ls_hashkey = PBSystemFunctions.String((PBAny) of_getcustomerid());
			if (PBSystemFunctions.IsNull((PBAny) ls_hashkey)) {
				ls_hashkey = @"";
			}
			ls_ckey = of_gethashedlogindetails();
			if (PBSystemFunctions.IsNull((PBAny) ls_ckey)) {
				ls_ckey = @"";
			}
			// Order: key, login hash, key, login hash, customer id, int salt, int salt.
			ls_encodeval = of_hashwithwinapi(ls_key + ls_ckey + ls_key + ls_ckey + ls_hashkey + ls_int + ls_int);
			return ls_encodeval;
		}
		/// <summary>
		/// Same input layout as of_getsysupdp_old2, but the customer id is read straight from
		/// licensestore for publisherid 'Consolidated'.
		/// </summary>
		[PBFunction("of_getsysupdp_old3")]
		public virtual PBString of_getsysupdp_old3()
		{
			var ll_companyid = PBLong.DefaultValue;
			var ls_key = PBString.DefaultValue;
			var ls_hashkey = PBString.DefaultValue;
			var ls_int = PBString.DefaultValue;
			var ls_ckey = PBString.DefaultValue;
			var ls_encodeval = PBString.DefaultValue;
			var ldt_firstlogin = PBDateTime.DefaultValue;
			setapplication(getappobj());
		do {
			var lv_firstlogin = new IPBValue[]{ldt_firstlogin};
			PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select ""user"".""firstlogin""  from ""dba"".""user"" WHERE ""user"".""usercode"" ='DBA'    "}, (IPBValue[]) null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, lv_firstlogin, new PBDataType[]{PBDataType.DateTime}, getappobj().getsystemconnection());
			ldt_firstlogin = (PBDateTime) lv_firstlogin[0];
		} while(!c__f_validateconnection.f_validateconnection(getappobj().getsystemconnection()));
			if (PBSystemFunctions.IsNull((PBAny) ldt_firstlogin)) {
				return of_getsysupdp_old();
			}
			ls_key = @"<key-salt>";
			ls_int = @"<int-salt>";
			 
		// This lookup uses the same retry-until-valid loop as the firstlogin query.
		do {
			var lv_companyid = new IPBValue[]{ll_companyid};
			PBSQL.Select(((PBSessionBase) PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[]{@"select ""licensestore"".""customerid""  from ""dba"".""licensestore""    WHERE ""licensestore"".""publisherid"" ='Consolidated'    "}, (IPBValue[]) null), new DBOutputVarInfo[]{new DBOutputVarInfo(false)}), null, lv_companyid, new PBDataType[]{PBDataType.Long}, getappobj().getsystemconnection());
			ll_companyid = (PBLong) lv_companyid[0];
		} while(!c__f_validateconnection.f_validateconnection(getappobj().getsystemconnection()));
			// A null id adds nothing to the hash; otherwise its decimal text is used.
			if (PBSystemFunctions.IsNull((PBAny) ll_companyid)) {
				ls_hashkey = @"";
			} else {
				ls_hashkey = PBSystemFunctions.String((PBAny) ll_companyid);
			}
			ls_ckey = of_gethashedlogindetails();
			if (PBSystemFunctions.IsNull((PBAny) ls_ckey)) {
				ls_ckey = @"";
			}
			ls_encodeval = of_hashwithwinapi(ls_key + ls_ckey + ls_key + ls_ckey + ls_hashkey + ls_int + ls_int);
			return ls_encodeval;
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
		/// <summary>
		/// Creates the sysinfo and number-base helper objects after the base constructor runs, and
		/// always returns 0.
		/// </summary>
		[PBEvent("constructor")]
		[PBEventToken(PBEventTokens.pbm_constructor)]
		public override PBLong constructor()
		{
			var li_return = PBLong.DefaultValue;
			base.constructor();
			in_sysinfo = (c__n_internal_sysinfo) CreateInstance(typeof (c__n_internal_sysinfo));
			in_baseconvert = (c__n_numberbaseconvert) CreateInstance(typeof (c__n_numberbaseconvert));
			return 0;
		}
		#endregion PB Events
	}

