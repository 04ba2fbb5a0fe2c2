/*
 * Wraps c__n_comdata_deliverylocations so that .NET code can load it by an int location id. The
 * call runs in the wrapped instance's session, and the previous session is restored afterwards.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_deliverylocations : n_comdataobj_detail {
public n_comdata_deliverylocations() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_deliverylocations)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_deliverylocations), GetType().Name == "n_comdata_deliverylocations");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_deliverylocations(c__n_comdata_deliverylocations nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int locationid) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
// locationid is wrapped as a PBLong, and the result is cast back to int.
Sybase.PowerBuilder.PBLong __arg_locationid = new Sybase.PowerBuilder.PBLong(locationid);
ll_return = (int)((c__n_comdata_deliverylocations)this.__nvo__).load(__arg_locationid);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
