/*
 * Wraps a c__n_comapp_threadsafe object and inherits all forwarding methods of n_comapp, which
 * call it through the shared __nvo__ field.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific{
	[System.Diagnostics.DebuggerStepThrough]
	public class n_comapp_threadsafe:WeldaVan.VersionSpecific.n_comapp
	{
		public n_comapp_threadsafe()
		{
			c__dotnetxmlapi.InitAssembly();
			PBSessionBase pbsession = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession);
			__nvo__ = (c__n_comapp_threadsafe)(pbsession.CreateInstance(typeof(c__n_comapp_threadsafe), ((this.GetType().Name == "n_comapp_threadsafe"))));
			c__dotnetxmlapi.RestoreOldSession();
		}

		/// <summary>
		/// No base constructor is named, so n_comapp() still runs first and creates a c__n_comapp
		/// that this assignment replaces.
		/// </summary>
		internal n_comapp_threadsafe(c__n_comapp_threadsafe nvo) {
			__nvo__ = nvo;
		}
	}
}
