/*
 * Wraps c__n_comdata_contcostcspndlmts, whose load takes a two-part key: an int and a string. Each
 * call switches to the instance's session, wraps both parts as PowerBuilder values, forwards them
 * and restores the previous session.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contcostcspndlmts : n_comdataobj_detail {
public n_comdata_contcostcspndlmts() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contcostcspndlmts)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contcostcspndlmts), GetType().Name == "n_comdata_contcostcspndlmts");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contcostcspndlmts(c__n_comdata_contcostcspndlmts nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int contno, string divcostcode) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_contno = new Sybase.PowerBuilder.PBLong(contno);
Sybase.PowerBuilder.PBString __arg_divcostcode = new Sybase.PowerBuilder.PBString(divcostcode);
// The two key parts are passed in the order they arrive, contno first and then divcostcode.
ll_return = (int)((c__n_comdata_contcostcspndlmts)this.__nvo__).load(__arg_contno, __arg_divcostcode);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
