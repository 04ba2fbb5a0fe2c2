/*
 * Binds n_comlist_divproditemgroup to an inner c__n_comlist_divproditemgroup object and adds no
 * members beyond its constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_divproditemgroup : n_comdataobj_list
    {

        public n_comlist_divproditemgroup()
        {
            c__dotnetxmlapi.InitAssembly();
            // A new inner object is created in the current session, with the flag true only for an
            // exact n_comlist_divproditemgroup.
            this.__nvo__ = 
                (c__n_comlist_divproditemgroup)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_divproditemgroup),  GetType().Name == "n_comlist_divproditemgroup");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_divproditemgroup(c__n_comlist_divproditemgroup nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_divproditemgroup

}
