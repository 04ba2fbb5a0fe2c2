namespace WeldaVan.VersionSpecific
{

	/// <summary>
	///This custom visual user object enables you to use COM+
	// through a DataWindow or an RPC object. 
	//
	//Custom User Object to Expose an &lt;class&gt; component as a 
	//COM object.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comobj_documentblob : n_comobj
	{
		/// <summary>
		/// The public constructor creates its own runtime object in the current session, bracketed
		/// by InitAssembly and RestoreOldSession so the caller's session is put back afterwards.
		/// </summary>
		public n_comobj_documentblob()
		{
			c__dotnetxmlapi.InitAssembly();
			// The flag passed to CreateInstance is true only when this exact class is constructed,
			// not a subclass.
			__nvo__ = (c__n_comobj_documentblob)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comobj_documentblob), this.GetType().Name == "n_comobj_documentblob");
			c__dotnetxmlapi.RestoreOldSession();
		}
		/// <summary>
		/// This constructor wraps a runtime object that already exists and creates nothing, so its
		/// session is whatever that object already belongs to.
		/// </summary>
		internal n_comobj_documentblob(c__n_comobj_documentblob nvo) 
		{
			__nvo__ = nvo;
		}
		/// <summary>
		///Load the document and serialize it into the specified context
		///
		///Parameters:
		///long	documentid
		///
		///Returns:  integer
		/// </summary>
		public virtual short load(int documentid)
		{
			// Every wrapper follows the same order: switch to the object's own session, call into
			// it, then restore the previous session. Keep the restore after the call, because the
			// caller depends on its session being put back.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			// The .NET argument is wrapped in a runtime value type before the call. A C# int maps
			// to the runtime long type.
			Sybase.PowerBuilder.PBLong local_documentid = new Sybase.PowerBuilder.PBLong(documentid);
			// The runtime result is narrowed to short, so any value outside the short range would
			// wrap around silently.
			__pbreturnval = (short)((c__n_comobj_documentblob)__nvo__).load(local_documentid);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Get the number of compressed bytes in a file
		///
		///Parameters:
		///string	sourcefilename
		///
		///Returns:  long
		/// </summary>
		public virtual int getcompressedfilesize(string sourcefilename)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			int __pbreturnval;
			Sybase.PowerBuilder.PBString local_sourcefilename = new Sybase.PowerBuilder.PBString(sourcefilename);
			// The size comes back as a runtime long and is cast to a C# int.
			__pbreturnval = (int)((c__n_comobj_documentblob)__nvo__).getcompressedfilesize(local_sourcefilename);
			c__dotnetxmlapi.RestoreOldSession();
			return (int)(__pbreturnval);
		}

		/// <summary>
		///Get the number of compressed kilobytes in a file
		///
		///Parameters:
		///string	sourcefilename
		///
		///Returns:  long
		/// </summary>
		public virtual int getcompressedfilesizekb(string sourcefilename)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			int __pbreturnval;
			Sybase.PowerBuilder.PBString local_sourcefilename = new Sybase.PowerBuilder.PBString(sourcefilename);
			__pbreturnval = (int)((c__n_comobj_documentblob)__nvo__).getcompressedfilesizekb(local_sourcefilename);
			c__dotnetxmlapi.RestoreOldSession();
			return (int)(__pbreturnval);
		}

		/// <summary>
		///This function retrieves the temporary directory to use for 
		//viewing documents
		///
		///Parameters:
		//None
		///
		///Returns:  string
		/// </summary>
		public virtual string getdoctempdir()
		{
			// This method takes no arguments, so the only work is the session switch around the
			// call.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			__pbreturnval = (string)((c__n_comobj_documentblob)__nvo__).getdoctempdir();
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///Open and import a document from a specified filename.
		///
		///Parameters:
		///string	filename
		///
		///Returns:  integer
		/// </summary>
		public virtual short opendocumentfile(string filename)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_filename = new Sybase.PowerBuilder.PBString(filename);
			// The method returns the runtime's status code unchanged, and this wrapper does not
			// interpret it.
			__pbreturnval = (short)((c__n_comobj_documentblob)__nvo__).opendocumentfile(local_filename);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Import a document from a file into the BLOB member
		///
		///Parameters:
		///string	sourcefile
		///boolean	setfilenamefield
		///boolean	setfilepathfield
		///boolean	setfileextfield
		///
		///Returns:  integer
		/// </summary>
		public virtual short importfromfile(string sourcefile, bool setfilenamefield, bool setfilepathfield, bool setfileextfield)
		{
			// If the runtime call throws, RestoreOldSession is skipped, because none of these
			// wrappers use try/finally.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_sourcefile = new Sybase.PowerBuilder.PBString(sourcefile);
			Sybase.PowerBuilder.PBBoolean local_setfilenamefield = new Sybase.PowerBuilder.PBBoolean(setfilenamefield);
			Sybase.PowerBuilder.PBBoolean local_setfilepathfield = new Sybase.PowerBuilder.PBBoolean(setfilepathfield);
			Sybase.PowerBuilder.PBBoolean local_setfileextfield = new Sybase.PowerBuilder.PBBoolean(setfileextfield);
			// Each of the three flags is passed through independently as a runtime boolean, in the
			// same order as the parameters.
			__pbreturnval = (short)((c__n_comobj_documentblob)__nvo__).importfromfile(local_sourcefile, local_setfilenamefield, local_setfilepathfield, local_setfileextfield);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Export a document from the BLOB member to a file
		///
		///Parameters:
		///string	targetfile
		///
		///Returns:  integer
		/// </summary>
		public virtual short exporttofile(string targetfile)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_targetfile = new Sybase.PowerBuilder.PBString(targetfile);
			// The target path is passed through as given, and this wrapper checks nothing about
			// it.
			__pbreturnval = (short)((c__n_comobj_documentblob)__nvo__).exporttofile(local_targetfile);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Export document into a temporary file based on document type
		///
		///Parameters:
		//None
		///
		///Returns:  string
		/// </summary>
		public virtual string exporttotempfile()
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			// The temporary file name is whatever string the runtime returns, cast to a .NET
			// string.
			__pbreturnval = (string)((c__n_comobj_documentblob)__nvo__).exporttotempfile();
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///Start up shell with the document
		///
		///Parameters:
		///boolean	openreadonly
		///
		///Returns:  integer
		/// </summary>
		public virtual short viewdocument(bool openreadonly)
		{
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBBoolean local_openreadonly = new Sybase.PowerBuilder.PBBoolean(openreadonly);
			// The openreadonly flag is wrapped and passed through, and the wrapper adds no
			// behaviour of its own.
			__pbreturnval = (short)((c__n_comobj_documentblob)__nvo__).viewdocument(local_openreadonly);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}
	}
}
