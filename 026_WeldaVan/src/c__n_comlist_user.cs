/*
 * Gives access to user-list operations through a c__n_intlist_user that the list base class holds
 * and creates on first use. The typed accessor here is named getinternaluserlist.
 * generateuserpassword goes through it and returns the inner object's string for the given user
 * code unchanged.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comlist_user", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comlist_user : c__n_comdataobj_list
{
	
	[PBFunction("getinternaluserlist", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual c__n_intlist_user getinternaluserlist()
	{
		// The cast holds because getbaseinternalobject only ever stores a c__n_intlist_user.
		return (c__n_intlist_user) getbaseinternalobject();
	}
	
	[PBFunction("generateuserpassword", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBString generateuserpassword(PBString usercode)
	{
		// Calling through the accessor guarantees the inner object exists before the password is
		// requested.
		return getinternaluserlist().generateuserpassword(usercode);
	}
	
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override PBString getnewinternalobjectname()
	{
		return new PBString("n_intlist_user");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public override c__n_internalobject getbaseinternalobject()
	{
		// A missing or destroyed inner object is replaced and then registered with the base class.
		if ((bool) ! PBSystemFunctions.IsValid(io_baseinternalobject)) {
			io_baseinternalobject = (c__n_intlist_user) (CreateInstance(typeof(c__n_intlist_user), new object[0]));
			setbaseinternalobject(io_baseinternalobject);
		}
		return io_baseinternalobject;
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
	
	public c__n_comlist_user()
	{
		_init();
	}
	
	public static explicit operator c__n_comlist_user(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comlist_user result = new c__n_comlist_user();
			// Zero or less from FromUnboundedAnyArray returns null instead of a partly loaded
			// list.
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comlist_user) (v.Value);
	}
}
