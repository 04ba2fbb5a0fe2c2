/*
 * Binds n_comlist_divcostcentre to an inner c__n_comlist_divcostcentre object and adds no members
 * beyond its constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_divcostcentre : n_comdataobj_list
    {

        public n_comlist_divcostcentre()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_divcostcentre)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_divcostcentre),  GetType().Name == "n_comlist_divcostcentre");
            c__dotnetxmlapi.RestoreOldSession();
        }

        /// <summary>
        /// Adopts an inner object the caller already holds instead of creating one.
        /// </summary>
        internal n_comlist_divcostcentre(c__n_comlist_divcostcentre nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_divcostcentre

}
