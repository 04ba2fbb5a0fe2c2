/*
 * Wraps c__n_comdata_division with a load by int id and a one-argument addnote. Each call switches
 * to the instance's session, wraps the argument, calls the instance, casts the result and restores
 * the previous session.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_division : n_comdataobj_detail {
public n_comdata_division() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_division)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_division), GetType().Name == "n_comdata_division");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_division(c__n_comdata_division nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int divisionid) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ls_return;
Sybase.PowerBuilder.PBLong __arg_divisionid = new Sybase.PowerBuilder.PBLong(divisionid);
ls_return = (int)((c__n_comdata_division)this.__nvo__).load(__arg_divisionid);
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}

public virtual short addnote(string note) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_return;
Sybase.PowerBuilder.PBString __arg_note = new Sybase.PowerBuilder.PBString(note);
// addnote returns a short, cast from the PowerBuilder result, while load returns an int.
li_return = (short)((c__n_comdata_division)this.__nvo__).addnote(__arg_note);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
