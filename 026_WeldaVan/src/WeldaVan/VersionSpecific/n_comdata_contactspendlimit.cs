/*
 * Wraps c__n_comdata_contactspendlimit so that .NET code can load it by an int key. The call runs
 * inside the wrapped instance's own session, and the previous session is restored afterwards.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contactspendlimit : n_comdataobj_detail {
public n_comdata_contactspendlimit() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contactspendlimit)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contactspendlimit), GetType().Name == "n_comdata_contactspendlimit");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contactspendlimit(c__n_comdata_contactspendlimit nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int limitid) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ls_return;
// limitid is wrapped as a PBLong, and the result is cast back to int.
Sybase.PowerBuilder.PBLong __arg_limitid = new Sybase.PowerBuilder.PBLong(limitid);
ls_return = (int)((c__n_comdata_contactspendlimit)this.__nvo__).load(__arg_limitid);
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}}}
