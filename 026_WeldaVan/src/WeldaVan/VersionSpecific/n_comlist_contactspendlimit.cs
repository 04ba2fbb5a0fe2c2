/*
 * Binds n_comlist_contactspendlimit to an inner c__n_comlist_contactspendlimit object and adds no
 * members beyond its constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_contactspendlimit : n_comdataobj_list
    {

        public n_comlist_contactspendlimit()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when this object is exactly n_comlist_contactspendlimit, not a
            // subclass.
            this.__nvo__ = 
                (c__n_comlist_contactspendlimit)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_contactspendlimit),  GetType().Name == "n_comlist_contactspendlimit");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_contactspendlimit(c__n_comlist_contactspendlimit nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_contactspendlimit

}
