/*
 * Wraps a c__n_comadmindata_xmlapioptions object in the n_comdataobj_detail chain and adds one
 * load call that takes an option string.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// xmlapioptions for admin
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comadmindata_xmlapioptions : n_comdataobj_detail    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comadmindata_xmlapioptions () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// Runs after all its base constructors; the flag is true only for an exact
            	// n_comadmindata_xmlapioptions, and this instance replaces the ones the bases
            	// stored in __nvo__.
            	__nvo__  = (c__n_comadmindata_xmlapioptions)PBSession.CurrentSession.CreateInstance(typeof(c__n_comadmindata_xmlapioptions)
				, (this.GetType().Name == "n_comadmindata_xmlapioptions"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comadmindata_xmlapioptions (c__n_comadmindata_xmlapioptions nvo)
        {
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// load
        /// </summary>
		public virtual int load(string option) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_option = new PBString(option);
			// Unlike n_comadmindata_reportdefs.load, which returns short, this load hands back the
			// callee's result as int.
			__nvoresult__ = (int)((c__n_comadmindata_xmlapioptions)__nvo__).load(_OR_option);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
