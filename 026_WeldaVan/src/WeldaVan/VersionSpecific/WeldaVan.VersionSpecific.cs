/*
 * Wraps PowerBuilder non-visual objects so .NET code can use them as ordinary classes: each public
 * class holds one runtime instance of its matching c__ type in the inherited __nvo__ field and
 * forwards calls to it. Public constructors create that instance through the current PBSession
 * between InitAssembly and RestoreOldSession, while internal constructors adopt an instance that
 * already exists. Each forwarding method switches to the session owning the wrapped instance,
 * converts .NET arguments into PBLong, PBString, PBDate or PBTime values, calls the same-named
 * method, casts the result back and restores the earlier session. A wrapper must be constructed
 * before any of its methods run, since each one reads __nvo__.
 */
using System;
using Sybase.PowerBuilder;
using PBSession = Sybase.PowerBuilder.Win.PBSession;

namespace WeldaVan.VersionSpecific
{
	/// <summary>
	/// Wrapper for the integrationschedulerun object; DebuggerStepThrough makes the debugger step
	/// over its members, so stepping from caller code passes straight through these forwarding
	/// calls.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_integrationschedulerun : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_integrationschedulerun ()
		{
			// CreateInstance is called on PBSession.CurrentSession, so it uses whichever session
			// is current after InitAssembly; RestoreOldSession then switches back once the
			// instance exists.
			c__dotnetxmlapi.InitAssembly();
			// The second argument is true only when the object being built is exactly
			// n_comdata_integrationschedulerun; a subclass running this constructor passes false,
			// because GetType().Name then returns the subclass name.
			this.__nvo__ = (c__n_comdata_integrationschedulerun) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_integrationschedulerun), this.GetType().Name == "n_comdata_integrationschedulerun");
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Adopts an existing instance without creating a new object or switching sessions; a null
		/// nvo leaves the wrapper unusable, since every method reads nvo.Session first.
		/// </summary>
		internal 
		n_comdata_integrationschedulerun(c__n_comdata_integrationschedulerun nvo)
		{
			base.__nvo__ = nvo;
		}

		/// <summary>
		/// Asks the wrapped object for its internal descendant and wraps the returned object in a
		/// new n_intdata_integrationschedulerun, so each call builds a fresh wrapper.
		/// </summary>
		public virtual WeldaVan.VersionSpecific.n_intdata_integrationschedulerun getinternaldescendentobject()
		{
			// Switches to the session that owns this instance rather than trusting whichever
			// session is current, since a wrapper can be called while another session is active;
			// RestoreOldSession below switches back.
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			n_intdata_integrationschedulerun result;
			result = (new 
n_intdata_integrationschedulerun(((
c__n_comdata_integrationschedulerun) this.__nvo__).getinternaldescendentobject()));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Loads the run by id and returns the wrapped method's result as an int.
		/// </summary>
		public virtual int load(int runid)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			// PBLong holds the same 32-bit signed range as int, so a run id such as 42 or
			// int.MaxValue passes through unchanged.
			PBLong 
pb__runid = new PBLong(runid);
			// The wrapped method's return value is cast to int; what that value signals is decided
			// by the PowerBuilder object, not here.
			result = (int) (((c__n_comdata_integrationschedulerun) this.__nvo__).load(pb__runid));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Passes a message type and a message text to the wrapped run object and returns its
		/// result as an int.
		/// </summary>
		public virtual int logmessage(string messagetype, string messagetext)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBString 
pb__messagetype = new PBString(messagetype);
			PBString 
pb__messagetext = new PBString(messagetext);
			// The type goes first and the text second, matching the parameter order; swapping the
			// .NET arguments would hand the text over as the type.
			result = (int) (((c__n_comdata_integrationschedulerun) this.__nvo__).logmessage(pb__messagetype, pb__messagetext));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the integrationschedule object; it follows the same pattern as the run wrapper,
	/// with a settings lookup added.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_integrationschedule : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_integrationschedule ()
		{
			c__dotnetxmlapi.InitAssembly();
			// As in the run wrapper, the flag is false when a subclass of
			// n_comdata_integrationschedule runs this constructor.
			this.__nvo__ = (c__n_comdata_integrationschedule) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_integrationschedule), this.GetType().Name == "n_comdata_integrationschedule");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_integrationschedule(c__n_comdata_integrationschedule nvo)
		{
			base.__nvo__ = nvo;
		}

		/// <summary>
		/// Builds a new n_intdata_integrationschedule around whatever object the wrapped call
		/// returns, with the session switched in and out around that call.
		/// </summary>
		public virtual WeldaVan.VersionSpecific.n_intdata_integrationschedule getinternaldescendentobject()
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			n_intdata_integrationschedule result;
			result = (new 
n_intdata_integrationschedule(((
c__n_comdata_integrationschedule) this.__nvo__).getinternaldescendentobject()));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Looks up a value by section name and setting name on the wrapped object; the cast to
		/// string is the only conversion applied to the result.
		/// </summary>
		public virtual string getsetting(string sectionname, string settingname)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			string result;
			PBString 
pb__sectionname = new PBString(sectionname);
			PBString 
pb__settingname = new PBString(settingname);
			// Section name goes first and setting name second, matching the wrapped method's
			// parameter order.
			result = (string) (((c__n_comdata_integrationschedule) this.__nvo__).getsetting(pb__sectionname, pb__settingname));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Loads by schedule id; the id travels as a PBLong and the result comes back altered only
		/// by the cast to int.
		/// </summary>
		public virtual int load(int scheduleid)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__scheduleid = new PBLong(scheduleid);
			result = (int) (((c__n_comdata_integrationschedule) this.__nvo__).load(pb__scheduleid));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the inventory object, with a load by id and a call that takes a schedule id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_inventory : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_inventory ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_inventory) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_inventory), this.GetType().Name == "n_comdata_inventory");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_inventory(c__n_comdata_inventory nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_inventory) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Forwards a schedule id to the wrapped inventory object; the id is wrapped in a new
		/// PBLong for this call alone, and the result is cast to int.
		/// </summary>
		public virtual int addtocontractschedule(int scheduleid)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__scheduleid = new PBLong(scheduleid);
			result = (int) (((c__n_comdata_inventory) this.__nvo__).addtocontractschedule(pb__scheduleid));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the inventory_xtra object; load by id is its only forwarded method.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_inventory_xtra : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_inventory_xtra ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_inventory_xtra) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_inventory_xtra), this.GetType().Name == "n_comdata_inventory_xtra");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_inventory_xtra(c__n_comdata_inventory_xtra nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_inventory_xtra) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the job object; load by id is its only forwarded method.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_job : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_job ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_job) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_job), this.GetType().Name == "n_comdata_job");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_job(c__n_comdata_job nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_job) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the job_xtra object, again forwarding only load by id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_job_xtra : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_job_xtra ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_job_xtra) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_job_xtra), this.GetType().Name == "n_comdata_job_xtra");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_job_xtra(c__n_comdata_job_xtra nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_job_xtra) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the lactnlog object: a load by id plus a four-argument status setter.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_lactnlog : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_lactnlog ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_lactnlog) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_lactnlog), this.GetType().Name == "n_comdata_lactnlog");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_lactnlog(c__n_comdata_lactnlog nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_lactnlog) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Takes a lead number that n_comdata_lead.setleadstatus does not, and returns short
		/// instead of int.
		/// </summary>
		public virtual short setleadstatus(int row, int leadno, string statuscode, string statusdetailcode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBLong 
pb__row = new PBLong(row);
			PBLong 
pb__leadno = new PBLong(leadno);
			PBString 
pb__statuscode = new PBString(statuscode);
			PBString 
pb__statusdetailcode = new PBString(statusdetailcode);
			// Row, lead number, status code and status detail code are passed in that order, and
			// the result is narrowed to short by the cast.
			result = (short) (((c__n_comdata_lactnlog) this.__nvo__).setleadstatus(pb__row, pb__leadno, pb__statuscode, pb__statusdetailcode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the lead object; its three addnote overloads differ only in how many values they
	/// pass on, and each calls the wrapped addnote with the same number of arguments.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_lead : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_lead ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_lead) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_lead), this.GetType().Name == "n_comdata_lead");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_lead(c__n_comdata_lead nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_lead) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// The one-argument form sends only the note text; no spoke code or recall values are
		/// supplied here, unlike the longer overloads.
		/// </summary>
		public virtual short addnote(string note)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			result = (short) (((c__n_comdata_lead) this.__nvo__).addnote(pb__note));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Returns the wrapped object's notepad as a .NET string; with no arguments to convert, the
		/// call sits directly between the session switch and the restore.
		/// </summary>
		public virtual string getnotepad()
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			string result;
			result = (string) (((c__n_comdata_lead) this.__nvo__).getnotepad());
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Takes a row and two status codes but no lead number, and returns int rather than the
		/// short returned by the lactnlog version.
		/// </summary>
		public virtual int setleadstatus(int row, string statuscode, string statusdetailcode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__row = new PBLong(row);
			PBString 
pb__statuscode = new PBString(statuscode);
			PBString 
pb__statusdetailcode = new PBString(statusdetailcode);
			result = (int) (((c__n_comdata_lead) this.__nvo__).setleadstatus(pb__row, pb__statuscode, pb__statusdetailcode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// The five-argument overload adds a recall user, date and time, with date and time
		/// arriving as two separate DateTime values.
		/// </summary>
		public virtual short addnote(string note, string spokecode, string recalluser, DateTime recalldate, DateTime recalltime)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			PBString 
pb__spokecode = new PBString(spokecode);
			PBString 
pb__recalluser = new PBString(recalluser);
			// recalldate becomes a PBDate and recalltime a PBTime, so the date belongs in the
			// first DateTime and the time in the second.
			PBDate 
pb__recalldate = new PBDate(recalldate);
			PBTime 
pb__recalltime = new PBTime(recalltime);
			result = (short) (((c__n_comdata_lead) this.__nvo__).addnote(pb__note, pb__spokecode, pb__recalluser, pb__recalldate, pb__recalltime));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Two-argument overload that sends the note with a spoke code but without any recall
		/// details.
		/// </summary>
		public virtual short addnote(string note, string spokecode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			PBString 
pb__spokecode = new PBString(spokecode);
			result = (short) (((c__n_comdata_lead) this.__nvo__).addnote(pb__note, pb__spokecode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the lead_xtra object; only load by id is forwarded.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_lead_xtra : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_lead_xtra ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_lead_xtra) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_lead_xtra), this.GetType().Name == "n_comdata_lead_xtra");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_lead_xtra(c__n_comdata_lead_xtra nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_lead_xtra) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the mailmerge object, loaded by id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_mailmerge : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_mailmerge ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_mailmerge) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_mailmerge), this.GetType().Name == "n_comdata_mailmerge");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_mailmerge(c__n_comdata_mailmerge nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_mailmerge) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the mailmerge_xtra object, loaded by id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_mailmerge_xtra : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_mailmerge_xtra ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_mailmerge_xtra) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_mailmerge_xtra), this.GetType().Name == "n_comdata_mailmerge_xtra");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_mailmerge_xtra(c__n_comdata_mailmerge_xtra nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_mailmerge_xtra) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the notepad object, adding a call that returns a name string.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_notepad : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_notepad ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_notepad) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_notepad), this.GetType().Name == "n_comdata_notepad");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_notepad(c__n_comdata_notepad nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_notepad) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Returns the string produced by the wrapped getnewinternalobjectname; nothing is passed
		/// in, so only the session switch surrounds the call.
		/// </summary>
		public virtual string getnewinternalobjectname()
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			string result;
			result = (string) (((c__n_comdata_notepad) this.__nvo__).getnewinternalobjectname());
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the pactnlog object, laid out like n_comdata_lactnlog but with a problem number
	/// in place of a lead number.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_pactnlog : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_pactnlog ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_pactnlog) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_pactnlog), this.GetType().Name == "n_comdata_pactnlog");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_pactnlog(c__n_comdata_pactnlog nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_pactnlog) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Row, problem number, status code and status detail code are wrapped and passed in that
		/// order, and the wrapped result is cast to short.
		/// </summary>
		public virtual short setproblemstatus(int row, int probno, string statuscode, string statusdetailcode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBLong 
pb__row = new PBLong(row);
			PBLong 
pb__probno = new PBLong(probno);
			PBString 
pb__statuscode = new PBString(statuscode);
			PBString 
pb__statusdetailcode = new PBString(statusdetailcode);
			result = (short) (((c__n_comdata_pactnlog) this.__nvo__).setproblemstatus(pb__row, pb__probno, pb__statuscode, pb__statusdetailcode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the paymentreceipt object, loaded by payment id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_paymentreceipt : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_paymentreceipt ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_paymentreceipt) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_paymentreceipt), this.GetType().Name == "n_comdata_paymentreceipt");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_paymentreceipt(c__n_comdata_paymentreceipt nvo)
		{
			base.__nvo__ = nvo;
		}

		/// <summary>
		/// The payment id goes over as a PBLong; for example, 1001 becomes PBLong(1001) before the
		/// call.
		/// </summary>
		public virtual int load(int paymentid)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__paymentid = new PBLong(paymentid);
			result = (int) (((c__n_comdata_paymentreceipt) this.__nvo__).load(pb__paymentid));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the pledger object; unlike most wrappers here it loads by two strings instead of
	/// an integer id, and it adds newrecord.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_pledger : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_pledger ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_pledger) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_pledger), this.GetType().Name == "n_comdata_pledger");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_pledger(c__n_comdata_pledger nvo)
		{
			base.__nvo__ = nvo;
		}

		/// <summary>
		/// Calls newrecord on the wrapped object with no arguments and casts its result to short.
		/// </summary>
		public virtual short newrecord()
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			result = (short) (((c__n_comdata_pledger) this.__nvo__).newrecord());
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Operating company comes first and purchase ledger code second, and both are passed as
		/// PBString values.
		/// </summary>
		public virtual int load(string operatingcompany, string purchaseledgercode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBString 
pb__operatingcompany = new PBString(operatingcompany);
			PBString 
pb__purchaseledgercode = new PBString(purchaseledgercode);
			result = (int) (((c__n_comdata_pledger) this.__nvo__).load(pb__operatingcompany, pb__purchaseledgercode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the problemproduct object, loaded by id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_problemproduct : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_problemproduct ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_problemproduct) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_problemproduct), this.GetType().Name == "n_comdata_problemproduct");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_problemproduct(c__n_comdata_problemproduct nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_problemproduct) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the problem object; its notepad and addnote members mirror those of
	/// n_comdata_lead, but it has no status setter.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_problem : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_problem ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_problem) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_problem), this.GetType().Name == "n_comdata_problem");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_problem(c__n_comdata_problem nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_problem) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Single-argument addnote: only the note text reaches the wrapped object.
		/// </summary>
		public virtual short addnote(string note)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			result = (short) (((c__n_comdata_problem) this.__nvo__).addnote(pb__note));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Returns the wrapped problem object's notepad text, cast to string.
		/// </summary>
		public virtual string getnotepad()
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			string result;
			result = (string) (((c__n_comdata_problem) this.__nvo__).getnotepad());
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Sends the note together with a spoke code, with no recall details.
		/// </summary>
		public virtual short addnote(string note, string spokecode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			PBString 
pb__spokecode = new PBString(spokecode);
			result = (short) (((c__n_comdata_problem) this.__nvo__).addnote(pb__note, pb__spokecode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}

		/// <summary>
		/// Five-argument addnote; the recall date is converted to PBDate and the recall time to
		/// PBTime, each from its own DateTime argument.
		/// </summary>
		public virtual short addnote(string note, string spokecode, string recalluser, DateTime recalldate, DateTime recalltime)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			short result;
			PBString 
pb__note = new PBString(note);
			PBString 
pb__spokecode = new PBString(spokecode);
			PBString 
pb__recalluser = new PBString(recalluser);
			PBDate 
pb__recalldate = new PBDate(recalldate);
			PBTime 
pb__recalltime = new PBTime(recalltime);
			result = (short) (((c__n_comdata_problem) this.__nvo__).addnote(pb__note, pb__spokecode, pb__recalluser, pb__recalldate, pb__recalltime));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the problem_xtra object; only load by id is forwarded.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_problem_xtra : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_problem_xtra ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_problem_xtra) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_problem_xtra), this.GetType().Name == "n_comdata_problem_xtra");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_problem_xtra(c__n_comdata_problem_xtra nvo)
		{
			base.__nvo__ = nvo;
		}

		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBLong 
pb__id = new PBLong(id);
			result = (int) (((c__n_comdata_problem_xtra) this.__nvo__).load(pb__id));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	}

	/// <summary>
	/// Wrapper for the prodcatg_offline object, loaded by operating company and category code
	/// rather than by a numeric id.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	public class n_comdata_prodcatg_offline : WeldaVan.VersionSpecific.n_comdataobj_detail
	{

		public n_comdata_prodcatg_offline ()
		{
			c__dotnetxmlapi.InitAssembly();
			this.__nvo__ = (c__n_comdata_prodcatg_offline) PBSession.CurrentSession.CreateInstance(typeof(c__n_comdata_prodcatg_offline), this.GetType().Name == "n_comdata_prodcatg_offline");
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal 
		n_comdata_prodcatg_offline(c__n_comdata_prodcatg_offline nvo)
		{
			base.__nvo__ = nvo;
		}

		/// <summary>
		/// Operating company comes first and category code second, both as PBString values, and the
		/// result is cast to int.
		/// </summary>
		public virtual int load(string operatingcompany, string categorycode)
		{
			c__dotnetxmlapi.InitSession(this.__nvo__.Session);
			
			int result;
			PBString 
pb__operatingcompany = new PBString(operatingcompany);
			PBString 
pb__categorycode = new PBString(categorycode);
			result = (int) (((c__n_comdata_prodcatg_offline) this.__nvo__).load(pb__operatingcompany, pb__categorycode));
			c__dotnetxmlapi.RestoreOldSession();
			return result;
		}
	} // class n_comdata_prodcatg_offline
} // namespace WeldaVan.VersionSpecific
