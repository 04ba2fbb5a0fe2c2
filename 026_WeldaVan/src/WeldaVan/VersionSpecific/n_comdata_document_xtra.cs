/*
 * Wraps c__n_comdata_document_xtra and forwards load(int) to it. The call runs between InitSession
 * on the instance's session and RestoreOldSession.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_document_xtra : n_comdataobj_detail {
public n_comdata_document_xtra() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_document_xtra)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_document_xtra), GetType().Name == "n_comdata_document_xtra");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_document_xtra(c__n_comdata_document_xtra nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int li_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
// The explicit cast converts the PowerBuilder return value to int.
li_return = (int)((c__n_comdata_document_xtra)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
