/*
 * Connects n_comlist_campaignactivitycontact to an inner c__n_comlist_campaignactivitycontact
 * object; the class has only its two constructors.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_campaignactivitycontact : n_comdataobj_list
    {

        public n_comlist_campaignactivitycontact()
        {
            c__dotnetxmlapi.InitAssembly();
            // The flag is true only when GetType().Name is exactly
            // n_comlist_campaignactivitycontact, so subclasses pass false.
            this.__nvo__ = 
                (c__n_comlist_campaignactivitycontact)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_campaignactivitycontact),  GetType().Name == "n_comlist_campaignactivitycontact");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_campaignactivitycontact(c__n_comlist_campaignactivitycontact nvo)
        {
            this.__nvo__ = nvo;
        }

    } // end of n_comlist_campaignactivitycontact

}
