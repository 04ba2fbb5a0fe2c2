/*
 * Wraps c__n_comdata_divcostcentre, whose load takes an int and a string as its key. Both values
 * are wrapped as PowerBuilder types and forwarded inside the instance's session, and the previous
 * session is restored after the call.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_divcostcentre : n_comdataobj_detail {
public n_comdata_divcostcentre() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_divcostcentre)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_divcostcentre), GetType().Name == "n_comdata_divcostcentre");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_divcostcentre(c__n_comdata_divcostcentre nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int divno, string costcentrecode) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_divno = new Sybase.PowerBuilder.PBLong(divno);
Sybase.PowerBuilder.PBString __arg_costcentrecode = new Sybase.PowerBuilder.PBString(costcentrecode);
// divno goes first and costcentrecode second, in the order the caller gives them.
ll_return = (int)((c__n_comdata_divcostcentre)this.__nvo__).load(__arg_divno, __arg_costcentrecode);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
