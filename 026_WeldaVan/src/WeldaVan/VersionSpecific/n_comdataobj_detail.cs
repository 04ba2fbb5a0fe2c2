/*
 * Adds row duplication and a short-returning newrecord to the n_comdataobj_update wrapper for a
 * c__n_comdataobj_detail object; the admindata wrappers build on this class.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    ///  objects for displaying and updating com-datawindo objects
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comdataobj_detail : n_comdataobj_update    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comdataobj_detail () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// True only when the object is exactly n_comdataobj_detail; for
            	// n_comadmindata_reportdefs or n_comadmindata_xmlapioptions it is false, and the
            	// subclass constructor then replaces __nvo__.
            	__nvo__  = (c__n_comdataobj_detail)PBSession.CurrentSession.CreateInstance(typeof(c__n_comdataobj_detail)
				, (this.GetType().Name == "n_comdataobj_detail"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comdataobj_detail (c__n_comdataobj_detail nvo)
        {
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// duplicate
        /// </summary>
		public virtual short duplicate(int row) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			// The source row is passed as a PBLong, and the callee's short status is returned as
			// is.
			__nvoresult__ = (short)((c__n_comdataobj_detail)__nvo__).duplicate(_OR_row);			
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// newrecord
        /// </summary>
		public virtual short newrecord() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// Declared short here, while n_comdataobj_admin declares its own int version.
			short __nvoresult__ = (short)((c__n_comdataobj_detail)__nvo__).newrecord();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
