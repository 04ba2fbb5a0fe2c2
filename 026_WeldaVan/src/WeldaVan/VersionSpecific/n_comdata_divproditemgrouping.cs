/*
 * Wraps c__n_comdata_divproditemgrouping, whose load takes a four-part key: one int and three
 * strings. Each part is wrapped as a PowerBuilder value, and the call runs inside the instance's
 * session before the previous session is restored.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_divproditemgrouping : n_comdataobj_detail {
public n_comdata_divproditemgrouping() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_divproditemgrouping)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_divproditemgrouping), GetType().Name == "n_comdata_divproditemgrouping");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_divproditemgrouping(c__n_comdata_divproditemgrouping nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int divno, string groupcode, string opcocode, string prodref) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_divno = new Sybase.PowerBuilder.PBLong(divno);
Sybase.PowerBuilder.PBString __arg_groupcode = new Sybase.PowerBuilder.PBString(groupcode);
Sybase.PowerBuilder.PBString __arg_opcocode = new Sybase.PowerBuilder.PBString(opcocode);
Sybase.PowerBuilder.PBString __arg_prodref = new Sybase.PowerBuilder.PBString(prodref);
// The four wrapped values are passed in the same order as the parameters: divno, groupcode,
// opcocode, prodref.
ll_return = (int)((c__n_comdata_divproditemgrouping)this.__nvo__).load(__arg_divno, __arg_groupcode, __arg_opcocode, __arg_prodref);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
