/*
 * Binds n_comlist_divisionbudget to an inner c__n_comlist_divisionbudget object; all other members
 * come from n_comdataobj_list.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_divisionbudget : n_comdataobj_list
    {

        public n_comlist_divisionbudget()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_divisionbudget)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_divisionbudget),  GetType().Name == "n_comlist_divisionbudget");
            c__dotnetxmlapi.RestoreOldSession();
        }

        /// <summary>
        /// Wraps an existing inner object, so the session is neither initialised nor restored on
        /// this path.
        /// </summary>
        internal n_comlist_divisionbudget(c__n_comlist_divisionbudget nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_divisionbudget

}
