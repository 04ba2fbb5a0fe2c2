/*
 * Lists users from the "d_list_user" data object and can grant a database connect login to a user
 * code, returning the generated password.
 */
using System;
using Sybase.PowerBuilder;


[PBGroup("n_intlist_user", PBGroupType.PBOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 usr 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollection("is_maintablename", "company", typeof(PBString))]
internal partial class c__n_intlist_user:c__n_internaldataobj_list {

	[PBFunction("generateuserpassword", new string[] {"string"}, PBModifier.PUBLIC, PBFunctionType.PBEVENT)]
	public virtual PBString generateuserpassword (PBString usercode) {
		PBString	ls_sql;
		PBString	newguid;
		PBLong	ll_row;
		
		// A user code holding a semicolon, a single or double quote, or more than three characters
		// returns an empty string before any SQL is built: "AB" passes, "ABCD" does not.
		if (PBSystemFunctions.Pos(usercode, ";") > 0 | PBSystemFunctions.Pos(usercode, "'") > 0 | PBSystemFunctions.Pos(usercode, "\"") > 0 | PBSystemFunctions.Len(usercode) > 3) {
			//--- sql injection check
			return "";
		}
		
		newguid = System.Guid.NewGuid ().ToString ();
		// A GUID string in the default format is 36 characters, so the 16-character floor only
		// rejects null or blank results.
		if (PBSystemFunctions.IsNull(newguid) | PBSystemFunctions.Len(PBSystemFunctions.Trim(newguid)) < 16) {
			return "";
		}
		
		ls_sql = "GRANT CONNECT TO \"" + usercode + "\" identified by " + "'" + newguid + "'";
		
		// Any non-zero result from of_execute returns an empty string, so callers see the same
		// empty value for a rejected code and a failed grant.
		if (this.io_transactionobject.of_execute(ls_sql) != 0) {
			return "";
		}
		
		return newguid;
	}

	[PBEvent("create")]
	public override void create () {
		base.create ();
	}

	[PBEvent("destroy")]
	public override void destroy () {
		base.destroy ();
	}

	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.PBEID_NAME_CONSTRUCTOR)]
	public override PBLong constructor () {
		PBLong		l_Rc = PBLong.DefaultValue;
		base.constructor ();
		this.ids_data.DataObject = "d_list_user";
		
		//--- Drives the row indentification
		is_maintablename = "user";
		
		return 0;
	}

	public c__n_intlist_user () {
		_init();
	}

	public static explicit operator c__n_intlist_user(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			var a = (PBUnboundedAnyArray)v.Value;
			var r = new c__n_intlist_user ();
			if (r.FromUnboundedAnyArray(a) > 0) return r;
			else return null;
		} else {
			return (c__n_intlist_user)v.Value;
		}
	}
}

