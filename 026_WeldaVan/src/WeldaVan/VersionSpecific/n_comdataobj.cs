/*
 * Gives .NET callers typed access to a PowerBuilder data object held in __nvo__, covering cell
 * reads, XML in and out, DataWindow describe and modify, file save and whole-state transfer. Every
 * method runs the same sequence: InitSession with __nvo__.Session, wrap the arguments (int as
 * PBLong, string as PBString, bool as PBBoolean, byte[] as PBBlob), cast __nvo__ to
 * c__n_comdataobj, call the method of the same name, convert its result to the .NET return type,
 * RestoreOldSession, return. Subclasses n_comdataobj_update, n_comdataobj_admin and
 * n_comdataobj_detail repeat this sequence for their own calls.
 */
using System;
using System.Diagnostics;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// object representing a com dataobject
    /// </summary>
    [DebuggerStepThrough()]
    public class n_comdataobj : n_comobj    
    {        
        /// <summary>
        /// constructor
        /// </summary>
        public n_comdataobj () 
        {            
            c__dotnetxmlapi.InitAssembly();            
            	// Example: building an n_comdataobj_update runs n_comobj() first with flag false,
            	// then this constructor with false because GetType().Name is n_comdataobj_update,
            	// then n_comdataobj_update() with true; __nvo__ ends up holding that last
            	// instance.
            	__nvo__  = (c__n_comdataobj)PBSession.CurrentSession.CreateInstance(typeof(c__n_comdataobj)
				, (this.GetType().Name == "n_comdataobj"));
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// internal constructor
        /// </summary>
        internal n_comdataobj (c__n_comdataobj nvo)
        {
            // No base(nvo) call is made, so n_comobj() runs first and creates its own instance
            // before this line replaces __nvo__ with nvo.
            __nvo__ = nvo;
          
            
        }


        /// <summary>
        /// getxml
        /// </summary>
		public virtual string getxml() {			
			// The session switch comes before the call so the object is used in the session it was
			// created in; RestoreOldSession afterwards returns to the session that InitSession
			// replaced.
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__ = (string)((c__n_comdataobj)__nvo__).getxml();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getxmldtd
        /// </summary>
		public virtual string getxmldtd() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__ = (string)((c__n_comdataobj)__nvo__).getxmldtd();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// rowcount
        /// </summary>
		public virtual int rowcount() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// The row count comes back as int; the row-based methods below take an int row and
			// wrap it as PBLong.
			int __nvoresult__ = (int)((c__n_comdataobj)__nvo__).rowcount();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getitem
        /// </summary>
		public virtual string getitem(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			// getitem, getitemnumber, getitemdatetime, getitemformatted, getitemurlenc and
			// isitemnull all address a cell the same way, by row index and column name, and differ
			// only in the type or form of the value returned.
			__nvoresult__ = (string)((c__n_comdataobj)__nvo__).getitem(_OR_row, _OR_column);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setsourcexml
        /// </summary>
		public virtual short setsourcexml(string xml) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBString _OR_xml = new PBString(xml);
			// The whole xml string is passed in one PBString, and the callee's short status is
			// returned unchanged.
			__nvoresult__ = (short)((c__n_comdataobj)__nvo__).setsourcexml(_OR_xml);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// cleardata
        /// </summary>
		public virtual short cleardata() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__ = (short)((c__n_comdataobj)__nvo__).cleardata();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getitemnumber
        /// </summary>
		public virtual double getitemnumber(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			double __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			__nvoresult__ = (double)(double)((c__n_comdataobj)__nvo__).getitemnumber(_OR_row, _OR_column);			
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getitemdatetime
        /// </summary>
		public virtual DateTime getitemdatetime(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			DateTime __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			// Converted to System.DateTime, which is why this file imports System.
			__nvoresult__ = (DateTime)((c__n_comdataobj)__nvo__).getitemdatetime(_OR_row, _OR_column);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getitemformatted
        /// </summary>
		public virtual string getitemformatted(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			__nvoresult__ = (string)((c__n_comdataobj)__nvo__).getitemformatted(_OR_row, _OR_column);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// describedw
        /// </summary>
		public virtual string describedw(string query) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBString _OR_query = new PBString(query);
			// The query string is passed through unchanged and the callee's string answer
			// returned; modifydw does the same with syntax.
			__nvoresult__ = (string)((c__n_comdataobj)__nvo__).describedw(_OR_query);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// setfullstate
        /// </summary>
		public virtual short setfullstate(byte[] binarydata) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			short __nvoresult__;
			PBBlob _OR_binarydata = new PBBlob(binarydata);
			// Mirror of getfullstate: here the byte array goes in wrapped as PBBlob, while
			// getfullstate's result comes out as byte[].
			__nvoresult__ = (short)((c__n_comdataobj)__nvo__).setfullstate(_OR_binarydata);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getitemurlenc
        /// </summary>
		public virtual string getitemurlenc(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			__nvoresult__ = (string)((c__n_comdataobj)__nvo__).getitemurlenc(_OR_row, _OR_column);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// saveas
        /// </summary>
		public virtual int saveas(string filename, int savetype, bool includecolumnheaders) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			int __nvoresult__;
			PBString _OR_filename = new PBString(filename);
			PBLong _OR_savetype = new PBLong(savetype);
			PBBoolean _OR_includecolumnheaders = new PBBoolean(includecolumnheaders);
			// savetype is an int wrapped as PBLong and the column-header flag a PBBoolean; the
			// allowed savetype values are decided by the callee.
			__nvoresult__ = (int)((c__n_comdataobj)__nvo__).saveas(_OR_filename, _OR_savetype, _OR_includecolumnheaders);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// isitemnull
        /// </summary>
		public virtual bool isitemnull(int row, string column) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			bool __nvoresult__;
			PBLong _OR_row = new PBLong(row);
			PBString _OR_column = new PBString(column);
			__nvoresult__ = (bool)((c__n_comdataobj)__nvo__).isitemnull(_OR_row, _OR_column);			
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// modifydw
        /// </summary>
		public virtual string modifydw(string syntax) {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__;
			PBString _OR_syntax = new PBString(syntax);
			__nvoresult__ = (string)((c__n_comdataobj)__nvo__).modifydw(_OR_syntax);
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getdatawindowobjectname
        /// </summary>
		public virtual string getdatawindowobjectname() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			string __nvoresult__ = (string)((c__n_comdataobj)__nvo__).getdatawindowobjectname();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}

        /// <summary>
        /// getfullstate
        /// </summary>
		public virtual byte[] getfullstate() {			
			c__dotnetxmlapi.InitSession(__nvo__.Session);   			
				  
			// The blob result is cast straight to byte[] for the caller.
			byte[] __nvoresult__ = (byte[])((c__n_comdataobj)__nvo__).getfullstate();
			
			c__dotnetxmlapi.RestoreOldSession(); 
			return __nvoresult__;
		}
    }
}
