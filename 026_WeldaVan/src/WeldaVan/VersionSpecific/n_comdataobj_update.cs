/*
 * Adds cell writes and saving to the n_comdataobj read wrapper for a c__n_comdataobj_update
 * object. Each setter addresses a cell by int row (as PBLong) and column name (as PBString), wraps
 * the value in the PowerBuilder type for its kind, and returns the callee's short status; save
 * takes only an autocommit flag. Every call switches to the object's session first and restores
 * the earlier session afterwards.
 */
using System;
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// object for updating com-datawindow objects
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comdataobj_update : n_comdataobj    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comdataobj_update () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// Sits between n_comdataobj and the admin and detail branches, so its flag is
            	// false whenever one of those subclasses is built.
            	__nvo__  = (c__n_comdataobj_update)PBSession.CurrentSession.CreateInstance(typeof(c__n_comdataobj_update)
				, (this.GetType().Name == "n_comdataobj_update"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comdataobj_update (c__n_comdataobj_update nvo)
        {
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// setitem
        /// </summary>
		public virtual short setitem(int row, string column, string value) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			PBString _OR_value = new PBString(value);
			// The value is always sent as text; setitemnumber, setitemdatetime and setitemnull
			// cover typed and null values.
			__nvoresult__ = (short)((c__n_comdataobj_update)__nvo__).setitem(_OR_row, _OR_column, _OR_value);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// save
        /// </summary>
		public virtual short save(bool autocommit) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBBoolean _OR_autocommit = new PBBoolean(autocommit);
			// autocommit is wrapped as PBBoolean; what the flag does with pending changes is
			// decided by the callee.
			__nvoresult__ = (short)((c__n_comdataobj_update)__nvo__).save(_OR_autocommit);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setitemnumber
        /// </summary>
		public virtual short setitemnumber(int row, string column, double value) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			// Wraps the double as PBDouble, the write-side counterpart of getitemnumber's double
			// result.
			PBDouble _OR_value = new PBDouble((double)value);
			__nvoresult__ = (short)((c__n_comdataobj_update)__nvo__).setitemnumber(_OR_row, _OR_column, _OR_value);
						
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setitemdatetime
        /// </summary>
		public virtual short setitemdatetime(int row, string column, DateTime value) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			// The DateTime goes in as PBDateTime, matching getitemdatetime on the read side;
			// System is imported for this type.
			PBDateTime _OR_value = new PBDateTime(value);
			__nvoresult__ = (short)((c__n_comdataobj_update)__nvo__).setitemdatetime(_OR_row, _OR_column, _OR_value);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setitemnull
        /// </summary>
		public virtual short setitemnull(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			// Takes no value argument; only the row and column are passed.
			__nvoresult__ = (short)((c__n_comdataobj_update)__nvo__).setitemnull(_OR_row, _OR_column);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
