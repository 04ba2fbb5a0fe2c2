/*
 * Wraps the PowerBuilder object c__n_comdata_contact so that .NET callers can use plain int,
 * string and DateTime arguments. Each public method first switches to the wrapped instance's
 * session. It then wraps its arguments in PowerBuilder value types, calls the matching method on
 * the instance, casts the result back and restores the previous session. The instance is held in
 * the inherited __nvo__ field, which either constructor sets.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contact : n_comdataobj_detail {
public n_comdata_contact() {
c__dotnetxmlapi.InitAssembly();
// The bool argument is true only when the runtime type is exactly n_comdata_contact, so a derived
// class passes false. InitAssembly runs before the instance is created and RestoreOldSession runs
// after it.
__nvo__ = (c__n_comdata_contact)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contact), GetType().Name == "n_comdata_contact");
c__dotnetxmlapi.RestoreOldSession();
}

/// <summary>
/// Adopts an instance that already exists. It creates no new instance and does no session
/// switching.
/// </summary>
internal n_comdata_contact(c__n_comdata_contact nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int contactid) {
// Switching to __nvo__.Session before the call and restoring afterwards keeps the call inside the
// session that owns the instance. There is no try/finally, so the restore runs only when the call
// returns without throwing.
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ls_return;
Sybase.PowerBuilder.PBLong __arg_contactid = new Sybase.PowerBuilder.PBLong(contactid);
ls_return = (int)((c__n_comdata_contact)this.__nvo__).load(__arg_contactid);
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}

public virtual short addnote(string note) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_return;
Sybase.PowerBuilder.PBString __arg_note = new Sybase.PowerBuilder.PBString(note);
li_return = (short)((c__n_comdata_contact)this.__nvo__).addnote(__arg_note);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

public virtual string getnotepad() {
c__dotnetxmlapi.InitSession(__nvo__.Session);
string ls_return;
ls_return = (string)((c__n_comdata_contact)this.__nvo__).getnotepad();
c__dotnetxmlapi.RestoreOldSession();
return ls_return;
}

public virtual short addnote(string note, string spokecode) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_return;
Sybase.PowerBuilder.PBString __arg_note = new Sybase.PowerBuilder.PBString(note);
Sybase.PowerBuilder.PBString __arg_spokecode = new Sybase.PowerBuilder.PBString(spokecode);
li_return = (short)((c__n_comdata_contact)this.__nvo__).addnote(__arg_note, __arg_spokecode);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}

/// <summary>
/// Date and time come in as two separate DateTime values. They are wrapped one by one as PBDate and
/// PBTime before the five-argument addnote overload is called.
/// </summary>
public virtual short addnote(string note, string spokecode, string recalluser, System.DateTime recalldate, System.DateTime recalltime) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_return;
Sybase.PowerBuilder.PBString __arg_note = new Sybase.PowerBuilder.PBString(note);
Sybase.PowerBuilder.PBString __arg_spokecode = new Sybase.PowerBuilder.PBString(spokecode);
Sybase.PowerBuilder.PBString __arg_recalluser = new Sybase.PowerBuilder.PBString(recalluser);
Sybase.PowerBuilder.PBDate __arg_recalldate = new Sybase.PowerBuilder.PBDate(recalldate);
Sybase.PowerBuilder.PBTime __arg_recalltime = new Sybase.PowerBuilder.PBTime(recalltime);
li_return = (short)((c__n_comdata_contact)this.__nvo__).addnote(__arg_note, __arg_spokecode, __arg_recalluser, __arg_recalldate, __arg_recalltime);
c__dotnetxmlapi.RestoreOldSession();
return li_return;
}}}
