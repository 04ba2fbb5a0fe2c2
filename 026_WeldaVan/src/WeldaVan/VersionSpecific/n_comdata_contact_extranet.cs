/*
 * Exposes the load of c__n_comdata_contact_extranet to .NET code through a plain int argument. The
 * instance lives in the inherited __nvo__ field and is either created in the current session or
 * passed to the internal constructor.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contact_extranet : n_comdataobj_detail {
public n_comdata_contact_extranet() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contact_extranet)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contact_extranet), GetType().Name == "n_comdata_contact_extranet");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contact_extranet(c__n_comdata_contact_extranet nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int contno) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
// The int is wrapped as a PBLong before it crosses into the PowerBuilder call.
Sybase.PowerBuilder.PBLong __arg_contno = new Sybase.PowerBuilder.PBLong(contno);
ll_return = (int)((c__n_comdata_contact_extranet)this.__nvo__).load(__arg_contno);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
