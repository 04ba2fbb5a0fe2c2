
/*
 * Acts as the central application object for a PowerBuilder XML API layer. It holds login details
 * (user, password, developer and application ids, connection string) and creates helper objects
 * such as the connection manager, profile, error handler and add-in register on first use, caching
 * them and giving most of them a reference back to itself. A caller sets credentials and ids
 * first, then calls initialise or initialiseusingsts. That call checks that a DataWindow
 * definition loads, loads the profile, opens the system connection, confirms registration and
 * resolves the accounts company. Later calls run SQL over that system connection, read and write
 * INI settings, create objects by type name and format code, and use OLE automation objects for
 * logging, system options and starting processes. The ib_locklogin and ib_haveinitialised flags
 * change how the setters behave, and the destructor tears down the cached helpers.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;


[PBGroup("n_internal_application", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 pelradex 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_application : PBNonVisualObject {
	/// <summary>
	/// Public field filled by the constructor through getlicensing, so each instance starts with
	/// its own licensing helper already bound to this application object.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_licensing", null, "n_internal_application", null, null, PBModifier.Public, "")]
	public c__n_internal_licensing io_licensing = null;
	/// <summary>
	/// OLE logger connected on the first writelogentry call and reused by every later call.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_logfilewriter", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBOleObject io_logfilewriter = null;
	/// <summary>
	/// Wrapper factory connected on first use by getnewdotnetinstance and released in the
	/// destructor if still valid.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_dotnetfactory", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBOleObject io_dotnetfactory = null;
	/// <summary>
	/// Cached by getconnectionmanager; initialise, setuserid, isconnected, getconsolidated,
	/// getdbtype and reconnect all reach the system connection through it.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_connectionmanager", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_internal_connectionmanager io_connectionmanager = null;
	/// <summary>
	/// Cached by getversionmanager; it gets no back-reference to this object.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_versionmanager", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_internal_versionmanager io_versionmanager = null;
	/// <summary>
	/// Cached by getprofile; initialise calls its load method before any connection is attempted.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_profile", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_internal_profile io_profile = null;
	[PBVariable(VariableTypeKind.Instance, "io_dotnetprofile", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_dotnet_profile io_dotnetprofile = null;
	[PBVariable(VariableTypeKind.Instance, "io_eventmessage", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBOleObject io_eventmessage = null;
	[PBVariable(VariableTypeKind.Instance, "io_error", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_internal_error io_error = null;
	[PBVariable(VariableTypeKind.Instance, "io_addinregister", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_internal_addinregister io_addinregister = null;
	[PBVariable(VariableTypeKind.Instance, "io_autoincrement", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_autoincrement io_autoincrement = null;
	[PBVariable(VariableTypeKind.Instance, "io_installation", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_dotnet_installation io_installation = null;
	[PBVariable(VariableTypeKind.Instance, "io_objectfactory", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_com_objectfactory io_objectfactory = null;
	/// <summary>
	/// OLE object for system option lookups, connected once by getsystemoption and released in the
	/// destructor.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_systemoptionhandler", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBOleObject io_systemoptionhandler = null;
	/// <summary>
	/// Set by setdisconnected; when set to true, that method also notifies an OLE connection
	/// handler.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_disconnected", null, "n_internal_application", false, typeof(PBBoolean), PBModifier.Protected, @"= false")]
	protected PBBoolean ib_disconnected = new PBBoolean(false);
	[PBVariable(VariableTypeKind.Instance, "inv_debug", null, "n_internal_application", null, null, PBModifier.Private, "")]
	protected PBNonVisualObject inv_debug = null;
	[PBVariable(VariableTypeKind.Instance, "inv_trregistration", null, "n_internal_application", null, null, PBModifier.Private, "")]
	protected c__n_cst_trregistration inv_trregistration = null;
	[PBVariable(VariableTypeKind.Instance, "inv_dwcache", null, "n_internal_application", null, null, PBModifier.Private, "")]
	protected c__n_cst_dwcache inv_dwcache = null;
	/// <summary>
	/// Holds the user code given to setuserid before initialisation; after initialisation, an empty
	/// user id passed to setuserid makes is_uid fall back to this value.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_originalusercode", null, "n_internal_application", "", typeof(PBString), PBModifier.Protected, @"= ''")]
	protected PBString is_originalusercode = new PBString("");
	[PBVariable(VariableTypeKind.Instance, "io_uifeedbackcontroller", null, "n_internal_application", null, null, PBModifier.Private, "")]
	protected c__n_abs_uifeedbackcontroller io_uifeedbackcontroller = null;
	/// <summary>
	/// Starts false and is set by initialise or initialiseusingsts once the connection manager
	/// reports success, even if the later registration check fails; from then on setuserid runs a
	/// setuser statement instead of only storing the value.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_haveinitialised", null, "n_internal_application", false, typeof(PBBoolean), PBModifier.Protected, @"= false")]
	protected PBBoolean ib_haveinitialised = new PBBoolean(false);
	/// <summary>
	/// Accounts company code; it can be supplied with setaccountscompany before initialise, which
	/// replaces it with a code from dba.homecurrency when it is blank or unknown.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_accountscompany", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_accountscompany = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_appname", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_appname = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_uid", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_uid = PBString.DefaultValue;
	/// <summary>
	/// Password kept as given by setpassword; initialise passes it to the connection manager and
	/// writes only a masked placeholder to the log.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_pwd", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_pwd = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_dbpublisher", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_dbpublisher = PBString.DefaultValue;
	/// <summary>
	/// Connection string used by initialise and reconnect; getconnectionstring does not read this
	/// field but asks the connection manager instead.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_connectionstring", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_connectionstring = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_profilename", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_profilename = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_applicationid", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_applicationid = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_developerid", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_developerid = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "is_pbdpath", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_pbdpath = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.Instance, "io_appsettings", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected c__n_enum_applicationsettings io_appsettings = (c__n_enum_applicationsettings)PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_enum_applicationsettings));
	/// <summary>
	/// When true, setuserid, setdeveloperid and setapplicationid return -1 without changing
	/// anything. setpassword does the same unless the registry override it reads holds something
	/// other than "0".
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_locklogin", null, "n_internal_application", false, typeof(PBBoolean), PBModifier.Protected, @"= false")]
	protected PBBoolean ib_locklogin = new PBBoolean(false);
	/// <summary>
	/// Created at construction, so getcurrentobject can be called before any setactivekey and
	/// returns this instance's objecttype and objectid.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_activekey", null, "n_internal_application", null, null, PBModifier.Private, "")]
	protected c__s_keyvalue io_activekey = (c__s_keyvalue)(PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__s_keyvalue));
	/// <summary>
	/// Section label passed with every log line this class writes through writelogentry.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "log_section", null, "n_internal_application", @"n_internal_application", typeof(PBString), PBModifier.Private, @"= 'n_internal_application'")]
	protected PBString log_section = new PBString("n_internal_application");
	/// <summary>
	/// First argument sent to the system option handler by getsystemoption; set through
	/// setappobjectid.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_appobjectid", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBString is_appobjectid = PBString.DefaultValue;
	/// <summary>
	/// Stored by setaccountsconnected and returned by getaccountsconnected; no other method here
	/// reads it.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_connectedtoaccountssystem", null, "n_internal_application", null, null, PBModifier.Protected, "")]
	protected PBBoolean ib_connectedtoaccountssystem = PBBoolean.DefaultValue;
	/// <summary>
	/// Only stored by setthreadsafe and returned by getthreadsafe; no method here changes its
	/// behaviour on it.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_threadsafe", null, "n_internal_application", false, typeof(PBBoolean), PBModifier.Protected, @"= false")]
	protected PBBoolean ib_threadsafe = new PBBoolean(false);
	[PBFunction("getappname", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getappname() {
		return is_appname;
	}
	[PBFunction("setuserid", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setuserid(PBString userid) {
		PBInt ret = PBInt.DefaultValue;
		c__n_tr LocalTran = null;
		PBLong rtn = PBLong.DefaultValue;
		PBString createstatement = PBString.DefaultValue;

		if(ib_locklogin) {
			return new PBInt(-1);
		}

		if(PBSystemFunctions.IsNull(userid)) {
			return new PBInt(-2);
		}

		// Quotes are rejected before any SQL is built because the id is placed inside double
		// quotes in the setuser statement below; an id such as ab"c would otherwise end the quoted
		// name early.
		if(PBSystemFunctions.Pos(userid, new PBString("'")) > new PBInt(0)) {
			return new PBInt(-2);
		}

		if(PBSystemFunctions.Pos(userid, new PBString("\"")) > new PBInt(0)) {
			return new PBInt(-2);
		}

		if(ib_haveinitialised) {
			LocalTran = getconnectionmanager().getsystemconnection();
			// A blank or all-space id builds a bare setuser statement; for example "  " gives
			// "setuser " while jsmith gives setuser "jsmith".
			if((PBSystemFunctions.Trim(userid) == new PBString("") | PBSystemFunctions.IsNull(userid))) {
				createstatement = new PBString("setuser ");
			} else {
				createstatement = new PBString("setuser \"") + userid + new PBString("\"");
			}

			// An of_execute result of 0 counts as success. Any other value falls through to the
			// error-text checks, which search SQLErrText in the order shown, so a message
			// containing both phrases returns -3.
			rtn = LocalTran.of_execute(createstatement);
			if(rtn == new PBInt(0)) {
				// Only an exactly empty string restores is_originalusercode; any other accepted
				// id, including one of spaces, is stored as given.
				if(userid == new PBString("")) {
					is_uid = is_originalusercode;
				} else {
					is_uid = userid;
				}

				return new PBInt(1);
			}

			rtn = PBSystemFunctions.Pos(LocalTran.SQLErrText, new PBString("Permission denied"));
			if(rtn > new PBInt(0)) {
				return new PBInt(-3);
			}

			rtn = PBSystemFunctions.Pos(LocalTran.SQLErrText, new PBString("does not exist"));
			if(rtn > new PBInt(0)) {
				return new PBInt(-4);
			}

			return new PBInt(-5);
		} else {
			// Before initialise, nothing is sent to the database. The id becomes both the current
			// and the original user code, so it is the one initialise logs in with and the one
			// later restored by an empty id.
			is_uid = userid;
			is_originalusercode = userid;
			return new PBInt(1);
		}
	}
	[PBFunction("getuserid", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getuserid() {
		return is_uid;
	}
	[PBFunction("setpassword", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setpassword(PBString password) {
		PBString lockout = PBString.DefaultValue;

		// Logs the lock state, not the password, before the decision is made.
		writelogentry(new PBString("Set Password: ") + PBSystemFunctions.String(ib_locklogin), log_section);
		Sybase.PowerBuilder.PBSystemFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\SOFTWARE\\WeldaVan\\CRMDevelopment"), new PBString("DisableLockLogin"), new Sybase.PowerBuilder.PBRegistryValueTypeValue(Sybase.PowerBuilder.PBRegistryValueType.RegString), ref lockout);
		// A missing, null or blank registry value is treated as "0", meaning the lock applies; any
		// other text, such as "1", lets the password be set even while ib_locklogin is true.
		if(PBSystemFunctions.IsNull(lockout) | PBSystemFunctions.Trim(lockout) == new PBString("")) {
			lockout = new PBString("0");
		}

		if(lockout == new PBString("0")) {
			if(ib_locklogin) {
				return new PBInt(-1);
			}
		}

		is_pwd = password;
		return new PBInt(1);
	}
	[PBFunction("initialise", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt initialise() {
		PBInt ret = PBInt.DefaultValue;
		PBInt nuid = PBInt.DefaultValue;
		c__n_ds uocheck = null;
		c__n_tr LocalTran = null;

		writelogentry(new PBString("Calling Initialise"), log_section);

		try {
			uocheck = (c__n_ds)CreateInstance(typeof(c__n_ds));
			uocheck.DataObject = new PBString("d_system_comaddinregister");
			// A Describe result of length 0 or 1 means the DataObject could not be resolved from
			// the current library list, so nothing else is attempted.
			if(PBSystemFunctions.Len(uocheck.Describe(new PBString("datawindow.syntax"))) <= new PBInt(1)) {
				return new PBInt(-7999);
			}
		} catch(PBThrowableE) {
			return new PBInt(-7998);
		}

		writelogentry(new PBString("Before Load Profile"), log_section);
		// Profile loading runs before the connection because the connection manager is given
		// values the profile load may have set, such as the user and password.
		ret = getprofile().load();
		writelogentry(new PBString("Load Profile: ") + PBSystemFunctions.String(ret), log_section);
		if(ret < new PBInt(1)) {
			return new PBInt(-9998);
		}

		writelogentry(new PBString("Password: ********"), log_section);
		// The connection manager result is passed through; a negative value skips registration,
		// leaves ib_haveinitialised false and is returned as is.
		ret = getconnectionmanager().initialise(getuserid(), getpassword(), is_connectionstring);
		writelogentry(new PBString("Connection Manager Initialise: ") + PBSystemFunctions.String(ret), log_section);
		if(ret >= new PBInt(0)) {
			// The add-in register is first bound to the newly opened system connection. Its own
			// return value is then overwritten by isregistered, so only the registration answer
			// for the developer and application ids decides the outcome.
			ret = getaddinregister().initialise(getconnectionmanager().getsystemconnection());
			ret = getaddinregister().isregistered(getdeveloperid(), getapplicationid());
			if(ret < new PBInt(1)) {
				getconnectionmanager().closesystemconnection();
				ret = new PBInt(-9999);
			}

			// Set whenever the connection manager succeeded, including the -9999 case where the
			// connection has just been closed, so setuserid will afterwards try to run SQL.
			ib_haveinitialised = new PBBoolean(true);
		}

		if(ret >= new PBInt(0)) {
			LocalTran = getconnectionmanager().getsystemconnection();
			// A blank company code counts as zero matches and goes straight to the fallback below;
			// otherwise the rows of dba.homecurrency with that opco_code are counted.
			if(PBSystemFunctions.Trim(is_accountscompany) == new PBString("")) {
				nuid = new PBInt(0);
			} else {
				// Each embedded select is repeated until f_validateconnection accepts the
				// transaction, so a lost connection retries the same statement rather than
				// returning an error.
				do {
					Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)nuid };
					Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select count () from dba.homecurrency where opco_code = ", " " }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany }, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.Int }, LocalTran);
					nuid = (PBInt)(object)outputValues[0];
				} while(!c__f_validateconnection.f_validateconnection(LocalTran));
			}

			// When the code has no match, the smallest opco_code in dba.homecurrency is used
			// instead. For example, a stored code ZZ that is absent from a table holding AB and CD
			// becomes AB.
			if(nuid == new PBInt(0)) {
				do {
					Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany };
					Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select min (opco_code) from dba.homecurrency " }, (Sybase.PowerBuilder.IPBValue[])null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), (Sybase.PowerBuilder.IPBValue[])null, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.String }, LocalTran);
					is_accountscompany = (PBString)(object)outputValues[0];
				} while(!c__f_validateconnection.f_validateconnection(LocalTran));
			}

			// An empty table makes min() return null; it is normalised to an empty string so the
			// field is left holding a string after start-up.
			if(PBSystemFunctions.IsNull(is_accountscompany)) {
				is_accountscompany = new PBString("");
			}
		}

		// Logs the final code, which is the value returned to the caller.
		writelogentry(new PBString("Initialise Return: ") + PBSystemFunctions.String(ret), log_section);

		return ret;
	}
	[PBFunction("getprofilename", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getprofilename() {
		return is_profilename;
	}
	[PBFunction("setprofilename", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setprofilename(PBString as_profilename) {
		is_profilename = as_profilename;
		return new PBInt(1);
	}
	[PBFunction("setdeveloperid", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setdeveloperid(PBString as_devid) {
		if(ib_locklogin) {
			return new PBInt(-1);
		}

		is_developerid = as_devid;
		return new PBInt(1);
	}
	[PBFunction("setapplicationid", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setapplicationid(PBString as_appid) {
		if(ib_locklogin) {
			return new PBInt(-1);
		}

		is_applicationid = as_appid;
		return new PBInt(1);
	}
	[PBFunction("isconnected", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean isconnected() {
		PBBoolean ret = PBBoolean.DefaultValue;
		PBBoolean preConnected = new PBBoolean(false);
		PBInt managerResult = PBInt.DefaultValue;
		PBString connectionError = PBString.DefaultValue;
		c__n_tr SystemTransaction = null;

		if((getuserid() == new PBString("") | getpassword() == new PBString("")) & preConnected) {
			ret = new PBBoolean(true);
		} else {
			SystemTransaction = getconnectionmanager().getsystemconnection();
			ret = SystemTransaction.of_isconnectionlive();
		}

		return ret;
	}
	[PBFunction("getpassword", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getpassword() {
		return is_pwd;
	}
	[PBFunction("getdeveloperid", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getdeveloperid() {
		return is_developerid;
	}
	[PBFunction("getapplicationid", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getapplicationid() {
		return is_applicationid;
	}
	[PBFunction("getconnectionmanager", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_connectionmanager getconnectionmanager() {
		if(!PBSystemFunctions.IsValid(io_connectionmanager)) {
			io_connectionmanager = (c__n_internal_connectionmanager)CreateInstance(typeof(c__n_internal_connectionmanager));
			io_connectionmanager.setapplication(this);
		}

		return io_connectionmanager;
	}
	[PBFunction("setlocklogin", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setlocklogin(PBBoolean locklogin) {
		if(ib_locklogin == locklogin) {
			return new PBInt(0);
		}

		ib_locklogin = locklogin;
		return new PBInt(1);
	}
	[PBFunction("getlocklogin", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean getlocklogin() {
		return ib_locklogin;
	}
	[PBFunction("getaddinregister", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_addinregister getaddinregister() {
		if(!PBSystemFunctions.IsValid(io_addinregister)) {
			io_addinregister = (c__n_internal_addinregister)CreateInstance(typeof(c__n_internal_addinregister));
			io_addinregister.setapplication(this);
		}

		return io_addinregister;
	}
	[PBFunction("getautoincrement", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_autoincrement getautoincrement() {
		if(!PBSystemFunctions.IsValid(io_autoincrement)) {
			io_autoincrement = (c__n_autoincrement)CreateInstance(typeof(c__n_autoincrement));
		}

		return io_autoincrement;
	}
	[PBFunction("setexistingsystemconnection", new string[] { "n_tr" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setexistingsystemconnection(c__n_tr ao_transaction) {
		return getconnectionmanager().setsystemconnection(ao_transaction);
	}
	[PBFunction("getapplicationdirectory", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getapplicationdirectory() {
		return getinstallation().getinstallationstringbyname("appprogramfilespath");
	}
	[PBFunction("getconsolidated", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean getconsolidated() {
		c__n_tr SystemTransaction = null;
		PBString publisherName = PBString.DefaultValue;

		SystemTransaction = getconnectionmanager().getsystemconnection();
		// The select is repeated until f_validateconnection accepts the system transaction.
		do {
			Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)publisherName };
			Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select Current Publisher     from \"dummy\"    " }, (Sybase.PowerBuilder.IPBValue[])null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), (Sybase.PowerBuilder.IPBValue[])null, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.String }, SystemTransaction);
			publisherName = (PBString)(object)outputValues[0];
		} while(!c__f_validateconnection.f_validateconnection(SystemTransaction));

		if(PBSystemFunctions.IsNull(publisherName)) {
			return new PBBoolean(false);
		}

		if(PBSystemFunctions.Lower(publisherName) == new PBString("consolidated")) {
			return new PBBoolean(true);
		} else {
			return new PBBoolean(false);
		}
	}
	[PBFunction("setaccountsconnected", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual void setaccountsconnected(PBBoolean isconnected) {
		ib_connectedtoaccountssystem = isconnected;
	}
	[PBFunction("getaccountsconnected", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean getaccountsconnected() {
		return ib_connectedtoaccountssystem;
	}
	[PBFunction("setaccountscompany", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setaccountscompany(PBString accountscompany) {
		is_accountscompany = accountscompany;
		return new PBInt(1);
	}
	[PBFunction("getaccountscompany", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getaccountscompany() {
		return is_accountscompany;
	}
	[PBFunction("getprofile", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_profile getprofile() {
		if(!PBSystemFunctions.IsValid(io_profile)) {
			io_profile = (c__n_internal_profile)CreateInstance(typeof(c__n_internal_profile));
			io_profile.setapplication(this);
		}

		return io_profile;
	}
	[PBFunction("geterror", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_error geterror() {
		if(!PBSystemFunctions.IsValid(io_error)) {
			io_error = (c__n_internal_error)CreateInstance(typeof(c__n_internal_error));
			io_error.setapplication(this);
		}

		return io_error;
	}
	[PBFunction("getsystemconnection", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_tr getsystemconnection() {
		return getconnectionmanager().getsystemconnection();
	}
	[PBFunction("shellexecute", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong shellexecute(PBString as_application) {
		PBString as_parameters = PBString.DefaultValue;

		as_parameters.SetNull();
		return shellexecute(as_application, as_parameters);
	}
	[PBFunction("shellexecute", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong shellexecute(PBString as_application, PBString as_parameters) {
		PBLong ret = PBLong.DefaultValue;
		PBOleObject control = null;

		control = (PBOleObject)CreateInstance(typeof(PBOleObject));
		ret = control.connectToNewObject("EvtaRo.Object");
		if(PBSystemFunctions.IsNull(as_parameters) | as_parameters == new PBString("")) {
			ret = (PBLong)control.__invoke_method("startprocess", new PBUInt(0x1), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)as_application }), PBBoolean.True);
		} else {
			ret = (PBLong)control.__invoke_method("startprocess", new PBUInt(0x2), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)as_application, (PBAny)as_parameters }), PBBoolean.True);
		}

		return ret;
	}
	[PBFunction("getcurrentobject", new string[] { "ref string", "ref string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong getcurrentobject(ref PBString objecttype, ref PBString objectid) {
		objecttype = io_activekey.objecttype;
		objectid = io_activekey.objectid;
		return new PBInt(1);
	}
	[PBFunction("setactivekey", new string[] { "ref s_keyvalue" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong setactivekey_1_1572431784<T0>(ref T0 ao_activekey) where T0: c__s_keyvalue {
		io_activekey = (c__s_keyvalue)PBSystemFunctions.PBClone((PBPowerObject)ao_activekey);
		return new PBInt(1);
	}
	[PBFunction("settransactionregister", new string[] { "n_cst_trregistration" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt settransactionregister(c__n_cst_trregistration anv_trregistration) {
		inv_trregistration = anv_trregistration;
		return new PBInt(1);
	}
	[PBFunction("gettransactionregister", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_cst_trregistration gettransactionregister() {
		return inv_trregistration;
	}
	[PBFunction("setdwcache", new string[] { "n_cst_dwcache" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setdwcache(c__n_cst_dwcache anv_dwcache) {
		inv_dwcache = anv_dwcache;
		return new PBInt(1);
	}
	[PBFunction("getdwcache", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_cst_dwcache getdwcache() {
		return inv_dwcache;
	}
	[PBFunction("getdebugservice", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBNonVisualObject getdebugservice() {
		return inv_debug;
	}
	[PBFunction("setdebugservice", new string[] { "nonvisualobject" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setdebugservice(PBNonVisualObject anv_debug) {
		inv_debug = anv_debug;
		return new PBInt(1);
	}
	[PBFunction("getuifeedbackcontroller", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_abs_uifeedbackcontroller getuifeedbackcontroller() {
		return io_uifeedbackcontroller;
	}
	[PBFunction("setuifeedbackcontroller", new string[] { "n_abs_uifeedbackcontroller" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setuifeedbackcontroller(c__n_abs_uifeedbackcontroller ao_uifeedbackcontroller) {
		io_uifeedbackcontroller = ao_uifeedbackcontroller;
		return new PBInt(1);
	}
	[PBFunction("loadsetting", new string[] { "string", "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString loadsetting(PBString section, PBString name, PBString @default) {
		PBString AppINIPath = PBString.DefaultValue;
		PBString data = PBString.DefaultValue;

		AppINIPath = getinstallation().getinstallationstringbyname("AppIni");

		data = Sybase.PowerBuilder.PBSystemFunctions.ProfileString(AppINIPath, section, name, @default);

		return data;
	}
	[PBFunction("loadsettingboolean", new string[] { "string", "string", "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean loadsettingboolean(PBString section, PBString name, PBBoolean @default) {
		PBString data = PBString.DefaultValue;
		PBString defaultItem = PBString.DefaultValue;
		PBString errMsg = PBString.DefaultValue;

		if(@default) {
			defaultItem = new PBString("1");
		} else {
			defaultItem = new PBString("0");
		}

		PBString sectionplusname = section + new PBString("\\") + name;

		// The pair is joined with a backslash, so section Prefs and name X give Prefs\X, and
		// compared against the allowed keys built the same way.
		if(sectionplusname != new PBString("") &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_ghostscriptenabled &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_autospellcheckenabled) {
			errMsg = section + new PBString("\\") + name;
			geterror().throwerror(new PBString("loadsettingboolean"), new PBString("The setting \"") + errMsg + new PBString("\" cannot be called using loadsettingboolean"));
		}

		data = loadsetting(section, name, defaultItem);
		// The text read decides the result. "1" gives true, as do "true" and "yes" in any case, so
		// "YES" is true. "2", "on" or an empty string give false. @default matters only when the
		// key is missing.
		if(data == new PBString("1") | PBSystemFunctions.Lower(data) == new PBString("true") | PBSystemFunctions.Lower(data) == new PBString("yes")) {
			return PBBoolean.True;
		} else {
			return PBBoolean.False;
		}
	}
	[PBFunction("loadsettingnumber", new string[] { "string", "string", "double" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBDouble loadsettingnumber(PBString section, PBString name, PBDouble @default) {
		PBString data = PBString.DefaultValue;
		PBString defaultItem = PBString.DefaultValue;
		PBString errMsg = PBString.DefaultValue;

		defaultItem = PBSystemFunctions.String(@default);

		PBString sectionplusname = section + new PBString("\\") + name;

		if(sectionplusname != new PBString("") &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_autoopenrecentrecords) {
			errMsg = section + new PBString("\\") + name;
			geterror().throwerror(new PBString("loadsettingnumber"), new PBString("The setting \"") + errMsg + new PBString("\" cannot be called using loadsettingnumber"));
		}

		data = loadsetting(section, name, defaultItem);
		if(PBSystemFunctions.IsNumber(data)) {
			return PBSystemFunctions.Double(data);
		} else {
			return @default;
		}
	}
	[PBFunction("savesetting", new string[] { "string", "string", "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong savesetting(PBString section, PBString name, PBBoolean value) {
		PBLong ret = PBLong.DefaultValue;
		c__n_enum_applicationsettings settingsObj = (c__n_enum_applicationsettings)(PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_enum_applicationsettings));
		PBString errString = PBString.DefaultValue;

		PBString sectionplusname = section + new PBString("\\") + name;

		if(sectionplusname != new PBString("") &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_ghostscriptenabled &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_autospellcheckenabled) {
			errString = section + new PBString("\\") + name;
			geterror().throwerror(new PBString("savesetting (boolean)"), new PBString("The setting \"") + errString + new PBString("\" cannot be called using savesetting(boolean)"));
		}

		if(value) {
			ret = savesetting(section, name, new PBString("1"));
		} else {
			ret = savesetting(section, name, new PBString("0"));
		}

		return ret;
	}
	[PBFunction("savesetting", new string[] { "string", "string", "double" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong savesetting(PBString section, PBString name, PBDouble value) {
		PBString errString = PBString.DefaultValue;

		PBString sectionplusname = section + new PBString("\\") + name;

		if(sectionplusname != new PBString("") &
			sectionplusname != c__n_enum_applicationsettings.section_preferences + new PBString("\\") + c__n_enum_applicationsettings.preferences_autoopenrecentrecords) {
			errString = section + new PBString("\\") + name;
			geterror().throwerror(new PBString("savesetting (double)"), new PBString("The setting \"") + errString + new PBString("\" cannot be called using savesetting(double)"));
		}

		return savesetting(section, name, PBSystemFunctions.String(value));
	}
	[PBFunction("savesetting", new string[] { "string", "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong savesetting(PBString section, PBString name, PBString value) {
		PBString AppINIPath = PBString.DefaultValue;

		AppINIPath = getinstallation().getinstallationstringbyname("appini");
		Sybase.PowerBuilder.PBSystemFunctions.SetProfileString(AppINIPath, section, name, value);

		return new PBInt(1);
	}
	[PBFunction("shellexecute", new string[] { "string", "string", "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong shellexecute(PBString as_application, PBString as_parameters, PBBoolean ab_elevatepriv) {
		PBLong ret = PBLong.DefaultValue;
		PBOleObject control = null;

		control = (PBOleObject)CreateInstance(typeof(PBOleObject));
		ret = control.connectToNewObject("EvtaRo.Object");
		ret = (PBLong)control.__invoke_method("startprocess", new PBUInt(0x2), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)as_application, (PBAny)as_parameters }), PBBoolean.True);

		return ret;
	}
	[PBFunction("getthreadsafe", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBBoolean getthreadsafe() {
		return ib_threadsafe;
	}
	[PBFunction("setthreadsafe", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setthreadsafe(PBBoolean threadsafe) {
		ib_threadsafe = threadsafe;
		return new PBInt(1);
	}
	[PBFunction("getcomobject", new string[] { "string", "integer" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_comobj getcomobject(PBString objecttype, PBInt format) {
		c__n_comobj ret = null;
		PBString ot = PBSystemFunctions.Lower(objecttype);

		// Each type branch tests format with separate if statements, so a format not listed for
		// that type creates nothing; ("addphone", 3) is one such case.
		if(ot == new PBString("addphone")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_addphone)CreateInstance(typeof(c__n_comlist_addphone));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_addphone)CreateInstance(typeof(c__n_comdata_addphone));
			}
		} else if(ot == new PBString("company")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_company)CreateInstance(typeof(c__n_comlist_company));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_company)CreateInstance(typeof(c__n_comdata_company));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_company_xtra)CreateInstance(typeof(c__n_comdata_company_xtra));
			}
		} else if(ot == new PBString("division")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_division)CreateInstance(typeof(c__n_comlist_division));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_division)CreateInstance(typeof(c__n_comdata_division));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_division_xtra)CreateInstance(typeof(c__n_comdata_division_xtra));
			}
		} else if(ot == new PBString("divproditemgroup")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_divproditemgroup)CreateInstance(typeof(c__n_comlist_divproditemgroup));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_divproditemgroup)CreateInstance(typeof(c__n_comdata_divproditemgroup));
			}
		} else if(ot == new PBString("divcostcentre")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_divcostcentre)CreateInstance(typeof(c__n_comlist_divcostcentre));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_divcostcentre)CreateInstance(typeof(c__n_comdata_divcostcentre));
			}
		} else if(ot == new PBString("divisionbudget")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_divisionbudget)CreateInstance(typeof(c__n_comlist_divisionbudget));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_divisionbudget)CreateInstance(typeof(c__n_comdata_divisionbudget));
			}
		} else if(ot == new PBString("contact")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_contact)CreateInstance(typeof(c__n_comlist_contact));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contact)CreateInstance(typeof(c__n_comdata_contact));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_contact_xtra)CreateInstance(typeof(c__n_comdata_contact_xtra));
			}
		} else if(ot == new PBString("deliverylocation")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_deliverylocations)CreateInstance(typeof(c__n_comlist_deliverylocations));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_deliverylocations)CreateInstance(typeof(c__n_comdata_deliverylocations));
			}
		} else if(ot == new PBString("contactb2c")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contactb2c)CreateInstance(typeof(c__n_comdata_contactb2c));
			}
		} else if(ot == new PBString("contact_extranet")) {
			// These two types ignore format and are created for any value.
			ret = (c__n_comdata_contact_extranet)CreateInstance(typeof(c__n_comdata_contact_extranet));
		} else if(ot == new PBString("contact_e_sessions")) {
			ret = (c__n_comdata_contact_e_sessions)CreateInstance(typeof(c__n_comdata_contact_e_sessions));
		} else if(ot == new PBString("contactspendlimit")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_contactspendlimit)CreateInstance(typeof(c__n_comlist_contactspendlimit));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contactspendlimit)CreateInstance(typeof(c__n_comdata_contactspendlimit));
			}
		} else if(ot == new PBString("contactauthorisation")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_contactauthorisation)CreateInstance(typeof(c__n_comlist_contactauthorisation));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contactauthorisation)CreateInstance(typeof(c__n_comdata_contactauthorisation));
			}
		} else if(ot == new PBString("address")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_address)CreateInstance(typeof(c__n_comdata_address));
			}
		} else if(ot == new PBString("lead")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_lead)CreateInstance(typeof(c__n_comlist_lead));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_lead)CreateInstance(typeof(c__n_comdata_lead));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_lead_xtra)CreateInstance(typeof(c__n_comdata_lead_xtra));
			}
		} else if(ot == new PBString("problem")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_problem)CreateInstance(typeof(c__n_comlist_problem));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_problem)CreateInstance(typeof(c__n_comdata_problem));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_problem_xtra)CreateInstance(typeof(c__n_comdata_problem_xtra));
			}
		} else if(ot == new PBString("problemproduct")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_problemproduct)CreateInstance(typeof(c__n_comdata_problemproduct));
			}
		} else if(ot == new PBString("quote")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_quote)CreateInstance(typeof(c__n_comlist_quote));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_quote)CreateInstance(typeof(c__n_comdata_quote));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_quote_xtra)CreateInstance(typeof(c__n_comdata_quote_xtra));
			}
		} else if(ot == new PBString("quoteline")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_quoteline)CreateInstance(typeof(c__n_comlist_quoteline));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_quoteline)CreateInstance(typeof(c__n_comdata_quoteline));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_quoteline_xtra)CreateInstance(typeof(c__n_comdata_quoteline_xtra));
			}
		} else if(ot == new PBString("document")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_document)CreateInstance(typeof(c__n_comlist_document));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_document)CreateInstance(typeof(c__n_comdata_document));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_document_xtra)CreateInstance(typeof(c__n_comdata_document_xtra));
			}
		} else if(ot == new PBString("campaign")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_campaign)CreateInstance(typeof(c__n_comlist_campaign));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_campaign)CreateInstance(typeof(c__n_comdata_campaign));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_campaign_xtra)CreateInstance(typeof(c__n_comdata_campaign_xtra));
			}
		} else if(ot == new PBString("campaignactivitycontact")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_campaignactivitycontact)CreateInstance(typeof(c__n_comlist_campaignactivitycontact));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_campaignactivitycontact)CreateInstance(typeof(c__n_comdata_campaignactivitycontact));
			}
		} else if(ot == new PBString("campaignactivity")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_campaignactivity)CreateInstance(typeof(c__n_comlist_campaignactivity));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_campaignactivity)CreateInstance(typeof(c__n_comdata_campaignactivity));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_campaignactivity_xtra)CreateInstance(typeof(c__n_comdata_campaignactivity_xtra));
			}
		} else if(ot == new PBString("mailmerge")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_mailmerge)CreateInstance(typeof(c__n_comlist_mailmerge));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_mailmerge)CreateInstance(typeof(c__n_comdata_mailmerge));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_mailmerge_xtra)CreateInstance(typeof(c__n_comdata_mailmerge_xtra));
			}
		} else if(ot == new PBString("contract")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_contract)CreateInstance(typeof(c__n_comlist_contract));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contract)CreateInstance(typeof(c__n_comdata_contract));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_contract_xtra)CreateInstance(typeof(c__n_comdata_contract_xtra));
			}
		} else if(ot == new PBString("contractschedule")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_contractschedule)CreateInstance(typeof(c__n_comlist_contractschedule));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_contractschedule)CreateInstance(typeof(c__n_comdata_contractschedule));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_contractschedule_xtra)CreateInstance(typeof(c__n_comdata_contractschedule_xtra));
			}
		} else if(ot == new PBString("inventory")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_inventory)CreateInstance(typeof(c__n_comlist_inventory));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_inventory)CreateInstance(typeof(c__n_comdata_inventory));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_inventory_xtra)CreateInstance(typeof(c__n_comdata_inventory_xtra));
			}
		} else if(ot == new PBString("job")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_job)CreateInstance(typeof(c__n_comlist_job));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_job)CreateInstance(typeof(c__n_comdata_job));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_job_xtra)CreateInstance(typeof(c__n_comdata_job_xtra));
			}
		} else if(ot == new PBString("notepad")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_notepad)CreateInstance(typeof(c__n_comlist_notepad));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_notepad)CreateInstance(typeof(c__n_comdata_notepad));
			}
		} else if(ot == new PBString("sledger")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_sledger)CreateInstance(typeof(c__n_comlist_sledger));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_sledger)CreateInstance(typeof(c__n_comdata_sledger));
			}
			// For sledger, format 3 creates an offline-named extra class rather than a plain _xtra
			// one.
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_sledger_offline_xtra)CreateInstance(typeof(c__n_comdata_sledger_offline_xtra));
			}
		} else if(ot == new PBString("pledger")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_pledger)CreateInstance(typeof(c__n_comlist_pledger));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_pledger)CreateInstance(typeof(c__n_comdata_pledger));
			}
		} else if(ot == new PBString("proditem")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_proditem)CreateInstance(typeof(c__n_comlist_proditem));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_proditem)CreateInstance(typeof(c__n_comdata_proditem));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_proditem_offline_xtra)CreateInstance(typeof(c__n_comdata_proditem_offline_xtra));
			}
		} else if(ot == new PBString("prodcatg")) {
			// prodcatg maps all three formats to the offline-named classes.
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_prodcatg_offline)CreateInstance(typeof(c__n_comlist_prodcatg_offline));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_prodcatg_offline)CreateInstance(typeof(c__n_comdata_prodcatg_offline));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_comdata_prodcatg_offline_xtra)CreateInstance(typeof(c__n_comdata_prodcatg_offline_xtra));
			}
		} else if(ot == new PBString("lactnlog")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_lactnlog)CreateInstance(typeof(c__n_comlist_lactnlog));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_lactnlog)CreateInstance(typeof(c__n_comdata_lactnlog));
			}
		} else if(ot == new PBString("pactnlog")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_pactnlog)CreateInstance(typeof(c__n_comlist_pactnlog));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_pactnlog)CreateInstance(typeof(c__n_comdata_pactnlog));
			}
		} else if(ot == new PBString("report")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_report)CreateInstance(typeof(c__n_comlist_report));
			}
		} else if(ot == new PBString("sqlsyntaxlist")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_sqlsyntax)CreateInstance(typeof(c__n_comlist_sqlsyntax));
			}
		} else if(ot == new PBString("currencyvalue")) {
			// These four types also ignore format entirely.
			ret = (c__n_com_currencyvalue)CreateInstance(typeof(c__n_com_currencyvalue));
		} else if(ot == new PBString("accsysdisctype")) {
			ret = (c__n_com_accsysdisctype)CreateInstance(typeof(c__n_com_accsysdisctype));
		} else if(ot == new PBString("proditemquantity")) {
			ret = (c__n_com_proditemquantity)CreateInstance(typeof(c__n_com_proditemquantity));
		} else if(ot == new PBString("cmssession")) {
			ret = (c__n_com_cmssession)CreateInstance(typeof(c__n_com_cmssession));
		} else if(ot == new PBString("stockbywarehouse")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_stockbywarehouse)CreateInstance(typeof(c__n_comlist_stockbywarehouse));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_stockbywarehouse)CreateInstance(typeof(c__n_comdata_stockbywarehouse));
			}
		} else if(ot == new PBString("appprofile")) {
			// Several types accept a single format only; appprofile, error and eventmessage exist
			// only as format 2.
			if(format == new PBInt(2)) {
				ret = (c__n_comobj_profile)CreateInstance(typeof(c__n_comobj_profile));
			}
		} else if(ot == new PBString("error")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comerror)CreateInstance(typeof(c__n_comerror));
			}
		} else if(ot == new PBString("eventmessage")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comeventmessage)CreateInstance(typeof(c__n_comeventmessage));
			}
		} else if(ot == new PBString("user")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_user)CreateInstance(typeof(c__n_comlist_user));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_user)CreateInstance(typeof(c__n_comdata_user));
			}
		} else if(ot == new PBString("xmlapioptions")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comadmindata_xmlapioptions)CreateInstance(typeof(c__n_comadmindata_xmlapioptions));
			}
		} else if(ot == new PBString("reportdefs")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comadmindata_reportdefs)CreateInstance(typeof(c__n_comadmindata_reportdefs));
			}
			// reportdefs is the only type with two admin-style formats: 2 creates the admindata
			// class and 4 the admin class.
			if(format == new PBInt(4)) {
				ret = (c__n_comadmin_reportdefs)CreateInstance(typeof(c__n_comadmin_reportdefs));
			}
		} else if(ot == new PBString("systemoptions")) {
			if(format == new PBInt(4)) {
				ret = (c__n_comadmin_options)CreateInstance(typeof(c__n_comadmin_options));
			}
		} else if(ot == new PBString("customiser")) {
			if(format == new PBInt(4)) {
				ret = (c__n_comadmin_customiser)CreateInstance(typeof(c__n_comadmin_customiser));
			}
		} else if(ot == new PBString("relationship")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_relationship)CreateInstance(typeof(c__n_comdata_relationship));
			}
		} else if(ot == new PBString("documentblob")) {
			ret = (c__n_comobj_documentblob)CreateInstance(typeof(c__n_comobj_documentblob));
		} else if(ot == new PBString("probtypematrix")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_probtypematrix)CreateInstance(typeof(c__n_comlist_probtypematrix));
			}
		} else if(ot == new PBString("system")) {
			// For system and custom, format 1 is the only accepted value, even though custom then
			// creates a comdata class.
			if(format == new PBInt(1)) {
				ret = (c__n_com_system)CreateInstance(typeof(c__n_com_system));
			}
		} else if(ot == new PBString("custom")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comdata_custom)CreateInstance(typeof(c__n_comdata_custom));
			}
		} else if(ot == new PBString("integrationschedule")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_integrationschedule)CreateInstance(typeof(c__n_comdata_integrationschedule));
			}
		} else if(ot == new PBString("integrationschedulerun")) {
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_integrationschedulerun)CreateInstance(typeof(c__n_comdata_integrationschedulerun));
			}
		} else if(ot == new PBString("divproditemgrouping")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_divproditemgrouping)CreateInstance(typeof(c__n_comlist_divproditemgrouping));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_divproditemgrouping)CreateInstance(typeof(c__n_comdata_divproditemgrouping));
			}
		} else if(ot == new PBString("proditemgroup")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_proditemgroup)CreateInstance(typeof(c__n_comlist_proditemgroup));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_proditemgroup)CreateInstance(typeof(c__n_comdata_proditemgroup));
			}
		} else if(ot == new PBString("proditemgrouping")) {
			if(format == new PBInt(1)) {
				ret = (c__n_comlist_proditemgrouping)CreateInstance(typeof(c__n_comlist_proditemgrouping));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_comdata_proditemgrouping)CreateInstance(typeof(c__n_comdata_proditemgrouping));
			}
		}

		// ret is still null here when no branch matched; the message names the requested type and
		// format, for example "Object widget mode 2 could not be created."
		if(!PBSystemFunctions.IsValid(ret)) {
			geterror().throwerror(new PBString("getcomobject()"), new PBString("Object ") + objecttype + new PBString(" mode ") + PBSystemFunctions.String(format) + new PBString(" could not be created."));
		}

		// Binding happens after the validity check, so the returned object refers back to this
		// application.
		ret.setinternalapplication(this);

		return ret;
	}
	[PBFunction("getinternalobject", new string[] { "string", "integer" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internalobject getinternalobject(PBString objecttype, PBInt format) {
		c__n_internalobject ret = null;
		PBString ot = PBSystemFunctions.Lower(objecttype);

		if(ot == new PBString("company")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_company)CreateInstance(typeof(c__n_intlist_company));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_company)CreateInstance(typeof(c__n_intdata_company));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_company_xtra)CreateInstance(typeof(c__n_intdata_company_xtra));
			}
		} else if(ot == new PBString("division")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_division)CreateInstance(typeof(c__n_intlist_division));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_division)CreateInstance(typeof(c__n_intdata_division));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_division_xtra)CreateInstance(typeof(c__n_intdata_division_xtra));
			}
		} else if(ot == new PBString("contact")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_contact)CreateInstance(typeof(c__n_intlist_contact));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_contact)CreateInstance(typeof(c__n_intdata_contact));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_contact_xtra)CreateInstance(typeof(c__n_intdata_contact_xtra));
			}
		} else if(ot == new PBString("address")) {
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_address)CreateInstance(typeof(c__n_intdata_address));
			}
		} else if(ot == new PBString("lead")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_lead)CreateInstance(typeof(c__n_intlist_lead));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_lead)CreateInstance(typeof(c__n_intdata_lead));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_lead_xtra)CreateInstance(typeof(c__n_intdata_lead_xtra));
			}
		} else if(ot == new PBString("problem")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_problem)CreateInstance(typeof(c__n_intlist_problem));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_problem)CreateInstance(typeof(c__n_intdata_problem));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_problem_xtra)CreateInstance(typeof(c__n_intdata_problem_xtra));
			}
		} else if(ot == new PBString("quote")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_quote)CreateInstance(typeof(c__n_intlist_quote));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_quote)CreateInstance(typeof(c__n_intdata_quote));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_quote_xtra)CreateInstance(typeof(c__n_intdata_quote_xtra));
			}
		} else if(ot == new PBString("quoteline")) {
			// The quoteline list and data classes carry the quotelne spelling, while the extra
			// class for format 3 uses quoteline.
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_quotelne)CreateInstance(typeof(c__n_intlist_quotelne));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_quotelne)CreateInstance(typeof(c__n_intdata_quotelne));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_quoteline_xtra)CreateInstance(typeof(c__n_intdata_quoteline_xtra));
			}
		} else if(ot == new PBString("document")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_document)CreateInstance(typeof(c__n_intlist_document));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_document)CreateInstance(typeof(c__n_intdata_document));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_document_xtra)CreateInstance(typeof(c__n_intdata_document_xtra));
			}
		} else if(ot == new PBString("campaign")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_campaign)CreateInstance(typeof(c__n_intlist_campaign));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_campaign)CreateInstance(typeof(c__n_intdata_campaign));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_campaign_xtra)CreateInstance(typeof(c__n_intdata_campaign_xtra));
			}
		} else if(ot == new PBString("campaignactivitycontact")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_campaignactivitycontact)CreateInstance(typeof(c__n_intlist_campaignactivitycontact));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_campaignactivitycontact)CreateInstance(typeof(c__n_intdata_campaignactivitycontact));
			}
		} else if(ot == new PBString("campaignactivity")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_campaignactivity)CreateInstance(typeof(c__n_intlist_campaignactivity));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_campaignactivity)CreateInstance(typeof(c__n_intdata_campaignactivity));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_campaign_xtra)CreateInstance(typeof(c__n_intdata_campaign_xtra));
			}
		} else if(ot == new PBString("mailmerge")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_mailmerge)CreateInstance(typeof(c__n_intlist_mailmerge));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_mailmerge)CreateInstance(typeof(c__n_intdata_mailmerge));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_mailmerge_xtra)CreateInstance(typeof(c__n_intdata_mailmerge_xtra));
			}
		} else if(ot == new PBString("contract")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_contract)CreateInstance(typeof(c__n_intlist_contract));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_contract)CreateInstance(typeof(c__n_intdata_contract));
			}
		} else if(ot == new PBString("inventory")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_inventory)CreateInstance(typeof(c__n_intlist_inventory));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_inventory)CreateInstance(typeof(c__n_intdata_inventory));
			}
		} else if(ot == new PBString("sledger")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_sledger)CreateInstance(typeof(c__n_intlist_sledger));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_sledger)CreateInstance(typeof(c__n_intdata_sledger));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_sledger_xtra)CreateInstance(typeof(c__n_intdata_sledger_xtra));
			}
		} else if(ot == new PBString("pledger")) {
			// pledger offers only the list format here, whereas sledger offers all three.
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_pledger)CreateInstance(typeof(c__n_intlist_pledger));
			}
		} else if(ot == new PBString("proditem")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_proditem)CreateInstance(typeof(c__n_intlist_proditem));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_proditem)CreateInstance(typeof(c__n_intdata_proditem));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_proditem_xtra)CreateInstance(typeof(c__n_intdata_proditem_xtra));
			}
		} else if(ot == new PBString("prodcatg")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_prodcatg)CreateInstance(typeof(c__n_intlist_prodcatg));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_prodcatg)CreateInstance(typeof(c__n_intdata_prodcatg));
			}
			if(format == new PBInt(3)) {
				ret = (c__n_intdata_prodcatg_xtra)CreateInstance(typeof(c__n_intdata_prodcatg_xtra));
			}
		} else if(ot == new PBString("lactnlog")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_lactnlog)CreateInstance(typeof(c__n_intlist_lactnlog));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_lactnlog)CreateInstance(typeof(c__n_intdata_lactnlog));
			}
		} else if(ot == new PBString("pactnlog")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_pactnlog)CreateInstance(typeof(c__n_intlist_pactnlog));
			}
			if(format == new PBInt(2)) {
				ret = (c__n_intdata_pactnlog)CreateInstance(typeof(c__n_intdata_pactnlog));
			}
		} else if(ot == new PBString("report")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_report)CreateInstance(typeof(c__n_intlist_report));
			}
		} else if(ot == new PBString("sqlsyntaxlist")) {
			if(format == new PBInt(1)) {
				ret = (c__n_intlist_sqlsyntax)CreateInstance(typeof(c__n_intlist_sqlsyntax));
			}
		}

		// Reached with ret null for an unknown type or an unsupported format, such as ("address",
		// 1).
		if(!PBSystemFunctions.IsValid(ret)) {
			geterror().throwerror(new PBString("getinternalobject()"), new PBString("Object ") + objecttype + new PBString(" mode ") + PBSystemFunctions.String(format) + new PBString(" could not be created."));
		}

		ret.setapplication(this);

		return ret;
	}
	[PBFunction("getlicensing", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_licensing getlicensing() {
		c__n_internal_licensing ret = null;
		ret = (c__n_internal_licensing)CreateInstance(typeof(c__n_internal_licensing));
		ret.setapplication(this);
		return ret;
	}
	[PBFunction("getversionmanager", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_versionmanager getversionmanager() {
		if(!PBSystemFunctions.IsValid(io_versionmanager)) {
			io_versionmanager = (c__n_internal_versionmanager)CreateInstance(typeof(c__n_internal_versionmanager));
		}

		return io_versionmanager;
	}
	[PBFunction("getsystemoption", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getsystemoption(PBString option) {
		PBString opco = new PBString("");
		return getsystemoption(option, opco);
	}
	[PBFunction("getsystemoption", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getsystemoption(PBString option, PBString opco) {
		PBString value = PBString.DefaultValue;
		PBInt rtn = PBInt.DefaultValue;

		if(!PBSystemFunctions.IsValid(io_systemoptionhandler)) {
			io_systemoptionhandler = (PBOleObject)CreateInstance(typeof(PBOleObject));
			io_systemoptionhandler.connectToNewObject("WeldaVan.Configuration.SystemOptionsManager");
		}

		value = (PBString)io_systemoptionhandler.__invoke_method("getsystemoption", new PBUInt(0x3), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)is_appobjectid, (PBAny)option, (PBAny)opco }), PBBoolean.True);

		return value;
	}
	[PBFunction("getdbxmlapiversion", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getdbxmlapiversion() {
		PBString ret = PBString.DefaultValue;

		do {
			Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)ret };
			Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select \"DBA\".\"db_xmlapi_version\" () from \"SYS\".\"dummy\" " }, (Sybase.PowerBuilder.IPBValue[])null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), (Sybase.PowerBuilder.IPBValue[])null, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.String }, getsystemconnection());
			ret = (PBString)(object)outputValues[0];
		} while(!c__f_validateconnection.f_validateconnection(getsystemconnection()));

		if(PBSystemFunctions.IsNull(ret)) {
			ret = new PBString("");
		}

		return ret;
	}
	[PBFunction("getobjectfactory", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_com_objectfactory getobjectfactory() {
		if(!PBSystemFunctions.IsValid(io_objectfactory)) {
			io_objectfactory = (c__n_com_objectfactory)CreateInstance(typeof(c__n_com_objectfactory));
			io_objectfactory.setinternalapplication(this);
		}

		return io_objectfactory;
	}
	[PBFunction("writelogentry", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong writelogentry(PBString text, PBString section) {
		PBInt rtn = PBInt.DefaultValue;

		if(!PBSystemFunctions.IsValid(io_logfilewriter)) {
			io_logfilewriter = (PBOleObject)CreateInstance(typeof(PBOleObject));
			io_logfilewriter.connectToNewObject("WeldaVan.Configuration.FileLogger");
			io_logfilewriter.__invoke_method("configurexmlapidefaults", new PBUInt(0x0), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[0]), PBBoolean.True);
		}

		if(PBSystemFunctions.IsValid(io_logfilewriter)) {
			io_logfilewriter.__invoke_method("writeline", new PBUInt(0x2), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)text, (PBAny)section }), PBBoolean.True);
		}
		return new PBInt(1);
	}
	[PBFunction("initialiseusingsts", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt initialiseusingsts(PBString as_connectionstring) {
		PBInt ret = PBInt.DefaultValue;
		PBInt nuid = PBInt.DefaultValue;
		c__n_ds uocheck = null;
		c__n_tr LocalTran = null;

		writelogentry(new PBString("Calling Initialise"), log_section);

		try {
			uocheck = (c__n_ds)CreateInstance(typeof(c__n_ds));
			uocheck.DataObject = new PBString("d_system_comaddinregister");
			if(PBSystemFunctions.Len(uocheck.Describe(new PBString("datawindow.syntax"))) <= new PBInt(1)) {
				return new PBInt(-7999);
			}
		} catch(PBThrowableE) {
			return new PBInt(-7998);
		}

		writelogentry(new PBString("Before Load Profile"), log_section);
		ret = getprofile().load();
		writelogentry(new PBString("Load Profile: ") + PBSystemFunctions.String(ret), log_section);
		if(ret < new PBInt(1)) {
			return new PBInt(-9998);
		}

		writelogentry(new PBString("Password: ********"), log_section);
		// The supplied connection string is used for this call only; credentials still come from
		// the stored user id and password.
		ret = getconnectionmanager().initialise(getuserid(), getpassword(), as_connectionstring);
		writelogentry(new PBString("Connection Manager Initialise: ") + PBSystemFunctions.String(ret), log_section);
		if(ret >= new PBInt(0)) {
			ret = getaddinregister().initialise(getconnectionmanager().getsystemconnection());
			ret = getaddinregister().isregistered(getdeveloperid(), getapplicationid());
			if(ret < new PBInt(1)) {
				getconnectionmanager().closesystemconnection();
				ret = new PBInt(-9999);
			}

			ib_haveinitialised = new PBBoolean(true);
		}

		if(ret >= new PBInt(0)) {
			LocalTran = getconnectionmanager().getsystemconnection();
			if(PBSystemFunctions.Trim(is_accountscompany) == new PBString("")) {
				nuid = new PBInt(0);
			} else {
				do {
					Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)nuid };
					Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select count () from dba.homecurrency where opco_code = ", " " }, new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany }, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.Int }, LocalTran);
					nuid = (PBInt)(object)outputValues[0];
				} while(!c__f_validateconnection.f_validateconnection(LocalTran));
			}

			if(nuid == new PBInt(0)) {
				do {
					Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)is_accountscompany };
					Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select min (opco_code) from dba.homecurrency " }, (Sybase.PowerBuilder.IPBValue[])null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), (Sybase.PowerBuilder.IPBValue[])null, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.String }, LocalTran);
					is_accountscompany = (PBString)(object)outputValues[0];
				} while(!c__f_validateconnection.f_validateconnection(LocalTran));
			}

			if(PBSystemFunctions.IsNull(is_accountscompany)) {
				is_accountscompany = new PBString("");
			}
		}

		writelogentry(new PBString("Initialise Return: ") + PBSystemFunctions.String(ret), log_section);

		return ret;
	}
	[PBFunction("setconnectionstring", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBLong setconnectionstring(PBString as_connectionstring) {
		is_connectionstring = as_connectionstring;
		return new PBInt(1);
	}
	[PBFunction("getconnectionstring", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getconnectionstring() {
		// Returns the connection manager's own string, which can differ from what
		// setconnectionstring stored, for example after initialiseusingsts.
		return getconnectionmanager().getconnectionstring();
	}
	[PBFunction("geteventmessage", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBOleObject geteventmessage() {
		if(!PBSystemFunctions.IsValid(io_eventmessage)) {
			io_eventmessage = (PBOleObject)CreateInstance(typeof(PBOleObject));
			io_eventmessage.connectToNewObject("WeldaVan.XmlApi.EventMessage");
		}

		return io_eventmessage;
	}
	[PBFunction("getnewdotnetinstance", new string[] { "string", "n_comobj" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBOleObject getnewdotnetinstance(PBString objectname, c__n_comobj pbcomobject) {
		PBInt ret = PBInt.DefaultValue;
		PBThrowable err = null;
		PBOleObject wrapperobj = null;

		if(!PBSystemFunctions.IsValid(io_dotnetfactory)) {
			io_dotnetfactory = (PBOleObject)CreateInstance(typeof(PBOleObject));
			ret = io_dotnetfactory.connectToNewObject("WeldaVan.Configuration.WrapperFactory");
			if(ret < new PBInt(1)) {
				err = (PBThrowable)CreateInstance(typeof(PBThrowable));
				err.Text = new PBString("Failed to created the .Net XML APIs Wrapper Factory");
				throw new PBThrowableE(err);
			}
		}

		wrapperobj = (PBOleObject)(PBPowerObject)io_dotnetfactory.__invoke_method("getnewwrapper", new PBUInt(0x2), new Sybase.PowerBuilder.PBUnboundedAnyArray(new PBAny[] { (PBAny)objectname, (PBAny)(PBPowerObject)pbcomobject }), PBBoolean.True);

		return wrapperobj;
	}
	[PBFunction("getdbtype", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getdbtype() {
		PBString ret = PBString.DefaultValue;

		do {
			Sybase.PowerBuilder.IPBValue[] outputValues = new Sybase.PowerBuilder.IPBValue[] { (Sybase.PowerBuilder.IPBValue)(object)ret };
			Sybase.PowerBuilder.DB.PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] { "select Current Publisher     from \"dummy\"    " }, (Sybase.PowerBuilder.IPBValue[])null), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), (Sybase.PowerBuilder.IPBValue[])null, outputValues, new Sybase.PowerBuilder.PBDataType[] { Sybase.PowerBuilder.PBDataType.String }, getsystemconnection());
			ret = (PBString)(object)outputValues[0];
		} while(!c__f_validateconnection.f_validateconnection(getsystemconnection()));

		// The checks run in this order so that consolidated, itself longer than three characters,
		// yields C rather than S. A name of four or more characters, such as site01, yields S. One
		// to three characters yield R, and null or empty yields an empty string.
		if(PBSystemFunctions.Lower(ret) == new PBString("consolidated")) {
			return new PBString("C");
		}
		if(PBSystemFunctions.Len(ret) > new PBInt(3)) {
			return new PBString("S");
		}
		if(PBSystemFunctions.IsNull(ret) | ret == new PBString("")) {
			return new PBString("");
		}
		return new PBString("R");
	}
	[PBFunction("getinstallation", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_dotnet_installation getinstallation() {
		if(!PBSystemFunctions.IsValid(io_installation)) {
			io_installation = (c__n_dotnet_installation)CreateInstance(typeof(c__n_dotnet_installation));
			io_installation.initialise();
		}

		return io_installation;
	}
	[PBFunction("getdotnetprofile", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_dotnet_profile getdotnetprofile() {
		if(!PBSystemFunctions.IsValid(io_dotnetprofile)) {
			io_dotnetprofile = (c__n_dotnet_profile)CreateInstance(typeof(c__n_dotnet_profile));
		}

		return io_dotnetprofile;
	}
	[PBFunction("setdisconnected", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setdisconnected(PBBoolean disconnected) {
		PBOleObject cho = null;

		PBInt rtn = PBInt.DefaultValue;

		ib_disconnected = disconnected;
		if(disconnected) {
			cho = (PBOleObject)CreateInstance(typeof(PBOleObject));
			rtn = cho.connectToNewObject("WeldaVan.Configuration.PBConnectionHandler");
			if(rtn != new PBInt(0)) {
				return new PBInt(-1);
			}

			rtn = (PBInt)cho[new PBString("notifydisconnected"), PBBoolean.True];
			return rtn;
		}

		return PBInt.DefaultValue;
	}
	[PBFunction("performislivequery", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt performislivequery() {
		PBBoolean IsLive = PBBoolean.DefaultValue;

		IsLive = getconnectionmanager().getsystemconnection().of_isconnectionlive();
		if(IsLive) {
			return new PBInt(1);
		}

		return new PBInt(0);
	}
	[PBFunction("getlasterrortext", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getlasterrortext() {
		return getconnectionmanager().is_lasterrortext;
	}
	[PBFunction("getpbdpath", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBString getpbdpath() {
		return is_pbdpath;
	}
	[PBFunction("setpbdpath", new string[] { "string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setpbdpath(PBString as_pbdpath) {
		is_pbdpath = as_pbdpath;
		return buildlibrarylist();
	}
	[PBFunction("buildlibrarylist", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt buildlibrarylist() {
		PBLong ret = PBLong.DefaultValue;
		PBString LibList = PBString.DefaultValue;
		PBString PBDpathWithFile = PBString.DefaultValue;
		PBInt I = PBInt.DefaultValue;

		// An empty path means no version folder is configured, so the current library list is
		// kept.
		if(getpbdpath() == new PBString("")) {
			return new PBInt(1);
		}

		// The folder is the installation's version-specific common files path plus the pbd path,
		// each ending in a backslash. For example, a common path X and a pbd path 7 give X\7\.
		PBDpathWithFile = getinstallation().getinstallationstringbyname("xmlapiversionspecificcommonfilespath");
		PBDpathWithFile = c__f_addbackslashtopath.f_addbackslashtopath(PBDpathWithFile);
		PBDpathWithFile = PBDpathWithFile + getpbdpath();
		PBDpathWithFile = c__f_addbackslashtopath.f_addbackslashtopath(PBDpathWithFile);

		// Seven libraries are joined by commas with none after the last; the text must match the
		// current list exactly for the equality check below to skip the reset.
		LibList = PBDpathWithFile + "dotnetxmlapi.pbd,";
		LibList = LibList + PBDpathWithFile + "prospcom.pbd,";
		LibList = LibList + PBDpathWithFile + "adminobj.pbd,";
		LibList = LibList + PBDpathWithFile + "intnlobj.pbd,";
		LibList = LibList + PBDpathWithFile + "intdw.pbd,";
		LibList = LibList + PBDpathWithFile + "combase.pbd,";
		LibList = LibList + PBDpathWithFile + "compfc.pbd";

		// An identical current list returns 1 without calling SetLibraryList.
		if(Sybase.PowerBuilder.PBSystemFunctions.GetLibraryList() == LibList) {
			ret = new PBInt(1);
		} else {
			ret = new PBInt(-1);

			// SetLibraryList is tried up to 100 times with a 10 ms pause after each failure, about
			// one second at most, and the loop stops at the first result of 1.
			for(I = new PBInt(1); I <= new PBInt(100); I += (PBInt)(short)1) {
				ret = Sybase.PowerBuilder.PBSystemFunctions.SetLibraryList(LibList);
				if(ret == new PBInt(1)) {
					break;
				}

				System.Threading.Thread.Sleep((int)new PBInt(10));
			}
		}

		// Any other final value is reported through throwerror with the code and also returned,
		// converted to an integer.
		if(ret != new PBInt(1)) {
			geterror().throwerror(getappname(), new PBString("Failed to set .Net XML API library list with error code ") + PBSystemFunctions.String(ret) + new PBString("."));
			return (PBInt)ret;
		}

		return new PBInt(1);
	}
	[PBFunction("reconnect", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt reconnect() {
		PBInt ret = PBInt.DefaultValue;

		ret = getconnectionmanager().initialise(getuserid(), getpassword(), is_connectionstring, new PBBoolean(true));
		if(ret >= new PBInt(0)) {
			return new PBInt(1);
		}

		return ret;
	}
	[PBFunction("setappobjectid", new string[] { "ref string" }, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt setappobjectid(ref PBString appobjectid) {
		is_appobjectid = appobjectid;
		return new PBInt(1);
	}
	[PBEvent("create")]
	public override void create() {
		base.create();
		TriggerEvent(new PBString("constructor"));
	}
	[PBEvent("destroy")]
	public override void destroy() {
		TriggerEvent(new PBString("destructor"));
		base.destroy();
	}
	[PBEventToken(PBEventTokens.DESTRUCTOR)]
	[PBEvent("destructor")]
	public override PBLong destructor() {
		PBLong dummy = PBLong.DefaultValue;

		if(PBSystemFunctions.IsValid(io_objectfactory)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_objectfactory);
		}

		if(PBSystemFunctions.IsValid(io_connectionmanager)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_connectionmanager);
		}

		if(PBSystemFunctions.IsValid(io_versionmanager)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_versionmanager);
		}

		if(PBSystemFunctions.IsValid(io_profile)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_profile);
		}

		if(PBSystemFunctions.IsValid(io_eventmessage)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_eventmessage);
		}

		if(PBSystemFunctions.IsValid(io_addinregister)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_addinregister);
		}

		if(PBSystemFunctions.IsValid(io_autoincrement)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_autoincrement);
		}

		if(PBSystemFunctions.IsValid(io_error)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_error);
		}

		if(PBSystemFunctions.IsValid(io_dotnetfactory)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_dotnetfactory);
		}

		if(PBSystemFunctions.IsValid(io_installation)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_installation);
		}

		if(PBSystemFunctions.IsValid(io_dotnetprofile)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_dotnetprofile);
		}

		if(PBSystemFunctions.IsValid(io_systemoptionhandler)) {
			((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(io_systemoptionhandler);
		}

		return new Sybase.PowerBuilder.PBLong(0);
	}
	[PBEvent("constructor")]
	[PBEventToken(PBEventTokens.CONSTRUCTOR)]
	public override PBLong constructor() {
		PBLong dummy = PBLong.DefaultValue;

		// Licensing is created during construction, so it is bound to this object through
		// setapplication from the start.
		io_licensing = getlicensing();

		return new PBInt(1);
	}
	/// <summary>
	/// The field initialisers above, which create io_appsettings and io_activekey, run before
	/// _init.
	/// </summary>
	public c__n_internal_application() {
		_init();
	}
	/// <summary>
	/// Converts a PowerBuilder Any. An unbounded Any array is unpacked into a new instance, and
	/// null is returned when FromUnboundedAnyArray reports 0 or less. Any other value is cast
	/// directly, which throws InvalidCastException when it is a non-null value of another type.
	/// </summary>
	public static explicit operator c__n_internal_application(PBAny v) {
		if(v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray array = (PBUnboundedAnyArray)v.Value;
			c__n_internal_application p = new c__n_internal_application();
			if(p.FromUnboundedAnyArray(array) > 0) {
				return p;
			}

			return null;
		} else {
			return (c__n_internal_application)v.Value;
		}
	}
}
