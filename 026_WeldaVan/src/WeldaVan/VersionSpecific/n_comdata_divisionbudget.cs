/*
 * Wraps c__n_comdata_divisionbudget so that .NET code can load it by an int budget id. The call
 * runs in the instance's own session, and the previous session is restored afterwards.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_divisionbudget : n_comdataobj_detail {
public n_comdata_divisionbudget() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_divisionbudget)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_divisionbudget), GetType().Name == "n_comdata_divisionbudget");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_divisionbudget(c__n_comdata_divisionbudget nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int budgetid) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_budgetid = new Sybase.PowerBuilder.PBLong(budgetid);
// The explicit cast converts the PowerBuilder result to int.
ll_return = (int)((c__n_comdata_divisionbudget)this.__nvo__).load(__arg_budgetid);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}}}
