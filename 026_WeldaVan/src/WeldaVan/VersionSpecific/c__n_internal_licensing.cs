/*
 * Builds and stores a machine fingerprint for licensing, and reads and decodes the license key.
 * Each piece of hardware or platform text is wrapped between fixed prefix and suffix strings and
 * passed through of_hashwithwinapi before it is written to the license table. All database work
 * goes through the application's system connection. Each statement sits in a loop that re-runs it
 * until f_validateconnection accepts the connection. Key decoding works in steps that depend on
 * character positions: dashes are stripped first, then individual positions are removed, and the
 * edition is read from a single fixed position.
 */
using System;
using System.ComponentModel;
using System.Data;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
  internal partial class c__n_internal_licensing : c__n_internalobject {
    [PBFunction(@"of_gethashedmoboserialno", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_gethashedmoboserialno() {
      // The motherboard serial is wrapped in its own prefix and suffix, so the same raw text
      // hashed by another of_gethashed method gives a different result.
      return this.of_hashwithwinapi(new PBString(@"<SALT_MOBO_PREFIX>") + this.in_sysinfo.of_getmoboserialno() + new PBString(@"<SALT_MOBO_SUFFIX>"));
    }

    [PBFunction(@"of_updateopcocreateddate", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual void of_updateopcocreateddate() {
      c__n_tr ltr_connection = null;
      // The update has no extra filter beyond the NULL check, so rows that already have a created
      // value keep it and calling this again changes nothing.
      ltr_connection = this.getappobj().getconnectionmanager().getsystemconnection();
      do {
        Sybase.PowerBuilder.DB.PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[1]{@"update ""dba"".""homecurrency"" SET ""homecurrency"".""created"" = now ()WHERE ""homecurrency"".""created"" IS NULL    "}, null), null, ltr_connection);
      } while (!c__f_validateconnection.f_validateconnection(ltr_connection));
      // The commit is only reached after the loop accepts the connection, so the update is made
      // permanent on the system connection that was validated last.
      ltr_connection.of_commit();
    }

    [PBFunction(@"of_gethashedprocessordetails", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_gethashedprocessordetails() {
      return this.of_hashwithwinapi(new PBString(@"<SALT_PROCESSOR_PREFIX>") + this.in_sysinfo.of_getprocessordetails() + new PBString(@"<SALT_PROCESSOR_SUFFIX>"));
    }

    [PBFunction(@"of_getserverplatform", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_getserverplatform() {
      PBString ls_ret = PBString.DefaultValue;

      c__n_tr ltr_connection = null;
      // The platform comes from the database server's own property query rather than from
      // in_sysinfo, so it describes the server the connection points at, not the local machine.
      ltr_connection = this.getappobj().getconnectionmanager().getsystemconnection();
      do {
        Sybase.PowerBuilder.IPBValue[] lv_outputs = new Sybase.PowerBuilder.IPBValue[1];
        // The output slot is seeded with the empty default, so if the select returns no row the
        // method hands back that default instead of a value.
        lv_outputs[0] = ls_ret;
        Sybase.PowerBuilder.DB.PBSQL.Select(PBSession.CurrentSession.RTThis, new DBStatement(new DBStatement(new string[1]{@"select property ('Platform') from ""sys"".""dummy"" "},null),new DBOutputVarInfo[1] {new DBOutputVarInfo(false)}), null, lv_outputs, new PBDataType[1] {PBDataType.String}, ltr_connection);
        ls_ret = (PBString)lv_outputs[0];
      } while (!c__f_validateconnection.f_validateconnection(ltr_connection));
      return ls_ret;
    }

    [PBFunction(@"of_gethashedserverplatform", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_gethashedserverplatform() {
      // The database platform text goes through the same salt-and-hash pattern as the hardware
      // values, with its own prefix and suffix.
      return this.of_hashwithwinapi(new PBString(@"<SALT_PLATFORM_PREFIX>") + this.of_getserverplatform() + new PBString(@"<SALT_PLATFORM_SUFFIX>"));
    }

    [PBFunction(@"of_gethashedwindowsproductid", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_gethashedwindowsproductid() {
      return this.of_hashwithwinapi(new PBString(@"<SALT_PRODUCTID_PREFIX>") + this.in_sysinfo.of_getwindowsproductid() + new PBString(@"<SALT_PRODUCTID_SUFFIX>"));
    }

    [PBFunction(@"of_getlicensekey", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_getlicensekey() {
      PBString ls_result = PBString.DefaultValue;
      c__n_tr ltr_connection = null;
      ltr_connection = this.getappobj().getconnectionmanager().getsystemconnection();
      do {
        Sybase.PowerBuilder.IPBValue[] lv_outputs = new Sybase.PowerBuilder.IPBValue[1];
        lv_outputs[0] = ls_result;
        // The select reads the licensekey column from the license table with no filter, so the
        // single output value comes from whatever row the query returns.
        Sybase.PowerBuilder.DB.PBSQL.Select(PBSession.CurrentSession.RTThis, new DBStatement(new DBStatement(new string[1]{@"select ""licensekey""  from ""dba"".""license"" "},null),new DBOutputVarInfo[1] {new DBOutputVarInfo(false)}), null, lv_outputs, new PBDataType[1] {PBDataType.String}, ltr_connection);
        ls_result = (PBString)lv_outputs[0];
      } while (!c__f_validateconnection.f_validateconnection(ltr_connection));
      return ls_result;
    }

    [PBFunction(@"of_getnumavailnetworklicenses", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBLong of_getnumavailnetworklicenses() {
      c__n_internal_dbuserinfo lnv_dbuserinfo = null;
      c__n_tr lstr_sqltran = null;
      PBLong ll_count = PBLong.DefaultValue;
      PBLong ll_result = PBLong.DefaultValue;
      lnv_dbuserinfo = (c__n_internal_dbuserinfo)this.CreateInstance(typeof(c__n_internal_dbuserinfo))
                                                    ;
      lstr_sqltran = this.getappobj().getconnectionmanager().getsystemconnection();
      ll_count = lnv_dbuserinfo.of_getnumdistinctpscrmconnections(ref lstr_sqltran);
      // The result is licensed network users minus distinct connections currently counted; for
      // example 10 licensed and 3 connected gives 7, and more connections than licenses gives a
      // negative number.
      ll_result = this.il_numnetworkusers - ll_count;
      return ll_result;
    }

    [PBFunction(@"of_removecharatpoisitioninkey", new string[] {@"string", @"long"}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_removecharatpoisitioninkey(PBString as_key, PBLong al_position) {

      // PowerBuilder positions start at 1, so for "ABCDE" and position 3 this joins Left 2 ("AB")
      // and Mid from 4 ("DE") into "ABDE". A position past the end returns the key unchanged.
      as_key = PBSystemFunctions.Left(as_key, al_position - new PBLong(1)) + PBSystemFunctions.Mid(as_key, al_position + new PBLong(1));
      return as_key;
    }

    [PBFunction(@"of_removedashcharactersfromkey", new string[] {@"string"}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_removedashcharactersfromkey(PBString as_key) {

      // Each step removes one character, which shifts everything after it one place to the left.
      // Because of that, the cut points advance by 7 instead of 8: this line drops original
      // character 8, the next drops original 16 (now at 15), then original 24 (now at 22), and so
      // on up to original 80. The net effect is to remove a separator after every block of seven
      // characters, ten in all.
      as_key = PBSystemFunctions.Left(as_key, new PBInt(7)) + PBSystemFunctions.Mid(as_key, new PBInt(9));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(14)) + PBSystemFunctions.Mid(as_key, new PBInt(16));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(21)) + PBSystemFunctions.Mid(as_key, new PBInt(23));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(28)) + PBSystemFunctions.Mid(as_key, new PBInt(30));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(35)) + PBSystemFunctions.Mid(as_key, new PBInt(37));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(42)) + PBSystemFunctions.Mid(as_key, new PBInt(44));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(49)) + PBSystemFunctions.Mid(as_key, new PBInt(51));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(56)) + PBSystemFunctions.Mid(as_key, new PBInt(58));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(63)) + PBSystemFunctions.Mid(as_key, new PBInt(65));
      as_key = PBSystemFunctions.Left(as_key, new PBInt(70)) + PBSystemFunctions.Mid(as_key, new PBInt(72));
      return as_key;
    }

    [PBFunction(@"of_removeinfocharsfromkey", new string[] {@"string"}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBString of_removeinfocharsfromkey(PBString as_key) {
      // positions are removed from the end of the key towards its start
      int[] li_positions = new int[] {
        78, 76, 73, 72, 70, 69, 66, 64, 63, 61, 60, 57, 56, 55, 54, 53,
        51, 49, 48, 47, 46, 44, 41, 40, 38, 37, 34, 33, 31, 29, 28, 25,
        23, 20, 19, 18, 15, 14, 13, 12, 10, 8, 7, 5, 3, 2
      };
      // Because the list is in descending order, each removal leaves the positions still to come
      // untouched, so every number refers to the same character as in the key that was passed in.
      // When all 46 positions exist, the result is 46 characters shorter.
      for (int li_index = 0; li_index < li_positions.Length; li_index++)
      {
        as_key = this.of_removecharatpoisitioninkey(as_key, new PBLong(li_positions[li_index]));
      }
      return as_key;
    }

    [PBFunction(@"of_retrieveandstoresysteminfo", new string[] {}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBInt of_retrieveandstoresysteminfo() {
      c__n_tr lstr_sqltran = null;
      PBLong ll_dberr = PBLong.DefaultValue;
      PBString ls_hashedinfo = PBString.DefaultValue;

      lstr_sqltran = this.getappobj().getconnectionmanager().getsystemconnection();
      // Only a server machine writes its fingerprint; other machines return 0 without touching the
      // license table.
      if (this.of_isservermachine() == false)
      {
        return new PBInt(0);
      }
      ls_hashedinfo = this.of_gethashedprocessordetails();
      do {
        // None of the four updates has a WHERE clause, so each one writes its hash into that
        // column on every row of the license table.
        Sybase.PowerBuilder.DB.PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[2]{@"update ""dba"".""license"" SET ""license1"" = ",
                                                             @" "}, new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}), new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}, 
                                                            lstr_sqltran);
      } while (!c__f_validateconnection.f_validateconnection(lstr_sqltran));
      // SQLCode is added up after each update, and ll_dberr starts from the default 0. Any nonzero
      // code makes the sum nonzero unless codes of opposite sign cancel, and the four columns are
      // then committed or rolled back together.
      ll_dberr += lstr_sqltran.SQLCode;
      // The order fills columns license1 to license4 with processor details, Windows product id,
      // motherboard serial and disk serial; code that compares these columns relies on this
      // mapping.
      ls_hashedinfo = this.of_gethashedwindowsproductid();
      do {
        Sybase.PowerBuilder.DB.PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[2]{@"update ""dba"".""license"" SET ""license2"" = ",
                                                             @" "}, new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}), new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}, 
                                                            lstr_sqltran);
      } while (!c__f_validateconnection.f_validateconnection(lstr_sqltran));
      ll_dberr += lstr_sqltran.SQLCode;
      ls_hashedinfo = this.of_gethashedmoboserialno();
      do {
        Sybase.PowerBuilder.DB.PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[2]{@"update ""dba"".""license"" SET ""license3"" = ",
                                                             @" "}, new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}), new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}, 
                                                            lstr_sqltran);
      } while (!c__f_validateconnection.f_validateconnection(lstr_sqltran));
      ll_dberr += lstr_sqltran.SQLCode;
      ls_hashedinfo = this.of_gethasheddiskserialno();
      do {
        Sybase.PowerBuilder.DB.PBSQL.Update(PBSession.CurrentSession.RTThis, new DBStatement(new string[2]{@"update ""dba"".""license"" SET ""license4"" = ",
                                                             @" "}, new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}), new Sybase.PowerBuilder.IPBValue[1] {ls_hashedinfo}, 
                                                            lstr_sqltran);
      } while (!c__f_validateconnection.f_validateconnection(lstr_sqltran));
      ll_dberr += lstr_sqltran.SQLCode;
      // The return code is -1 after a rollback, 1 after a commit, and 0 from the early return for
      // machines that are not servers.
      if (ll_dberr != new PBLong(0))
      {
        lstr_sqltran.of_rollback();
        return new PBInt(-1);
      }
      lstr_sqltran.of_commit();
      return new PBInt(1);
    }

    [PBFunction(@"of_retrieveeditionfromkey", new string[] {@"string", @"ref integer", @"ref string"}, PBModifier.Protected, PBFunctionType.Function)]
    public virtual PBLong of_retrieveeditionfromkey(PBString as_key, ref PBInt ai_edition, ref PBString as_edition) {

      // The edition letter is character 20 of the key string as it is passed in, so callers must
      // pass the key in the form this offset expects.
      as_edition = PBSystemFunctions.Mid(as_key, new PBInt(20), new PBInt(1));
      if (as_edition == new PBString("B")) {
        ai_edition = new PBInt(0);
      } else if (as_edition == new PBString("U")) {
        ai_edition = new PBInt(1);
      } else if (as_edition == new PBString("L")) {
        ai_edition = new PBInt(2);
      } else if (as_edition == new PBString("V")) {
        ai_edition = new PBInt(3);
      } else if (as_edition == new PBString("N")) {
        ai_edition = new PBInt(4);
      } else if (as_edition == new PBString("F")) {
        ai_edition = new PBInt(5);
      } else if (as_edition == new PBString("A")) {
        ai_edition = new PBInt(6);
      } else {
        // For an unknown letter the method returns -1 and leaves ai_edition unchanged, but
        // as_edition has already been set to that letter.
        return new PBLong(-1);
      }
      // A recognised letter maps to a number from 0 to 6, from B=0 through U, L, V, N and F to
      // A=6, and the method returns 0.
      return new PBLong(0);
    }
  }

