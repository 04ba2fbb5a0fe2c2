/*
 * Wraps c__n_comdata_contract and forwards load(int) to it inside the instance's session. The
 * instance comes from the public constructor in the current session, or from the internal
 * constructor.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contract : n_comdataobj_detail {
public n_comdata_contract() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contract)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contract), GetType().Name == "n_comdata_contract");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contract(c__n_comdata_contract nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
// The returned PowerBuilder value is cast to int before the previous session comes back.
li_return = (int)((c__n_comdata_contract)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
