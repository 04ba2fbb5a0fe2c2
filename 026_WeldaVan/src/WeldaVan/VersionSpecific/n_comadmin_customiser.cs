/*
 * Gives a c__n_comadmin_customiser object the n_comdataobj_admin interface; the class adds only
 * its two constructors.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// object for displaying and updating some special items
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comadmin_customiser : n_comdataobj_admin    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comadmin_customiser () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// Every base constructor has already run and stored its own instance, so this one
            	// is left in __nvo__; the flag is true only when the object is exactly
            	// n_comadmin_customiser.
            	__nvo__  = (c__n_comadmin_customiser)PBSession.CurrentSession.CreateInstance(typeof(c__n_comadmin_customiser)
				, (this.GetType().Name == "n_comadmin_customiser"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comadmin_customiser (c__n_comadmin_customiser nvo)
        {
            // No base(nvo) call is made, so n_comdataobj_admin() and its bases still create
            // instances before nvo replaces them here.
            __nvo__ = nvo;
          
            
        }

    }
}
