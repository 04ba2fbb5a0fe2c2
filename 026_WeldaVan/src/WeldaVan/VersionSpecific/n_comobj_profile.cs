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
	public class n_comobj_profile : n_comobj
	{
		/// <summary>
		/// This constructor creates its runtime object in the current session, with the same
		/// session bracketing as the other wrappers.
		/// </summary>
		public n_comobj_profile()
		{
			c__dotnetxmlapi.InitAssembly();
			// The flag is true only when the constructed type is exactly n_comobj_profile.
			__nvo__ = (c__n_comobj_profile)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_comobj_profile), this.GetType().Name == "n_comobj_profile");
			c__dotnetxmlapi.RestoreOldSession();
		}
		/// <summary>
		/// This constructor wraps an existing runtime object and does not create a new one.
		/// </summary>
		internal n_comobj_profile(c__n_comobj_profile nvo) 
		{
			__nvo__ = nvo;
		}
		/// <summary>
		///Returns the profile name of the machine's PowerBuilder. 
		///
		///Parameters:
		///None
		///
		///Returns:  string
		/// </summary>
		public virtual string getprofilename()
		{
			// The runtime object's session is made active before the call and restored after it.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			string __pbreturnval;
			__pbreturnval = (string)((c__n_comobj_profile)__nvo__).getprofilename();
			c__dotnetxmlapi.RestoreOldSession();
			return (string)(__pbreturnval);
		}
	}
}
