/*
 * Binds n_comlist_contractschedule to an inner c__n_comlist_contractschedule object and declares
 * nothing beyond its two constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_contractschedule : n_comdataobj_list
    {

        public n_comlist_contractschedule()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_contractschedule)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_contractschedule),  GetType().Name == "n_comlist_contractschedule");
            c__dotnetxmlapi.RestoreOldSession();
        }

        /// <summary>
        /// Wraps an existing inner object; the session is neither initialised nor restored on this
        /// path.
        /// </summary>
        internal n_comlist_contractschedule(c__n_comlist_contractschedule nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_contractschedule

}
