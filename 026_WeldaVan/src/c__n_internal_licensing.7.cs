/*
 * Implements license checks against the system database connection. Every statement runs inside a
 * do-while that repeats it until c__f_validateconnection.f_validateconnection accepts the
 * connection. The checks count licensed customers, read four stored license columns, move a
 * customer's pending renewal request into the current slot, and stamp the DBA user's first login.
 * of_createlicensecheckfile then gathers this class's getters in a fixed order and writes one
 * value per line to a file.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Sybase.PowerBuilder;

internal partial class c__n_internal_licensing : c__n_internalobject
{
	/// <summary>
	/// Returns the il_numecrmusers field as it stands; nothing in these methods assigns it, so the
	/// value is whatever was stored there earlier.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_gettotalnumecrmlicenses", new string[] {}, PBModifier.Default, PBFunctionType.Public)]
	public virtual PBLong of_gettotalnumecrmlicenses()
	{
		/* return value of type PBLong*/
		return il_numecrmusers;
	}
	/// <summary>
	/// Counts license rows whose licensekey is not null. It reports true only when that count is
	/// exactly one, so zero rows and two or more rows both give false.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_checkifsystemlicensed", new string[] {}, PBModifier.Default, PBFunctionType.Public)]
	public virtual PBBoolean of_checkifsystemlicensed()
	{
		c__n_tr lds_systemsqlca = null;
		PBLong ll_licensed = new PBLong();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		// The select is repeated each time the connection fails validation, so ll_licensed ends up
		// holding the count from the last attempt.
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ll_licensed)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select count (\"license\".\"customerid\") from \"dba\".\"license\" " +
  "   WHERE \"license\".\"licensekey\" IS NOT NULL" +
  "    " }/*SELECT count (license.customerid)   FROM dba.license     WHERE license.licensekey IS NOT NULL     */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.Long}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			// The count is read back from the output array slot after the call, not from the
			// variable that seeded the array.
			ll_licensed = (PBLong)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));

		// For example, a count of 2 fails this equality test and the method returns false.
		if(ll_licensed == new PBInt(1))
		{
			return new PBBoolean(true);
		}
		else
		{
			return new PBBoolean(false);
		}
	}
	/// <summary>
	/// Promotes the customer's pending renewal request into currentrequest, then clears
	/// nextrequest. Both updates share one transaction, which is committed only after both succeed.
	/// It returns 1 on commit and -1 after a rollback.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_updatecurrentrequestdatetime", new string[] {}, PBModifier.Default, PBFunctionType.Public)]
	public virtual PBInt of_updatecurrentrequestdatetime()
	{
		c__n_tr lds_systemsqlca = null;
		PBLong ll_customerid = new PBLong();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		// The customer id is bound to the placeholder in both updates. The statement text is split
		// in the string array at the point where that value is inserted.
		ll_customerid = of_getcustomerid();
		do
		{
			// This copy must run before the clearing update below; in the reverse order,
			// nextrequest would already be null and nothing would be copied. The IS NOT NULL
			// filter leaves currentrequest untouched when no request is pending.
			Sybase.PowerBuilder.DB.PBSQL.Update(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "update \"dba\".\"licenserenewal\" SET \"licenserenewal\".\"currentrequest\" = " +
  "\"licenserenewal\".\"nextrequest\" WHERE " +
  "   \"licenserenewal\".\"customerid\" = ",
  " AND " +
  "   \"licenserenewal\".\"nextrequest\" IS NOT NULL " }/*UPDATE dba.licenserenewal SET licenserenewal.currentrequest = licenserenewal.nextrequest WHERE    licenserenewal.customerid = :ll_customerid AND    licenserenewal.nextrequest IS NOT NULL */,  new IPBValue[]{((IPBValue)ll_customerid)}), new IPBValue[]{((IPBValue)ll_customerid)}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		// SQLCode here comes from the last attempt of the retry loop. A failure rolls back before
		// the second update runs.
		if(lds_systemsqlca.SQLCode != new PBInt(0))
		{
			lds_systemsqlca.of_rollback();
			return new PBInt(-1);
		}
		do
		{
			// Clears nextrequest for the customer whether or not the first update changed a row.
			Sybase.PowerBuilder.DB.PBSQL.Update(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "update \"dba\".\"licenserenewal\" SET \"licenserenewal\".\"nextrequest\" = NULL " +
  "WHERE " +
  "   \"licenserenewal\".\"customerid\" = ",
  " " }/*UPDATE dba.licenserenewal SET licenserenewal.nextrequest = null  WHERE    licenserenewal.customerid = :ll_customerid      */,  new IPBValue[]{((IPBValue)ll_customerid)}), new IPBValue[]{((IPBValue)ll_customerid)}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		// Rolling back here also undoes the earlier copy into currentrequest, because no commit
		// has happened yet.
		if(lds_systemsqlca.SQLCode != new PBInt(0))
		{
			lds_systemsqlca.of_rollback();
			return new PBInt(-1);
		}
		lds_systemsqlca.of_commit();
		return new PBInt(1);
	}
	/// <summary>
	/// Builds a seven-character customer code by taking single characters from fixed positions of
	/// the key. The positions are taken in the listed order, not ascending order. The code is then
	/// converted to a number with in_baseconvert. Results come back through the two ref parameters,
	/// and the return value is always 0.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_retrievecustomeridfromkey", new string[] {"string", "ref long", "ref string"}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBLong of_retrievecustomeridfromkey(PBString as_key, ref PBLong al_customerid, ref PBString as_customerid)
	{
		// Each Mid call takes one character, so the code's length equals the number of positions
		// that fall inside the key. For example, a key of 60 characters supplies only the
		// characters at positions 18, 49, 29, 12 and 56.
		as_customerid = (PBString)(PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(18), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(49), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(29), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(12), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(70), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(56), (PBLong)new PBInt(1)) + PBSystemFunctions.Mid(as_key, (PBLong)new PBInt(78), (PBLong)new PBInt(1)));
		al_customerid = in_baseconvert.of_convertalphatonumber(as_customerid);
		return (PBLong)new PBInt(0);
	}
	/// <summary>
	/// Reads the license1 column from the license table with no row filter and returns the string
	/// left in the output slot after the retry loop. SQLCode is not examined here.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_gethashedprocessordetailsfromdb", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBString of_gethashedprocessordetailsfromdb()
	{
		c__n_tr lds_systemsqlca = null;
		PBString ls_hashedprocessor = new PBString();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ls_hashedprocessor)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select \"license\".\"license1\"  " +
  "from \"dba\".\"license\" " }/*SELECT license.license1   FROM dba.license */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.String}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			ls_hashedprocessor = (PBString)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		return ls_hashedprocessor;
	}
	/// <summary>
	/// Same pattern as the license1 reader, applied to the license2 column.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_gethashedwindowsproductidfromdb", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBString of_gethashedwindowsproductidfromdb()
	{
		c__n_tr lds_systemsqlca = null;
		PBString ls_hashedwindowsproductid = new PBString();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ls_hashedwindowsproductid)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select \"license\".\"license2\"  " +
  "from \"dba\".\"license\" " }/*SELECT license.license2   FROM dba.license */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.String}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			ls_hashedwindowsproductid = (PBString)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		return ls_hashedwindowsproductid;
	}
	/// <summary>
	/// Same pattern as the license1 reader, applied to the license3 column.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_gethashedmoboserialnofromdb", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBString of_gethashedmoboserialnofromdb()
	{
		c__n_tr lds_systemsqlca = null;
		PBString ls_hashedmoboserialno = new PBString();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ls_hashedmoboserialno)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select \"license\".\"license3\"  " +
  "from \"dba\".\"license\" " }/*SELECT license.license3   FROM dba.license */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.String}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			ls_hashedmoboserialno = (PBString)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		return ls_hashedmoboserialno;
	}
	/// <summary>
	/// Same pattern as the license1 reader, applied to the license4 column.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_gethasheddiskserialnofromdb", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBString of_gethasheddiskserialnofromdb()
	{
		c__n_tr lds_systemsqlca = null;
		PBString ls_diskserialno = new PBString();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ls_diskserialno)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select \"license\".\"license4\"  " +
  "from \"dba\".\"license\" " }/*SELECT license.license4   FROM dba.license */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.String}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			ls_diskserialno = (PBString)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		return ls_diskserialno;
	}
	/// <summary>
	/// Ensures the DBA user has a first-login time. It returns -2 on any SQL error and 0 if a time
	/// is already stored. It returns -1 if the time is null and the application is not
	/// consolidated, and 1 after stamping the time.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_updatedbafirstlogintime", new string[] {}, PBModifier.Private, PBFunctionType.Public)]
	public virtual PBInt of_updatedbafirstlogintime()
	{
		c__n_tr lds_systemsqlca = null;
		PBDateTime ldt_firstlogin = new PBDateTime();

		lds_systemsqlca = getappobj().getconnectionmanager().getsystemconnection();
		do
		{
			IPBValue[] la_output = new IPBValue[]{((IPBValue)ldt_firstlogin)};
			Sybase.PowerBuilder.DB.PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "select \"user\".\"firstlogin\"  " +
  "from \"dba\".\"user\" " +
  "WHERE \"user\".\"usercode\" =" +
  "'DBA'" +
  "    " }/*SELECT user.firstlogin  FROM dba.user WHERE user.usercode ='DBA'      */, (IPBValue[])null), new Sybase.PowerBuilder.DB.DBOutputVarInfo []{new Sybase.PowerBuilder.DB.DBOutputVarInfo(false)}), null, la_output, new PBDataType []{PBDataType.DateTime}, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
			ldt_firstlogin = (PBDateTime)la_output[0];
		} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
		// A failed select returns -2 before the null test, so an error is never taken to mean that
		// no first login exists.
		if(lds_systemsqlca.SQLCode != new PBInt(0))
		{
			return new PBInt(-2);
		}
		// For example, a null firstlogin on a consolidated system leads to the update, and a
		// successful update falls through to the return of 1. A non-null value goes straight to 0.
		if(PBSystemFunctions.IsNull((PBAny)ldt_firstlogin))
		{
			// Only a consolidated application writes the timestamp. Any other application reports
			// -1 and leaves the row as it is.
			if(getappobj().getconsolidated())
			{
				do
				{
					// The database's now() supplies the time, so the stored value comes from the
					// server clock. No commit is issued in this method.
					Sybase.PowerBuilder.DB.PBSQL.Update(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new Sybase.PowerBuilder.DB.DBStatement(new string[] {  "update \"dba\".\"user\" SET \"user\".\"firstlogin\" = now ()" +
  "WHERE \"user\".\"usercode\" =" +
  "'DBA'" +
  "    " }/*UPDATE dba.user SET user.firstlogin =now ()WHERE user.usercode ='DBA'      */, (IPBValue[])null), null, ((Sybase.PowerBuilder.PBTransaction)lds_systemsqlca));
				} while (!((PBBoolean)c__f_validateconnection.f_validateconnection(lds_systemsqlca)));
				if(lds_systemsqlca.SQLCode != new PBInt(0))
				{
					return new PBInt(-2);
				}
			}
			else
			{
				return new PBInt(-1);
			}
		}
		else
		{
			return new PBInt(0);
		}
		return new PBInt(1);
	}
	/// <summary>
	/// Writes a line-mode file that replaces any existing content and is opened with a read-write
	/// lock. It holds 13 lines, and the order of the writes fixes each value's line position.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("of_createlicensecheckfile", new string[] {"string"}, PBModifier.Default, PBFunctionType.Public)]
	public virtual void of_createlicensecheckfile(PBString as_filepath)
	{
		PBLong ll_filenumber = new PBLong();

		ll_filenumber = (PBLong)Sybase.PowerBuilder.PBSystemFunctions.FileOpen(as_filepath, new PBFileModeValue(PBFileMode.LineMode), new PBFileAccessValue(PBFileAccess.Write), new PBFileLockValue(PBFileLock.LockReadWrite), new PBWriteModeValue(PBWriteMode.Replace));
		// The first line is the letter c followed by the customer id as text; for example, id 42
		// gives c42.
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)("c") + Sybase.PowerBuilder.PBSystemFunctions.String((PBAny)of_getcustomerid()));
		// Each later line is the string returned by one getter. Those getters that read the
		// database use the system connection and its retry loop, so the file is written only as
		// fast as those reads complete.
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedmoboserialnofromdb());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedcurrentrequest());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedprocessordetailsfromdb());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethasheddiskserialnofromdb());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_getencryptednetworkinfo());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_getencrypteddbhostname());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedlogindetails());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedopcolettersanddates());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedserverplatform());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethasheddbhostname());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_getencryptedserverplatform());
		Sybase.PowerBuilder.PBSystemFunctions.FileWrite((PBInt)ll_filenumber, (PBString)of_gethashedwindowsproductidfromdb());
		// Closing the file releases the lock taken when it was opened.
		Sybase.PowerBuilder.PBSystemFunctions.FileClose((PBInt)ll_filenumber);
		return ;
	}
}
