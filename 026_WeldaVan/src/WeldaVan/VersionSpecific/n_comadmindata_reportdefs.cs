/*
 * Adds calls that load, read, change and export report definitions to the n_comdataobj_detail
 * wrapper for a c__n_comadmindata_reportdefs object. Row-based calls pass their int index as a
 * PBLong, and both export calls return error text through a ref string that is copied back after
 * the call. Each call is bracketed by InitSession on the wrapped object's session and
 * RestoreOldSession.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// reportdefs for admin
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comadmindata_reportdefs : n_comdataobj_detail    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comadmindata_reportdefs () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	__nvo__  = (c__n_comadmindata_reportdefs)PBSession.CurrentSession.CreateInstance(typeof(c__n_comadmindata_reportdefs)
				, (this.GetType().Name == "n_comadmindata_reportdefs"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comadmindata_reportdefs (c__n_comadmindata_reportdefs nvo)
        {
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// load
        /// </summary>
		public virtual short load(string reportid) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBString _OR_reportid = new PBString(reportid);
			// The report id is passed as a PBString, and the callee's short status is returned as
			// is.
			__nvoresult__ = (short)((c__n_comadmindata_reportdefs)__nvo__).load(_OR_reportid);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getreportdefinition
        /// </summary>
		public virtual string getreportdefinition(int row) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			// The row is passed as a PBLong and the string result converted back;
			// setreportdefinition takes the same row index to write.
			__nvoresult__ = (string)((c__n_comadmindata_reportdefs)__nvo__).getreportdefinition(_OR_row);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setreportdefinition
        /// </summary>
		public virtual short setreportdefinition(int row, string reportdefinition) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_reportdefinition = new PBString(reportdefinition);
			__nvoresult__ = (short)((c__n_comadmindata_reportdefs)__nvo__).setreportdefinition(_OR_row, _OR_reportdefinition);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// exporttoreportlibrary
        /// </summary>
		public virtual int exporttoreportlibrary(string librarylocation, ref string errors) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_librarylocation = new PBString(librarylocation);
			// Converted from the caller's string and passed by ref; the line after the call writes
			// the callee's version back into errors.
			PBString _OR_errors = (PBString)errors;
			// This overload passes no report name or syntax, unlike the four-argument overload
			// below.
			__nvoresult__ = (int)((c__n_comadmindata_reportdefs)__nvo__).exporttoreportlibrary(_OR_librarylocation, ref _OR_errors);
			errors = (string)_OR_errors;
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// exporttoreportlibrary
        /// </summary>
		public virtual int exporttoreportlibrary(string librarylocation, string reportname, string syntax, ref string errors) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_librarylocation = new PBString(librarylocation);
			PBString _OR_reportname = new PBString(reportname);
			PBString _OR_syntax = new PBString(syntax);
			PBString _OR_errors = (PBString)errors;
			// Passes the report name and syntax text explicitly along with the location; errors is
			// handled the same way as in the two-argument overload.
			__nvoresult__ = (int)((c__n_comadmindata_reportdefs)__nvo__).exporttoreportlibrary(_OR_librarylocation, _OR_reportname, _OR_syntax, ref _OR_errors);
			errors = (string)_OR_errors;
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getreportdefinition
        /// </summary>
		public virtual string getreportdefinition(int row, bool movetooltiptag) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBBoolean _OR_movetooltiptag = new PBBoolean(movetooltiptag);
			// Adds a movetooltiptag flag, wrapped as PBBoolean, to getreportdefinition(int); each
			// overload calls the callee's matching overload.
			__nvoresult__ = (string)((c__n_comadmindata_reportdefs)__nvo__).getreportdefinition(_OR_row, _OR_movetooltiptag);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
