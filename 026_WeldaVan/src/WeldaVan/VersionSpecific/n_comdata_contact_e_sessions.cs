/*
 * Wraps c__n_comdata_contact_e_sessions in a .NET class with no methods of its own. The public
 * constructor creates the instance in the current PowerBuilder session, and the internal one
 * adopts an existing instance.
 */
namespace WeldaVan.VersionSpecific {
[System.Diagnostics.DebuggerStepThrough()]public class n_comdata_contact_e_sessions : n_comdataobj_detail {
public n_comdata_contact_e_sessions() {
c__dotnetxmlapi.InitAssembly();
__nvo__ = (c__n_comdata_contact_e_sessions)((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).CreateInstance(typeof(c__n_comdata_contact_e_sessions), GetType().Name == "n_comdata_contact_e_sessions");
c__dotnetxmlapi.RestoreOldSession();
}

internal n_comdata_contact_e_sessions(c__n_comdata_contact_e_sessions nvo) {
this.__nvo__ = nvo;
}
}}
