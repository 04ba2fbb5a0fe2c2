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
	public class n_com_cmssession : n_comobj
	{
		/// <summary>
		/// This constructor creates the session component's runtime object, bracketed so that the
		/// caller's session is restored.
		/// </summary>
		public n_com_cmssession()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_com_cmssession)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_com_cmssession), this.GetType().Name == "n_com_cmssession");
			c__dotnetxmlapi.RestoreOldSession();
		}
		/// <summary>
		/// This constructor adopts a runtime object that already exists.
		/// </summary>
		internal n_com_cmssession(c__n_com_cmssession nvo) 
		{
			__nvo__ = nvo;
		}
		/// <summary>
		///This function authenticates a session against the security mask of a particular CRM user.
		///
		///Parameters:
		///string	sessionid
		///decimal	 requiredauthority
		///boolean	 requirecrmuser
		///
		///Returns:  integer
		/// </summary>
		public virtual short authenticatesession(string sessionid, decimal requiredauthority, bool requirecrmuser)
		{
			// The session ID, the required authority and the CRM-user flag are passed to the
			// runtime unchanged. Any decision about access happens there.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			// The required authority is a decimal and is wrapped as a runtime decimal, so no
			// precision is lost to a floating-point type.
			Sybase.PowerBuilder.PBDecimal local_requiredauthority = new Sybase.PowerBuilder.PBDecimal(requiredauthority);
			Sybase.PowerBuilder.PBBoolean local_requirecrmuser = new Sybase.PowerBuilder.PBBoolean(requirecrmuser);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).authenticatesession(local_sessionid, local_requiredauthority, local_requirecrmuser);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Find open basket store data
		///
		///Parameters:
		///string	contno
		///string	opco
		///string	baskettype
		///boolean	 useshared
		///string	sessionid
		///
		///Returns:  string
		/// </summary>
		public virtual string getopenbasket(string contno, string opco, string baskettype, bool useshared, string sessionid)
		{
			// All five basket lookup arguments are wrapped and passed in the order the runtime
			// method declares.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			Sybase.PowerBuilder.PBString local_contno = new Sybase.PowerBuilder.PBString(contno);
			Sybase.PowerBuilder.PBString local_opco = new Sybase.PowerBuilder.PBString(opco);
			Sybase.PowerBuilder.PBString local_baskettype = new Sybase.PowerBuilder.PBString(baskettype);
			Sybase.PowerBuilder.PBBoolean local_useshared = new Sybase.PowerBuilder.PBBoolean(useshared);
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			__pbreturnval = (string)((c__n_com_cmssession)__nvo__).getopenbasket(local_contno, local_opco, local_baskettype, local_useshared, local_sessionid);
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///This function will return data from the session structure. Iit is for future compatibility.
		///
		///Parameters:
		///string	column
		///
		///Returns:  string
		/// </summary>
		public virtual string getsessiondata(string column)
		{
			// The column name is handed to the runtime as it is, and the result is returned as a
			// string.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			Sybase.PowerBuilder.PBString local_column = new Sybase.PowerBuilder.PBString(column);
			__pbreturnval = (string)((c__n_com_cmssession)__nvo__).getsessiondata(local_column);
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///This function returns the ID of the unidentified basket contact for OPCO
		///
		///Parameters:
		///string	opco
		///
		///Returns:  string
		/// </summary>
		public virtual string getunidentifiedbasketcontact(string opco)
		{
			// The opco value is passed through as given, and the contact ID comes back as a
			// string.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			Sybase.PowerBuilder.PBString local_opco = new Sybase.PowerBuilder.PBString(opco);
			__pbreturnval = (string)((c__n_com_cmssession)__nvo__).getunidentifiedbasketcontact(local_opco);
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///This function logs on session.
		///
		///Parameters:
		///string	emailaddress
		///string	password
		///long	timeout
		///string	opco
		///string	sessionid
		///
		///Returns:  integer
		/// </summary>
		public virtual short login(string emailaddress, string password, int timeout, string opco, string sessionid)
		{
			// This overload takes no token, and the other login overload adds a token argument
			// after sessionid.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_emailaddress = new Sybase.PowerBuilder.PBString(emailaddress);
			Sybase.PowerBuilder.PBString local_password = new Sybase.PowerBuilder.PBString(password);
			// The timeout is a C# int wrapped as a runtime long, and its unit is decided by the
			// runtime.
			Sybase.PowerBuilder.PBLong local_timeout = new Sybase.PowerBuilder.PBLong(timeout);
			Sybase.PowerBuilder.PBString local_opco = new Sybase.PowerBuilder.PBString(opco);
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).login(local_emailaddress, local_password, local_timeout, local_opco, local_sessionid);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///This function logs out a session and all associated impersonated sessions
		///
		///Parameters:
		///string	sessionid
		///
		///Returns:  integer
		/// </summary>
		public virtual short logout(string sessionid)
		{
			// The runtime method logs out the given session, and this wrapper only passes the ID
			// through and returns the status.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).logout(local_sessionid);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///Return the session data as an XML structure. This is for 
		//future compatibility when more information might be included. 
		//Recognize that no user credentials are returned.
		///
		///Parameters:
		///string	sessionid
		///
		///Returns:  string
		/// </summary>
		public virtual string getsessionxml(string sessionid)
		{
			// The XML string produced by the runtime is returned to the caller without change.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			__pbreturnval = (string)((c__n_com_cmssession)__nvo__).getsessionxml(local_sessionid);
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}

		/// <summary>
		///Repopulate the session data from an XML structure. This is
		////for future compatibility when more information might be 
		//included. Recognize that no user credentials are returned.
		///
		///Parameters:
		///string	sessionid
		///string	sessionxml
		///
		///Returns:  integer
		/// </summary>
		public virtual short setsessionxml(string sessionid, string sessionxml)
		{
			// The XML is handed to the runtime as it is, and this wrapper does not parse or
			// validate it.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			Sybase.PowerBuilder.PBString local_sessionxml = new Sybase.PowerBuilder.PBString(sessionxml);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).setsessionxml(local_sessionid, local_sessionxml);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///This function logs on session.
		///
		///Parameters:
		///string	emailaddress
		///string	password
		///long	timeout
		///string	opco
		///string	sessionid
		///string	token
		///
		///Returns:  integer
		/// </summary>
		public virtual short login(string emailaddress, string password, int timeout, string opco, string sessionid, string token)
		{
			// This overload adds the token argument and calls the six-argument runtime login.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_emailaddress = new Sybase.PowerBuilder.PBString(emailaddress);
			Sybase.PowerBuilder.PBString local_password = new Sybase.PowerBuilder.PBString(password);
			Sybase.PowerBuilder.PBLong local_timeout = new Sybase.PowerBuilder.PBLong(timeout);
			Sybase.PowerBuilder.PBString local_opco = new Sybase.PowerBuilder.PBString(opco);
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			Sybase.PowerBuilder.PBString local_token = new Sybase.PowerBuilder.PBString(token);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).login(local_emailaddress, local_password, local_timeout, local_opco, local_sessionid, local_token);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///This function allows for the updating of the CRM user's password.
		///
		///Parameters:
		///long	contno
		///string	password
		///
		///Returns:  integer
		/// </summary>
		public virtual short alterpassword(int contno, string password)
		{
			// The contact number is a C# int passed as a runtime long, and the password is passed
			// through as plain text.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBLong local_contno = new Sybase.PowerBuilder.PBLong(contno);
			Sybase.PowerBuilder.PBString local_password = new Sybase.PowerBuilder.PBString(password);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).alterpassword(local_contno, local_password);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///This function sets the session to impersonate another user's session after storing the initiating user's data in the server memory.
		///
		///Parameters:
		///string	sessionid
		///long	targetcontact
		///
		///Returns:  integer
		/// </summary>
		public virtual short setimpersonate(string sessionid, int targetcontact)
		{
			// The target contact number is wrapped as a runtime long, and the runtime decides how
			// the session changes.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBString local_sessionid = new Sybase.PowerBuilder.PBString(sessionid);
			Sybase.PowerBuilder.PBLong local_targetcontact = new Sybase.PowerBuilder.PBLong(targetcontact);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).setimpersonate(local_sessionid, local_targetcontact);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}

		/// <summary>
		///This function allows for the verification of the CRM user's password.
		///
		///Parameters:
		///long	contno
		///string	password
		///
		///Returns:  integer
		/// </summary>
		public virtual short verifypassword(int contno, string password)
		{
			// This is the same argument shape as alterpassword, but it calls the verify method
			// instead of changing the password.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			short __pbreturnval;
			Sybase.PowerBuilder.PBLong local_contno = new Sybase.PowerBuilder.PBLong(contno);
			Sybase.PowerBuilder.PBString local_password = new Sybase.PowerBuilder.PBString(password);
			__pbreturnval = (short)((c__n_com_cmssession)__nvo__).verifypassword(local_contno, local_password);
			c__dotnetxmlapi.RestoreOldSession();
			return (short)(__pbreturnval);
		}
	}
}
