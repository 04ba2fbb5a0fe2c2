/*
 * Root of the wrapper chain: holds the PowerBuilder object in __nvo__ and releases it through
 * IDisposable.
 */
using System;
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// com object
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comobj  : System.IDisposable
    {        
        /// <summary>
        /// Typed as the root class; each subclass stores its own instance here and casts it back to
        /// its own type before every call.
        /// </summary>
        internal c__n_comobj __nvo__;		
			       
        private bool ____disposed____ = false;
        /// <summary>
        /// releases resources used by this object
        /// </summary> 
        public void Dispose()
        {            
            // The flag makes a second Dispose do nothing, so DestroyObject runs at most once per
            // wrapper.
            if(____disposed____) return;
            ____disposed____ = true;
            		
            c__dotnetxmlapi.InitSession(__nvo__.Session);   
            // Destroys only the instance currently held in __nvo__, inside that instance's own
            // session.
            PBSession.CurrentSession.DestroyObject(__nvo__);            		
            c__dotnetxmlapi.RestoreOldSession();
		    
        }

        /// <summary>
        /// constructor
        /// </summary>
        public n_comobj () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	__nvo__  = (c__n_comobj)PBSession.CurrentSession.CreateInstance(typeof(c__n_comobj)
				, (this.GetType().Name == "n_comobj"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comobj (c__n_comobj nvo)
        {
            __nvo__ = nvo;            
        }


        /// <summary>
        /// getnewinternalobjectname
        /// </summary>
		public virtual string getnewinternalobjectname() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// No cast is needed at this level, because the field already has type c__n_comobj.
			string __nvoresult__ = (string)__nvo__.getnewinternalobjectname();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
