/*
 * Exposes a PowerBuilder object of type c__n_comapp to .NET callers as an ordinary class, and
 * holds it in the inherited __nvo__ field. The public constructor creates that object in the
 * current PowerBuilder session, and the internal constructor adopts one that already exists. Every
 * method follows one pattern: it passes the wrapped object's Session to
 * c__dotnetxmlapi.InitSession, wraps each .NET argument in a PB type, calls the method of the same
 * name on the wrapped object, casts the result back to a .NET type, then calls
 * c__dotnetxmlapi.RestoreOldSession. This class keeps no state besides __nvo__, so any order the
 * calls need is decided by the wrapped object.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	/// <summary>
	/// DebuggerStepThrough makes the debugger step over these thin forwarding members instead of
	/// stopping in them.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comapp:WeldaVan.VersionSpecific.n_comobj
	{
		/// <summary>
		/// Creates a new wrapped object. When a subclass such as n_comapp_shared is constructed,
		/// this constructor runs first and builds a c__n_comapp, which the subclass constructor
		/// then replaces in __nvo__.
		/// </summary>
		public n_comapp()
		{
			// InitAssembly is called before CurrentSession is read, and RestoreOldSession is
			// called after CreateInstance, so object creation is bracketed the same way the method
			// calls are bracketed by InitSession and RestoreOldSession.
			c__dotnetxmlapi.InitAssembly();
			// The explicit cast to PBSessionBase throws InvalidCastException if the current
			// session is of another type.
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			// The second argument is true only when the runtime type is exactly n_comapp. For
			// example, new n_comapp() passes true, while new n_comapp_threadsafe() reaches this
			// line with GetType().Name equal to "n_comapp_threadsafe" and passes false. If
			// CreateInstance returns another type, the cast to c__n_comapp throws.
			__nvo__ = (c__n_comapp)(pbsession.CreateInstance(typeof(c__n_comapp), ((this.GetType().Name == "n_comapp"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Wraps an existing c__n_comapp without creating an object or touching the session. If nvo
		/// is null, nothing fails here; the first method call then throws NullReferenceException
		/// when it reads Session.
		/// </summary>
		internal n_comapp(c__n_comapp nvo) {
			__nvo__ = nvo;
		}
		/// <summary>
		/// Shows the shape that every method below shares. The result is stored in rtn so that
		/// RestoreOldSession can run before the return. An exception from the forwarded call leaves
		/// RestoreOldSession uncalled, because the steps are not inside a try/finally.
		/// </summary>
		public virtual short setuserid(string userid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			// PBString wraps the .NET string so that the PowerBuilder method receives its own
			// string type.
			PBString pbuserid = new PBString(userid);
				// The cast turns the wrapped method's result into the declared short; the string,
				// bool and int methods below cast in the same way.
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setuserid(pbuserid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getuserid()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getuserid());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Forwards the password as a PBString; getpassword below calls the matching getter on the
		/// same wrapped object.
		/// </summary>
		public virtual short setpassword(string password)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbpassword = new PBString(password);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setpassword(pbpassword));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setprofile(string profilename)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbprofilename = new PBString(profilename);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setprofile(pbprofilename));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short initialise()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).initialise());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// The result is cast to bool on each call; no connection state is cached in this class.
		/// </summary>
		public virtual bool isconnected()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			bool rtn;
				rtn = (bool)(((c__n_comapp)(this.__nvo__)).isconnected());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short locklogin()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).locklogin());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setapplicationid(string applicationid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbapplicationid = new PBString(applicationid);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setapplicationid(pbapplicationid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setdeveloperid(string developerid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbdeveloperid = new PBString(developerid);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setdeveloperid(pbdeveloperid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getprofile()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getprofile());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getpassword()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getpassword());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual bool getaccountsconnected()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			bool rtn;
				rtn = (bool)(((c__n_comapp)(this.__nvo__)).getaccountsconnected());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setaccountscompany(string accountscompany)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbaccountscompany = new PBString(accountscompany);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setaccountscompany(pbaccountscompany));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getaccountscompany()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getaccountscompany());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short disconnectxmlapi()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).disconnectxmlapi());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// getmajorversion, getminorversion, getpatchversion and getebfversion each make a separate
		/// forwarded call, and each has its own InitSession and RestoreOldSession pair.
		/// </summary>
		public virtual short getmajorversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).getmajorversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short getminorversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).getminorversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short getpatchversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).getpatchversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short getebfversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
				rtn = (short)(((c__n_comapp)(this.__nvo__)).getebfversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// This overload sends only the option name; the overload taking opco sends two strings.
		/// </summary>
		public virtual string getsystemoption(string option)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
			PBString pboption = new PBString(option);
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getsystemoption(pboption));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getdbxmlapiversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getdbxmlapiversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Both strings are wrapped and passed in the same order, option first and opco second, to
		/// the two-argument method on the wrapped object.
		/// </summary>
		public virtual string getsystemoption(string option, string opco)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
			PBString pboption = new PBString(option);
			PBString pbopco = new PBString(opco);
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getsystemoption(pboption, pbopco));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual n_com_objectfactory getobjectfactory()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			// The result is wrapped through the n_com_objectfactory constructor rather than cast,
			// and this happens before RestoreOldSession. Because of the new, every call yields a
			// new .NET wrapper.
			n_com_objectfactory rtn = new n_com_objectfactory(((c__n_comapp)(this.__nvo__)).getobjectfactory());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getxmlapicodeversion()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getxmlapicodeversion());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Unlike the setters that return short, initialiseusingsts and setconnectionstring return
		/// int, cast from the wrapped result.
		/// </summary>
		public virtual int initialiseusingsts(string as_connectionname)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBString pbas_connectionname = new PBString(as_connectionname);
				rtn = (int)(((c__n_comapp)(this.__nvo__)).initialiseusingsts(pbas_connectionname));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual int setconnectionstring(string as_connectionstring)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBString pbas_connectionstring = new PBString(as_connectionstring);
				rtn = (int)(((c__n_comapp)(this.__nvo__)).setconnectionstring(pbas_connectionstring));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getconnectionstring()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getconnectionstring());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getlasterrortext()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getlasterrortext());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setpbdpath(string as_pbdpath)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbas_pbdpath = new PBString(as_pbdpath);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setpbdpath(pbas_pbdpath));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getpbdpath()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comapp)(this.__nvo__)).getpbdpath());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// As with the other setters, the short status from the wrapped object is returned as cast
		/// and is not interpreted here.
		/// </summary>
		public virtual short setappobjectid(string appobjectid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbappobjectid = new PBString(appobjectid);
				rtn = (short)(((c__n_comapp)(this.__nvo__)).setappobjectid(pbappobjectid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
