using Sybase.PowerBuilder;

[PBGroup("n_com_cmssession", PBGroupType.TYPE, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\u005c7.02.000\u005c7.02.000000 2017-10-02 xyz 2. full build\u005cgaldavex.pbl", null, "dotnetxmlapi")]
class c__n_com_cmssession: c__n_comobj
{
	/// <summary>
	/// Each public call goes through this accessor, so the internal session object is created
	/// lazily on the first call of any kind.
	/// </summary>
	[PBFunction("getinternalcmssession", new string[] {}, PBModifier.PROTECTED, PBFunctionType.LOCAL)]
	public virtual c__n_internal_cmssession getinternalcmssession() 
	{
		c__n_internal_cmssession l_internalobject;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getinternalcmssession()
		// Description:
		//
		// in this case we are calling the method from the generated 
		// base class we inherit from. note that we are calling a virtual 
		// method which will be overridden in the implementation of the 
		// most derived class so we will get the correct implementation
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getbaseinternalobject());
		
		return l_internalobject;
	}
	
	[PBFunction("authenticatesession", new string[] {"string", "decimal", "boolean"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt authenticatesession(PBString sessionid, PBDecimal requiredauthority, PBBoolean requirecrmuser)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.authenticatesession()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		// The decimal is converted with ToPBDecimal(-1) before it is handed on, unlike the other
		// arguments, which are passed unchanged.
		return l_internalobject.authenticatesession(sessionid, requiredauthority.ToPBDecimal(-1), requirecrmuser);
	}
	
	[PBFunction("getopenbasket", new string[] {"string", "string", "string", "boolean", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getopenbasket(PBString contno, PBString opco, PBString baskettype, PBBoolean useshared, PBString sessionid)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getopenbasket()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.getopenbasket(contno, opco, baskettype, useshared, sessionid);
	}
	
	[PBFunction("getsessiondata", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getsessiondata(PBString column)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getsessiondata()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.getsessiondata(column);
	}
	
	[PBFunction("getunidentifiedbasketcontact", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getunidentifiedbasketcontact(PBString opco)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getunidentifiedbasketcontact()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.getunidentifiedbasketcontact(opco);
	}
	
	/// <summary>
	/// This overload takes no token; the six-argument login below adds one, and both reach the same
	/// internal object.
	/// </summary>
	[PBFunction("login", new string[] {"string", "string", "long", "string", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt login(PBString emailaddress, PBString password, PBLong timeout, PBString opco, PBString sessionid)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.login()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.login(emailaddress, password, timeout, opco, sessionid);
	}
	
	[PBFunction("logout", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt logout(PBString sessionid)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.logout()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.logout(sessionid);
	}
	
	[PBFunction("getsessionxml", new string[] {"string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBString getsessionxml(PBString sessionid)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getsessionxml()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.getsessionxml(sessionid);
	}
	
	[PBFunction("setsessionxml", new string[] {"string", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setsessionxml(PBString sessionid, PBString sessionxml)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.setsessionxml()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.setsessionxml(sessionid, sessionxml);
	}
	
	/// <summary>
	/// Same as the five-argument login plus a token; PowerBuilder tells the two overloads apart by
	/// the argument list in the PBFunction attribute.
	/// </summary>
	[PBFunction("login", new string[] {"string", "string", "long", "string", "string", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt login(PBString emailaddress, PBString password, PBLong timeout, PBString opco, PBString sessionid, PBString token)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.login()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.login(emailaddress, password, timeout, opco, sessionid, token);
	}
	
	/// <summary>
	/// The contact number is a long here, while getopenbasket takes its contact number as a string.
	/// </summary>
	[PBFunction("alterpassword", new string[] {"long", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt alterpassword(PBLong contno, PBString password)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.alterpassword()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.alterpassword(contno, password);
	}
	
	/// <summary>
	/// The impersonation is recorded against the given session id through the shared internal
	/// object, so it takes effect in later calls on that session.
	/// </summary>
	[PBFunction("setimpersonate", new string[] {"string", "long"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt setimpersonate(PBString sessionid, PBLong targetcontact)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.setimpersonate()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.setimpersonate(sessionid, targetcontact);
	}
	
	[PBFunction("verifypassword", new string[] {"long", "string"}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public virtual PBInt verifypassword(PBLong contno, PBString password)
	{
		c__n_internal_cmssession l_internalobject = null;
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.verifypassword()
		// Description:
		//
		// direct the call through to the descendent implementation object
		//
		// *************************************************************
		
		l_internalobject = (c__n_internal_cmssession)((PBPowerObject)this.getinternalcmssession());
		
		return l_internalobject.verifypassword(contno, password);
	}
	
	/// <summary>
	/// This string must name the same class that getbaseinternalobject instantiates.
	/// </summary>
	[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override PBString getnewinternalobjectname()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getnewinternalobjectname()
		// Description:
		//
		// return the name of the internal PB class that the method creates. the layer method then 
		// checks to see if we can support that name - if not it doesn't bother to create an instance of it
		//
		// NOTE: n_com_cmssession is generated in the internal class decorated with this method with the base class name of the internal object to create
		//
		// *************************************************************
		
		return new PBString("n_internal_cmssession");
	}
	
	[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.INSTANCE, PBFunctionType.LOCAL)]
	public override c__n_internalobject getbaseinternalobject()
	{
		
		// *************************************************************
		//
		// Function Name: n_com_cmssession.getbaseinternalobject()
		// Description:
		//
		// NOTE: as this will only ever be called by the com sub-type this is the most derived internal object. 
		// so in this case we check that we have created an internal base object of the correct class. if not
		// then create it and save off for future calls.
		//
		// *************************************************************
		
		if(!PBSystemFunctions.IsValid(this.io_baseinternalobject))
		{
			// The session implementation is created once per wrapper and then reused, so the
			// login, logout and session data calls all act on the same internal object.
			this.io_baseinternalobject = (c__n_internal_cmssession)base.CreateInstance(typeof(c__n_internal_cmssession), new object[] { });
			// Registering the instance with the base class keeps base-level code and this wrapper
			// pointing at one shared object instead of two.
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
	/// A PBAny wrapping an unbounded any-array is rebuilt into a new wrapper, and null is returned
	/// when the rebuild fails; any other value is cast directly and throws on a mismatch.
	/// </summary>
	public static explicit operator c__n_com_cmssession(PBAny v)
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
			c__n_com_cmssession comv = new c__n_com_cmssession();
			if(comv.FromUnboundedAnyArray(a) > 0)
			{
				return comv;
			}
			return null;
		}
		else
		{
			return (c__n_com_cmssession)v.Value;
		}
	}
	/// <summary>
	/// _init prepares the fields that the lazy creation in getbaseinternalobject checks.
	/// </summary>
	public c__n_com_cmssession()
	{
		this._init();
	}
}
