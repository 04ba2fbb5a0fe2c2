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
	public class n_com_accsysdisctype : n_comobj
	{
		/// <summary>
		/// This wrapper exposes only its constructors, so the runtime object is created without any
		/// callable members on this side.
		/// </summary>
		public n_com_accsysdisctype()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_com_accsysdisctype)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_com_accsysdisctype), this.GetType().Name == "n_com_accsysdisctype");
			c__dotnetxmlapi.RestoreOldSession();
		}
		/// <summary>
		/// This constructor wraps an existing runtime object instead of creating one.
		/// </summary>
		internal n_com_accsysdisctype(c__n_com_accsysdisctype nvo) 
		{
			__nvo__ = nvo;
		}
	}
}
