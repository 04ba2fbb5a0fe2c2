/*
 * Wraps c__n_comdata_contactb2c and exposes three calls on it: load by id, addnote and getnotepad.
 * Every method follows the same steps: switch to the instance's session, wrap the arguments, call,
 * cast the result and restore the session. The instance sits in the inherited __nvo__ field.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contactb2c : n_comdataobj_detail {
public n_comdata_contactb2c() {
c__dotnetxmlapi.InitAssembly();
// The flag is true only for an exact n_comdata_contactb2c, not for a derived type.
__nvo__ = (c__n_comdata_contactb2c)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contactb2c), GetType().Name == "n_comdata_contactb2c");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contactb2c(c__n_comdata_contactb2c nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int contactid) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ls_return;
Sybase.PowerBuilder.PBLong __arg_contactid = new Sybase.PowerBuilder.PBLong(contactid);
ls_return = (int)((c__n_comdata_contactb2c)this.__nvo__).load(__arg_contactid);
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}

public virtual short addnote(string note) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_return;
Sybase.PowerBuilder.PBString __arg_note = new Sybase.PowerBuilder.PBString(note);
li_return = (short)((c__n_comdata_contactb2c)this.__nvo__).addnote(__arg_note);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

public virtual string getnotepad() {
c__dotnetxmlapi.InitSession(__nvo__.Session);
string ls_return;
// getnotepad takes no arguments, so only the string cast stands between the call and the session
// restore.
ls_return = (string)((c__n_comdata_contactb2c)this.__nvo__).getnotepad();
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}}}
