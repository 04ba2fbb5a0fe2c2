/*
 * Exposes a c__n_comadmin_options object through the methods inherited from n_comdataobj_admin and
 * its bases; this declaration adds only constructors.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// object for controlling application administration modules
    /// </summary>
    [DebuggerStepThrough()]
    public partial class n_comadmin_options : n_comdataobj_admin    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comadmin_options () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// For an exact n_comadmin_options the flag is true; the base constructors ran
            	// earlier with false, and this instance overwrites theirs in __nvo__.
            	__nvo__  = (c__n_comadmin_options)PBSession.CurrentSession.CreateInstance(typeof(c__n_comadmin_options)
				, (this.GetType().Name == "n_comadmin_options"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comadmin_options (c__n_comadmin_options nvo)
        {
            __nvo__ = nvo;
          
            
        }

    }
}
