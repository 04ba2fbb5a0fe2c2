/*
 * Reaches the profile through the internal application instead of creating it directly.
 * getinternalprofile asks getinternalapplication for the profile and also stores it in
 * io_baseinternalobject. getinternalapplication first creates a c__n_comapp_shared when the base
 * reports no valid application. getprofilename and setdotnetobject both go through
 * getinternalprofile.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comobj_profile", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comobj_profile : c__n_comobj
{
	/// <summary>
	/// Holds the fallback application created in getinternalapplication; no other member of this
	/// class reads it.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_dummy_com_app", null, "n_comobj_profile", null, null, PBModifier.Protected, "")]
	protected PBNonVisualObject io_dummy_com_app;
	
	[PBFunction("getinternalprofile", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_internal_profile getinternalprofile()
	{
		c__n_internal_profile lnv_profile = null;
		lnv_profile =
			getinternalapplication().getprofile();
		// Each call overwrites the base internal object with whatever profile the application
		// currently returns.
		io_baseinternalobject =
			lnv_profile;
		return lnv_profile;
	}
	
	[PBFunction("getprofilename", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBString getprofilename()
	{
		return getinternalprofile().getprofilename();
	}
	
	[PBFunction("getinternalapplication", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public override c__n_internal_application getinternalapplication()
	{
		// A null application and an invalid one are handled alike. After the fallback is created,
		// the base getter is asked again rather than returning io_dummy_com_app, so the result is
		// whatever the base then reports.
		if ((bool) (PBSystemFunctions.IsNull(new PBAny((c__n_internal_application) (PBSystemFunctions.PBCheckNull(base.getinternalapplication())))) | ! PBSystemFunctions.IsValid(base.getinternalapplication()))) {
			io_dummy_com_app = (c__n_comapp_shared) (CreateInstance(typeof(c__n_comapp_shared), new object[0]));
		}
		return base.getinternalapplication();
	}
	
	[PBFunction("setdotnetobject", new string[] {"oleobject"}, PBModifier.None, PBFunctionType.Function)]
	public override PBInt setdotnetobject(PBOleObject dotnetobject)
	{
		// The .NET object is handed to the profile, and the profile's return code is passed back
		// to the caller.
		return getinternalprofile().setdotnetobject(dotnetobject);
	}
	
	[PBEvent("create")]
	public override void create()
	{
		base.create();
	}
	
	[PBEvent("destroy")]
	public override void destroy()
	{
		base.destroy();
	}
	
	public c__n_comobj_profile()
	{
		_init();
	}
	
	public static explicit operator c__n_comobj_profile(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comobj_profile result = new c__n_comobj_profile();
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comobj_profile) (v.Value);
	}
}
