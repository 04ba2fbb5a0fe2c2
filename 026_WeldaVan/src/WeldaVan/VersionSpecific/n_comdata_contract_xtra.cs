/*
 * Wraps c__n_comdata_contract_xtra and forwards a single load(int) call to it. The call runs
 * between InitSession on the instance's session and RestoreOldSession.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contract_xtra : n_comdataobj_detail {
public n_comdata_contract_xtra() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contract_xtra)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contract_xtra), GetType().Name == "n_comdata_contract_xtra");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contract_xtra(c__n_comdata_contract_xtra nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
li_return = (int)((c__n_comdata_contract_xtra)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
