/*
 * Wraps c__n_comdata_document and forwards load(int) to it inside the instance's session. The
 * instance comes from either constructor.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_document : n_comdataobj_detail {
public n_comdata_document() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_document)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_document), GetType().Name == "n_comdata_document");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_document(c__n_comdata_document nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int id) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_id = new Sybase.PowerBuilder.PBLong(id);
// The id crosses as a PBLong, and the result is cast back to int.
ll_return = (int)((c__n_comdata_document)this.__nvo__).load(__arg_id);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
