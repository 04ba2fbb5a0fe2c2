/*
 * Binds the list class n_comlist_addphone to an inner c__n_comlist_addphone object and declares no
 * members beyond its two constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_addphone : n_comdataobj_list
    {

        public n_comlist_addphone()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_addphone)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_addphone),  GetType().Name == "n_comlist_addphone");
            c__dotnetxmlapi.RestoreOldSession();
        }

        /// <summary>
        /// Adopts an inner object that already exists instead of asking the session for a new one.
        /// </summary>
        internal n_comlist_addphone(c__n_comlist_addphone nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_addphone

}
