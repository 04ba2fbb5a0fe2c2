/*
 * Adds search and record creation to the n_comdataobj_update wrapper for a c__n_comdataobj_admin
 * object. Selection criteria are added field by field or as SQL text and can be cleared, and the
 * SQL select and the filter can each be read or replaced. All of these calls act on the same
 * __nvo__ instance, and retrieve itself takes no arguments. As in the other wrappers, each call is
 * bracketed by InitSession and RestoreOldSession.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// datawindow object including search-methods
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comdataobj_admin : n_comdataobj_update    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comdataobj_admin () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// When an n_comadmin_reportdefs is built, this constructor runs fourth, after
            	// n_comobj, n_comdataobj and n_comdataobj_update, each passing false; the final
            	// n_comadmin_reportdefs constructor then passes true.
            	__nvo__  = (c__n_comdataobj_admin)PBSession.CurrentSession.CreateInstance(typeof(c__n_comdataobj_admin)
				, (this.GetType().Name == "n_comdataobj_admin"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comdataobj_admin (c__n_comdataobj_admin nvo)
        {
            // n_comdataobj_update() runs before this assignment, because no base(nvo) call passes
            // the given object upward.
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// retrieve
        /// </summary>
		public virtual int retrieve() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__ = (int)((c__n_comdataobj_admin)__nvo__).retrieve();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// addselectcriteria
        /// </summary>
		public virtual int addselectcriteria(string field, string value, short matchtype) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_field = new PBString(field);
			PBString _OR_value = new PBString(value);
			// matchtype is a short wrapped as PBInt, unlike row indexes elsewhere, which become
			// PBLong; its allowed values are set by the callee.
			PBInt _OR_matchtype = new PBInt(matchtype);
			__nvoresult__ = (int)((c__n_comdataobj_admin)__nvo__).addselectcriteria(_OR_field, _OR_value, _OR_matchtype);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// addselectcriteriasql
        /// </summary>
		public virtual int addselectcriteriasql(string sql) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_sql = new PBString(sql);
			// The sql text is passed as one PBString, with no checking at this level.
			__nvoresult__ = (int)((c__n_comdataobj_admin)__nvo__).addselectcriteriasql(_OR_sql);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// clearselectcriteria
        /// </summary>
		public virtual int clearselectcriteria() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__ = (int)((c__n_comdataobj_admin)__nvo__).clearselectcriteria();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getfilter
        /// </summary>
		public virtual string getfilter() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__ = (string)((c__n_comdataobj_admin)__nvo__).getfilter();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getsqlselect
        /// </summary>
		public virtual string getsqlselect() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__ = (string)((c__n_comdataobj_admin)__nvo__).getsqlselect();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// newrecord
        /// </summary>
		public virtual int newrecord() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// Returns int, while n_comdataobj_detail.newrecord on the sibling branch returns
			// short; the two are separate methods, not overrides.
			int __nvoresult__ = (int)((c__n_comdataobj_admin)__nvo__).newrecord();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setfilter
        /// </summary>
		public virtual short setfilter(string filter) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBString _OR_filter = new PBString(filter);
			// The filter string goes to the callee unchanged; getfilter reads the current one
			// back.
			__nvoresult__ = (short)((c__n_comdataobj_admin)__nvo__).setfilter(_OR_filter);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setsqlselect
        /// </summary>
		public virtual short setsqlselect(string sql) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBString _OR_sql = new PBString(sql);
			// setsqlselect and getsqlselect form a pair, like setfilter and getfilter.
			__nvoresult__ = (short)((c__n_comdataobj_admin)__nvo__).setsqlselect(_OR_sql);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
