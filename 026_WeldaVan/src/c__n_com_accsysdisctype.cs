using Sybase.PowerBuilder;

[PBGroup("n_com_accsysdisctype", PBGroupType.TYPE, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\u005c7.02.000\u005c7.02.000000 2017-10-02 xyz 2. full build\u005cgaldavex.pbl", null, "dotnetxmlapi")]
class c__n_com_accsysdisctype: c__n_comobj
{
	/// <summary>
	/// Returns the cached internal object typed as the discount implementation; the cast only
	/// succeeds because getbaseinternalobject below always creates that exact type.
	/// </summary>
	[PBFunction("getinternaldescendent", new string[] {}, PBModifier.PROTECTED, PBFunctionType.LOCAL)]
	public virtual c__n_internal_accsysdisctype getinternaldescendent() 
	{
		c__n_internal_accsysdisctype l_internalobject;
		
		// *************************************************************
		//
		// Function Name: n_com_accsysdisctype.getinternaldescendent()
		// Description:
		//
		// in this case we are calling the method from the generated 
		// base class we inherit from. note that we are calling a virtual 
		// method which will be overridden in the implementation of the 
		// most derived class so we will get the correct implementation
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_accsysdisctype)((PBPowerObject)this.getbaseinternalobject());
		
		return l_internalobject;
	}
	
	/// <summary>
	/// Passes the operating company code straight through; any validation or empty-string handling
	/// happens in the internal object.
	/// </summary>
	[PBFunction("getcompoundoveralldiscountvalue", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt getcompoundoveralldiscountvalue(PBString opco)
	{
		c__n_internal_accsysdisctype l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_accsysdisctype.getcompoundoveralldiscountvalue()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_accsysdisctype)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.of_getcompoundoveralldiscountvalue(opco);
	}
	
	/// <summary>
	/// The returned name must match the class that getbaseinternalobject creates, or the two would
	/// disagree about which internal type backs this wrapper.
	/// </summary>
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override PBString getnewinternalobjectname()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_accsysdisctype.getnewinternalobjectname()
		// Description:
		//
		// return the name of the internal PB class that the method creates. the layer method then 
		// checks to see if we can support that name - if not it doesn't bother to create an instance of it
		//
		// NOTE: n_com_accsysdisctype is generated in the internal class decorated with this method with the base class name of the internal object to create
		//
		// *************************************************************
		
		return new PBString("n_internal_accsysdisctype");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override c__n_internalobject getbaseinternalobject()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_accsysdisctype.getbaseinternalobject()
		// Description:
		//
		// NOTE: as this will only ever be called by the com sub-type this is the most derived internal object. 
		// so in this case we check that we have created an internal base object of the correct class. if not
		// then create it and save off for future calls.
		//
		// *************************************************************
		
		if(!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			// The internal object is created only when the cached one is missing or no longer
			// valid, so every call after the first reuses the same instance and any state it
			// holds.
			this.io_baseinternalobject = (c__n_internal_accsysdisctype)base.CreateInstance(typeof(c__n_internal_accsysdisctype), new object[] { });
			// The base class is told about the new instance too, so base-level code that reaches
			// the internal object sees this one rather than creating its own.
			setbaseinternalobject(this.io_baseinternalobject);
		}
		
		return this.io_baseinternalobject;
	}
	
	//************************************************
	// create
	//************************************************
	[PBEvent("create")]
	public override void create()
	{
		base.create();
		
	}
	//************************************************
	// destroy
	//************************************************
	[PBEvent("destroy")]
	public override void destroy()
	{
		base.destroy();
		
	}
	/// <summary>
	/// An unbounded any-array is rebuilt into a fresh wrapper, and null is returned when
	/// FromUnboundedAnyArray reports zero or less; any other value is cast directly and throws if
	/// it is not this type.
	/// </summary>
	public static explicit operator c__n_com_accsysdisctype(PBAny v)
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
			c__n_com_accsysdisctype comv = new c__n_com_accsysdisctype();
			if(comv.FromUnboundedAnyArray(a) > 0)
			{
				return comv;
			}
			return null;
		}
		else
		{
			return (c__n_com_accsysdisctype)v.Value;
		}
	}
	/// <summary>
	/// _init must run before any call, because every forwarding method relies on the fields it sets
	/// up.
	/// </summary>
	public c__n_com_accsysdisctype()
	{
		this._init();
	}
}
