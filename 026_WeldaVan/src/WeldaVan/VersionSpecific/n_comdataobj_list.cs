/*
 * Wraps a c__n_comdataobj_list object and forwards list operations to it: select criteria, SQL
 * select text, filter, sort, quick search, retrieve limit, retrieve method and retrieve. Each
 * method brackets its call with InitSession and RestoreOldSession and converts arguments as it
 * goes: string to PBString, int to PBLong, short to PBInt and bool to PBBoolean. This class keeps
 * no state besides __nvo__; whatever settings the setters leave are held by the wrapped object,
 * which is the same object that later retrieve and retrievequicksearch calls reach.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public partial class n_comdataobj_list:WeldaVan.VersionSpecific.n_comdataobj
	{
		public n_comdataobj_list()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			// Passes true only for an exact n_comdataobj_list; a subclass passes false here, so
			// its constructor can replace __nvo__.
			__nvo__ = (c__n_comdataobj_list)(pbsession.CreateInstance(typeof(c__n_comdataobj_list), ((this.GetType().Name == "n_comdataobj_list"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Adopts an existing list object without creating one or reading the current session.
		/// </summary>
		internal n_comdataobj_list(c__n_comdataobj_list nvo) {
			__nvo__ = nvo;
		}
		/// <summary>
		/// Takes no arguments; the wrapped object's int result is returned as it is.
		/// </summary>
		public virtual int retrieve()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
				rtn = (int)(((c__n_comdataobj_list)(this.__nvo__)).retrieve());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// field and value go as PBString, and matchtype goes as PBInt in the same order; what
		/// matchtype values mean is decided by the wrapped object.
		/// </summary>
		public virtual int addselectcriteria(string field, string value, short matchtype)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBString pbfield = new PBString(field);
			PBString pbvalue = new PBString(value);
			PBInt pbmatchtype = new PBInt(matchtype);
				rtn = (int)(((c__n_comdataobj_list)(this.__nvo__)).addselectcriteria(pbfield, pbvalue, pbmatchtype));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Sends raw SQL text as a single PBString, unlike addselectcriteria's separate field,
		/// value and match type.
		/// </summary>
		public virtual int addselectcriteriasql(string sql)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBString pbsql = new PBString(sql);
				rtn = (int)(((c__n_comdataobj_list)(this.__nvo__)).addselectcriteriasql(pbsql));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Forwards a call with no arguments and returns the wrapped int result.
		/// </summary>
		public virtual int clearselectcriteria()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
				rtn = (int)(((c__n_comdataobj_list)(this.__nvo__)).clearselectcriteria());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// getsqlselect and setsqlselect below both act on the same wrapped object, one returning a
		/// string and the other taking one.
		/// </summary>
		public virtual string getsqlselect()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comdataobj_list)(this.__nvo__)).getsqlselect());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setsqlselect(string sql)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbsql = new PBString(sql);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setsqlselect(pbsql));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual string getfilter()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comdataobj_list)(this.__nvo__)).getfilter());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual short setfilter(string filter)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbfilter = new PBString(filter);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setfilter(pbfilter));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Returns a string from the wrapped object; retrievequicksearch below takes the same kind
		/// of searchtext but returns an int.
		/// </summary>
		public virtual string buildquicksearchsql(string searchtext)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
			PBString pbsearchtext = new PBString(searchtext);
				rtn = (string)(((c__n_comdataobj_list)(this.__nvo__)).buildquicksearchsql(pbsearchtext));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// Forwards a call with no arguments and returns the wrapped result as a string.
		/// </summary>
		public virtual string builddefaultexclusionsql()
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			string rtn;
				rtn = (string)(((c__n_comdataobj_list)(this.__nvo__)).builddefaultexclusionsql());
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		public virtual int retrievequicksearch(string searchtext)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBString pbsearchtext = new PBString(searchtext);
				rtn = (int)(((c__n_comdataobj_list)(this.__nvo__)).retrievequicksearch(pbsearchtext));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// setsort takes only a sort string; setsqlsort below also sends a bool.
		/// </summary>
		public virtual short setsort(string sort)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbsort = new PBString(sort);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setsort(pbsort));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// cleardefaultsort is wrapped as PBBoolean and passed second, after the sort string.
		/// </summary>
		public virtual short setsqlsort(string sort, bool cleardefaultsort)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBString pbsort = new PBString(sort);
			PBBoolean pbcleardefaultsort = new PBBoolean(cleardefaultsort);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setsqlsort(pbsort, pbcleardefaultsort));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// top and start both go as PBLong in that order; for example, setretrievelimit(50, 100)
		/// passes 50 as the first argument and 100 as the second.
		/// </summary>
		public virtual short setretrievelimit(int top, int start)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBLong pbtop = new PBLong(top);
			PBLong pbstart = new PBLong(start);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setretrievelimit(pbtop, pbstart));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
		/// <summary>
		/// retrievetype is a short and goes over as PBInt; the short status returned is cast from
		/// the wrapped result.
		/// </summary>
		public virtual short setretrievemethod(short retrievetype)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			short rtn;
			PBInt pbretrievetype = new PBInt(retrievetype);
				rtn = (short)(((c__n_comdataobj_list)(this.__nvo__)).setretrievemethod(pbretrievetype));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
