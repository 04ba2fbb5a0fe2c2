/*
 * Wraps a c__n_comdata_addphone object and adds one load method. load forwards an id as a PBLong
 * and returns the wrapped result as int, bracketed by InitSession and RestoreOldSession.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_addphone:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_addphone()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_addphone)(pbsession.CreateInstance(typeof(c__n_comdata_addphone), ((this.GetType().Name == "n_comdata_addphone"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Adopts an existing object; the parameterless constructor of n_comdataobj_detail still
		/// runs first.
		/// </summary>
		internal n_comdata_addphone(c__n_comdata_addphone nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int addphoneid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBLong pbaddphoneid = new PBLong(addphoneid);
				rtn = (int)(((c__n_comdata_addphone)(this.__nvo__)).load(pbaddphoneid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
