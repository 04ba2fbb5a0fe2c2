/*
 * Wraps c__n_comdata_custom and forwards calls to it inside the instance's session. There are two
 * initialise overloads, one taking a syntax string and one taking a table and report name. The
 * other calls are a load that takes a string array, setdefaultvalue and setincrementfield. Each
 * method wraps its arguments in PowerBuilder types, calls the instance and casts the result back.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_custom : n_comdataobj_detail {
public n_comdata_custom() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_custom)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_custom), GetType().Name == "n_comdata_custom");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_custom(c__n_comdata_custom nvo) {
this.__nvo__ = nvo;
}

/// <summary>
/// A single string goes to the one-argument initialise. The two-string overload below calls the
/// two-argument initialise instead.
/// </summary>
public virtual int initialise(string syntax) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_rc;
Sybase.PowerBuilder.PBString __arg_syntax = new Sybase.PowerBuilder.PBString(syntax);
li_rc = (int)((c__n_comdata_custom)this.__nvo__).initialise(__arg_syntax);
c__dotnetxmlapi.RestoreOldSession();
return li_rc;
}

public virtual int initialise(string tablename, string reportname) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBString __arg_tablename = new Sybase.PowerBuilder.PBString(tablename);
Sybase.PowerBuilder.PBString __arg_reportname = new Sybase.PowerBuilder.PBString(reportname);
li_return = (int)((c__n_comdata_custom)this.__nvo__).initialise(__arg_tablename, __arg_reportname);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

public virtual int load(string[] args) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
// A new PBUnboundedStringArray is built on every call. args is given to AssignTranspose only when
// it is not null, so a null args leaves the new array as constructed.
Sybase.PowerBuilder.PBArray __arg_args = new Sybase.PowerBuilder.PBUnboundedStringArray();
if (args != null) {__arg_args.AssignTranspose(args, false);}
// The wrapped method called here is load_1_345252223, not load.
li_return = (int)((c__n_comdata_custom)this.__nvo__).load_1_345252223(__arg_args);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

/// <summary>
/// Returns the string result of the wrapped setdefaultvalue as it comes back, after the session is
/// restored.
/// </summary>
public virtual string setdefaultvalue(string columnname, string defaultvalue) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
string ls_return;
Sybase.PowerBuilder.PBString __arg_columnname = new Sybase.PowerBuilder.PBString(columnname);
Sybase.PowerBuilder.PBString __arg_defaultvalue = new Sybase.PowerBuilder.PBString(defaultvalue);
ls_return = (string)((c__n_comdata_custom)this.__nvo__).setdefaultvalue(__arg_columnname, __arg_defaultvalue);
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}

public virtual int setincrementfield(string dbfieldname) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBString __arg_dbfieldname = new Sybase.PowerBuilder.PBString(dbfieldname);
li_return = (int)((c__n_comdata_custom)this.__nvo__).setincrementfield(__arg_dbfieldname);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
