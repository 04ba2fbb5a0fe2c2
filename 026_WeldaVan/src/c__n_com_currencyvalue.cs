using Sybase.PowerBuilder;

[PBGroup("n_com_currencyvalue", PBGroupType.TYPE, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\u005c7.02.000\u005c7.02.000000 2017-10-02 xyz 2. full build\u005cgaldavex.pbl", null, "dotnetxmlapi")]
class c__n_com_currencyvalue: c__n_comobj
{
	/// <summary>
	/// All currency calls go through here, so the settings made by one call on this wrapper are
	/// seen by the next.
	/// </summary>
	[PBFunction("getinternaldescendent", new string[] {}, PBModifier.PROTECTED, PBFunctionType.LOCAL)]
	public virtual c__n_internal_currencyvalue getinternaldescendent() 
	{
		c__n_internal_currencyvalue l_internalobject;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.getinternaldescendent()
		// Description:
		//
		// in this case we are calling the method from the generated 
		// base class we inherit from. note that we are calling a virtual 
		// method which will be overridden in the implementation of the 
		// most derived class so we will get the correct implementation
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getbaseinternalobject());
		
		return l_internalobject;
	}
	
	[PBFunction("getcurrencymask", new string[] {"integer", "boolean"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getcurrencymask(PBInt formatstyle, PBBoolean includesymbol)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.getcurrencymask()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.getcurrencymask(formatstyle, includesymbol);
	}
	
	[PBFunction("getcurrencyvalue", new string[] {"integer", "integer", "boolean"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getcurrencyvalue(PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.getcurrencyvalue()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.getcurrencyvalue(formatstyle, roundingstyle, includesymbol);
	}
	
	/// <summary>
	/// This parses a formatted string into the held value; the format and rounding styles should
	/// match those used when the value is read back, or the round trip may differ.
	/// </summary>
	[PBFunction("setcurrencyvalue", new string[] {"string", "integer", "integer"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setcurrencyvalue(PBString formattedcurrency, PBInt formatstyle, PBInt roundingstyle)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.setcurrencyvalue()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.setcurrencyvalue(formattedcurrency, formatstyle, roundingstyle);
	}
	
	/// <summary>
	/// The decimal places set here are kept in the shared internal object, so they affect later
	/// mask and value calls on this wrapper.
	/// </summary>
	[PBFunction("setcurrencydecimals", new string[] {"integer"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setcurrencydecimals(PBInt decimalplaces)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.setcurrencydecimals()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.setcurrencydecimals(decimalplaces);
	}
	
	/// <summary>
	/// The rate is converted with ToPBDecimal(-1) before it is passed on; the multiply flag is
	/// forwarded unchanged.
	/// </summary>
	[PBFunction("setbaseconversionrate", new string[] {"decimal", "boolean"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setbaseconversionrate(PBDecimal rate, PBBoolean multiply)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.setbaseconversionrate()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.setbaseconversionrate(rate.ToPBDecimal(-1), multiply);
	}
	
	[PBFunction("setcurrencymask", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setcurrencymask(PBString mask)
	{
		c__n_internal_currencyvalue l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.setcurrencymask()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_currencyvalue)((PBPowerObject)this.getinternaldescendent());
		
		return l_internalobject.setcurrencymask(mask);
	}
	
	/// <summary>
	/// This must name the class created in getbaseinternalobject.
	/// </summary>
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override PBString getnewinternalobjectname()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.getnewinternalobjectname()
		// Description:
		//
		// return the name of the internal PB class that the method creates. the layer method then 
		// checks to see if we can support that name - if not it doesn't bother to create an instance of it
		//
		// NOTE: n_com_currencyvalue is generated in the internal class decorated with this method with the base class name of the internal object to create
		//
		// *************************************************************
		
		return new PBString("n_internal_currencyvalue");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override c__n_internalobject getbaseinternalobject()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_currencyvalue.getbaseinternalobject()
		// Description:
		//
		// NOTE: as this will only ever be called by the com sub-type this is the most derived internal object. 
		// so in this case we check that we have created an internal base object of the correct class. if not
		// then create it and save off for future calls.
		//
		// *************************************************************
		
		if(!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			// The currency object holds state such as the mask, the decimal places and the
			// conversion rate, so creating it only once keeps those settings across calls.
			this.io_baseinternalobject = (c__n_internal_currencyvalue)base.CreateInstance(typeof(c__n_internal_currencyvalue), new object[] { });
			// The new instance is also handed to the base class so both layers share one internal
			// object.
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
	/// An any-array is rebuilt into a fresh wrapper, and null is returned if the rebuild reports
	/// zero or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_com_currencyvalue(PBAny v)
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
			c__n_com_currencyvalue comv = new c__n_com_currencyvalue();
			if(comv.FromUnboundedAnyArray(a) > 0)
			{
				return comv;
			}
			return null;
		}
		else
		{
			return (c__n_com_currencyvalue)v.Value;
		}
	}
	public c__n_com_currencyvalue()
	{
		this._init();
	}
}
