/*
 * Wraps an instance of c__n_comdata_divproditemgroup in the .NET class
 * n_comdataa_divproditemgroup. It exposes a load by an int and a string key, and
 * deleterowmovechildren. Each call switches to the instance's session, wraps its arguments, calls
 * the instance, casts the result and restores the previous session.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdataa_divproditemgroup : n_comdataobj_detail {
public n_comdataa_divproditemgroup() {
c__dotnetxmlapi.InitAssembly();
// The created type is c__n_comdata_divproditemgroup. The flag compares the runtime name with this
// class's own name, so it is true only for an exact n_comdataa_divproditemgroup.
__nvo__ = (c__n_comdata_divproditemgroup)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_divproditemgroup), GetType().Name == "n_comdataa_divproditemgroup");
c__dotnetxmlapi.RestoreOldSession();
}

/// <summary>
/// The internal constructor takes a c__n_comdata_divproditemgroup, the same type the public
/// constructor creates.
/// </summary>
internal n_comdataa_divproditemgroup(c__n_comdata_divproditemgroup nvo) {
this.__nvo__ = nvo;
}

public virtual int load(int divno, string groupcode) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
int ll_return;
Sybase.PowerBuilder.PBLong __arg_divno = new Sybase.PowerBuilder.PBLong(divno);
Sybase.PowerBuilder.PBString __arg_groupcode = new Sybase.PowerBuilder.PBString(groupcode);
ll_return = (int)((c__n_comdata_divproditemgroup)this.__nvo__).load(__arg_divno, __arg_groupcode);
c__dotnetxmlapi.RestoreOldSession();
return ll_return;
}

public virtual short deleterowmovechildren(int row, string moveto) {
c__dotnetxmlapi.InitSession(__nvo__.Session);
short li_rc;
Sybase.PowerBuilder.PBLong __arg_row = new Sybase.PowerBuilder.PBLong(row);
Sybase.PowerBuilder.PBString __arg_moveto = new Sybase.PowerBuilder.PBString(moveto);
// Sends the row number as a PBLong and moveto as a PBString, and returns the wrapped call's result
// cast to short.
li_rc = (short)((c__n_comdata_divproditemgroup)this.__nvo__).deleterowmovechildren(__arg_row, __arg_moveto);
c__dotnetxmlapi.RestoreOldSession();
return li_rc;
}}}
