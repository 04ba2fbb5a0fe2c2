/*
 * Wraps c__n_comdata_contractschedule_xtra and forwards load(int) to it. The call runs inside the
 * instance's session, and the previous session is restored when the call returns.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contractschedule_xtra : n_comdataobj_detail {
public n_comdata_contractschedule_xtra() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contractschedule_xtra)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contractschedule_xtra), GetType().Name == "n_comdata_contractschedule_xtra");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contractschedule_xtra(c__n_comdata_contractschedule_xtra nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
// The cast converts the PowerBuilder return value to int before the session restore.
li_return = (int)((c__n_comdata_contractschedule_xtra)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
