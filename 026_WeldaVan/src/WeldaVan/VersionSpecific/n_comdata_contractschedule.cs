/*
 * Wraps c__n_comdata_contractschedule with two calls: load by int id and changestatus by a string
 * code. Both switch to the wrapped instance's session, wrap the argument, call the same-named
 * method, cast the result to int and restore the previous session.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contractschedule : n_comdataobj_detail {
public n_comdata_contractschedule() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contractschedule)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contractschedule), GetType().Name == "n_comdata_contractschedule");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contractschedule(c__n_comdata_contractschedule nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
li_return = (int)((c__n_comdata_contractschedule)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

/// <summary>
/// Forwards the status code as a PBString. The int result comes straight from the wrapped
/// changestatus, and this code does not check it.
/// </summary>
public virtual int changestatus(string statuscode) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBString __arg_statuscode = new Sybase.PowerBuilder.PBString(statuscode);
li_return = (int)((c__n_comdata_contractschedule)this.__nvo__).changestatus(__arg_statuscode);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
