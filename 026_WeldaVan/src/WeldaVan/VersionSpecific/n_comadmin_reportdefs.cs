/*
 * Adds report-library calls to the n_comdataobj_admin wrapper for a c__n_comadmin_reportdefs
 * object. Each method follows one path: point the API at the wrapped object's session, wrap the
 * .NET arguments in PowerBuilder value types, cast __nvo__ to c__n_comadmin_reportdefs and call
 * the method of the same name, convert the result back, then restore the earlier session. The
 * methods share only __nvo__ and its session, and no order between them is enforced here.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// object for displaying and exporting report definitions
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comadmin_reportdefs : n_comdataobj_admin    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comadmin_reportdefs () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	__nvo__  = (c__n_comadmin_reportdefs)PBSession.CurrentSession.CreateInstance(typeof(c__n_comadmin_reportdefs)
				, (this.GetType().Name == "n_comadmin_reportdefs"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comadmin_reportdefs (c__n_comadmin_reportdefs nvo)
        {
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// libraryexport
        /// </summary>
		public virtual short libraryexport(int row, string reportlibrary, bool checkdate) {			
			// Switches to the session that owns __nvo__ before any PowerBuilder value is created,
			// so the wrappers below and the call belong to it; RestoreOldSession at the end puts
			// the previous session back.
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_reportlibrary = new PBString(reportlibrary);
			PBBoolean _OR_checkdate = new PBBoolean(checkdate);
			__nvoresult__ = (short)((c__n_comadmin_reportdefs)__nvo__).libraryexport(_OR_row, _OR_reportlibrary, _OR_checkdate);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// librarygetreport
        /// </summary>
		public virtual string librarygetreport(string reportlibrary, string reportname) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBString _OR_reportlibrary = new PBString(reportlibrary);
			PBString _OR_reportname = new PBString(reportname);
			__nvoresult__ = (string)((c__n_comadmin_reportdefs)__nvo__).librarygetreport(_OR_reportlibrary, _OR_reportname);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// librarysetreport
        /// </summary>
		public virtual short librarysetreport(string reportlibrary, string reportname, string reportdefinition, string comments, ref string errors) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBString _OR_reportlibrary = new PBString(reportlibrary);
			PBString _OR_reportname = new PBString(reportname);
			PBString _OR_reportdefinition = new PBString(reportdefinition);
			PBString _OR_comments = new PBString(comments);
			// errors goes in by reference: its current text is converted to PBString, the callee
			// may replace it, and the line after the call copies the result back into the caller's
			// string.
			PBString _OR_errors = (PBString)errors;
			__nvoresult__ = (short)((c__n_comadmin_reportdefs)__nvo__).librarysetreport(_OR_reportlibrary, _OR_reportname, _OR_reportdefinition, _OR_comments, ref _OR_errors);
			// Without this write-back the caller would never see text that librarysetreport placed
			// in errors.
			errors = (string)_OR_errors;
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getdefaultruntimelibrary
        /// </summary>
		public virtual string getdefaultruntimelibrary() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// Takes no arguments, so the result is read straight from the call and converted to
			// string.
			string __nvoresult__ = (string)((c__n_comadmin_reportdefs)__nvo__).getdefaultruntimelibrary();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// librabrygetcomment
        /// </summary>
		public virtual string librabrygetcomment(string reportlibrary, string reportname) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBString _OR_reportlibrary = new PBString(reportlibrary);
			PBString _OR_reportname = new PBString(reportname);
			// Takes the same library and report names as librarygetreport and returns the call's
			// string result unchanged.
			__nvoresult__ = (string)((c__n_comadmin_reportdefs)__nvo__).librabrygetcomment(_OR_reportlibrary, _OR_reportname);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
