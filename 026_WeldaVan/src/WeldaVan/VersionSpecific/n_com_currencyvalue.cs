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
	public class n_com_currencyvalue : n_comobj
	{
		/// <summary>
		/// Like the other wrappers, this constructor creates its runtime object with the caller's
		/// session saved and restored.
		/// </summary>
		public n_com_currencyvalue()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_com_currencyvalue)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_com_currencyvalue), this.GetType().Name == "n_com_currencyvalue");
			c__dotnetxmlapi.RestoreOldSession();
		}
		/// <summary>
		/// This constructor wraps an existing runtime object without creating one.
		/// </summary>
		internal n_com_currencyvalue(c__n_com_currencyvalue nvo) 
		{
			__nvo__ = nvo;
		}
	}
}
