/*
 * Wraps a c__n_comapp_shared object and inherits every forwarding method of n_comapp, which reach
 * this object through the shared __nvo__ field.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comapp_shared:WeldaVan.VersionSpecific.n_comapp
	{
		/// <summary>
		/// n_comapp() runs first and builds a c__n_comapp with the flag false; this constructor
		/// then replaces __nvo__.
		/// </summary>
		public n_comapp_shared()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comapp_shared)(pbsession.CreateInstance(typeof(c__n_comapp_shared), ((this.GetType().Name == "n_comapp_shared"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		internal n_comapp_shared(c__n_comapp_shared nvo) {
			__nvo__ = nvo;
		}
	}
}
