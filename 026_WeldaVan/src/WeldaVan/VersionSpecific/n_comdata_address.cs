/*
 * Wraps a c__n_comdata_address object created in the current PowerBuilder session and forwards
 * load(id) to it under the wrapped object's session.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comdata_address:WeldaVan.VersionSpecific.n_comdataobj_detail
	{
		public n_comdata_address()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comdata_address)(pbsession.CreateInstance(typeof(c__n_comdata_address), ((this.GetType().Name == "n_comdata_address"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal n_comdata_address(c__n_comdata_address nvo) {
			__nvo__ = nvo;
		}
		public virtual int load(int id)
		{
			c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
			int rtn;
			// PBLong is the PowerBuilder 32-bit long, which matches the int parameter.
			PBLong pbid = new PBLong(id);
				rtn = (int)(((c__n_comdata_address)(this.__nvo__)).load(pbid));
			c__dotnetxmlapi.RestoreOldSession();
			// The result is returned only after RestoreOldSession has run.
			return rtn;
		}
	}
}
