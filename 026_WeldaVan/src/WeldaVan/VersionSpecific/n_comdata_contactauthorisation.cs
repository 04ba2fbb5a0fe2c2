/*
 * Wraps a c__n_comdata_contactauthorisation object. Its load takes limitid, sends it as PBLong and
 * returns the wrapped result cast to int.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_contactauthorisation:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_contactauthorisation()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_contactauthorisation)(pbsession.CreateInstance(typeof(c__n_comdata_contactauthorisation), ((this.GetType().Name == "n_comdata_contactauthorisation"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// Adopts an existing object; the parameterless n_comdataobj_detail constructor still runs
		/// before this assignment.
		/// </summary>
		internal n_comdata_contactauthorisation(c__n_comdata_contactauthorisation nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int limitid)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			PBLong pblimitid = new PBLong(limitid);
				rtn = (int)(((c__n_comdata_contactauthorisation)(this.__nvo__)).load(pblimitid));
			c__dotnetxmlapi.RestoreOldSession();
			return rtn;
		}
	}
}
