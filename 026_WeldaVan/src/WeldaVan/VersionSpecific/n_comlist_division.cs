/*
 * Binds n_comlist_division to an inner c__n_comlist_division object and declares nothing beyond
 * its two constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_division : n_comdataobj_list
    {

        public n_comlist_division()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when this object is exactly n_comlist_division.
            this.__nvo__ = 
                (c__n_comlist_division)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_division),  GetType().Name == "n_comlist_division");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_division(c__n_comlist_division nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_division

}
