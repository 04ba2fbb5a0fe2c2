/*
 * Connects n_comlist_campaignactivity to an inner c__n_comlist_campaignactivity object and adds
 * nothing beyond its constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_campaignactivity : n_comdataobj_list
    {

        public n_comlist_campaignactivity()
        {
            // InitAssembly runs before the inner object is created, and RestoreOldSession follows
            // once __nvo__ is set.
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_campaignactivity)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_campaignactivity),  GetType().Name == "n_comlist_campaignactivity");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_campaignactivity(c__n_comlist_campaignactivity nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_campaignactivity

}
