/*
 * Wraps a runtime n_comlist_sqlsyntax object and adds one call that hands it a SQL syntax string,
 * switching to the object's session for the call and back afterwards.
 */
namespace WeldaVan.VersionSpecific
{
    // PowerBuilder User Object: n_comlist_sqlsyntax
    #pragma warning disable CS0108, CS0114
    [global::System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_sqlsyntax : n_comdataobj_list
    {
        public n_comlist_sqlsyntax()
        {
            c__dotnetxmlapi.InitAssembly();
            // True only for the exact class name n_comlist_sqlsyntax.
            base.__nvo__ = (c__n_comlist_sqlsyntax)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comlist_sqlsyntax), this.GetType().Name == "n_comlist_sqlsyntax");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_sqlsyntax(c__n_comlist_sqlsyntax nvo)
        {
            base.__nvo__ = nvo;
        }

        public virtual short generatefromsyntax(string sqlsyntax)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short __result;
            var _sqlsyntax = new global::Sybase.PowerBuilder.PBString(sqlsyntax);
            // The syntax text is passed unchanged as a PBString, and the runtime's short status is
            // returned as it comes.
            __result = (short)((c__n_comlist_sqlsyntax)this.__nvo__).generatefromsyntax(_sqlsyntax);
            c__dotnetxmlapi.RestoreOldSession();
            return __result;
        }

    }
    #pragma warning restore CS0108, CS0114
}
