/*
 * Serves as the base for objects that pair an internal object with an internal application and
 * create a .NET object through them on first use. The internal application is kept per instance
 * when it reports itself thread-safe and otherwise in one application-wide slot, and lookups
 * prefer the per-instance one. The .NET object is cached on the internal object.
 * setinternalapplication should come before setbaseinternalobject, which passes the application
 * on. getbaseinternalobject and getdotnetname must be overridden for getdotnetobject to work.
 */
using System.Diagnostics;
using Sybase.PowerBuilder;

[PBGroupAttribute("n_comobj", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 kmt 2. full build\\galdavex.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comobj : PBNonVisualObject
{
	// Variables
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] // Hide the property in debugger
	private c__n_internal_application n_comobj__io_internal_application_shared__sharedvariable;

	/// <summary>
	/// Set only by setinternalapplication for thread-safe applications, and when valid it takes
	/// precedence in getinternalapplication.
	/// </summary>
	[PBVariableAttribute((VariableTypeKind)2, "io_internal_application_threadsafe", null, "n_comobj", null, null, (PBModifier)1, "")]
	protected PBNonVisualObject io_internal_application_threadsafe;

	/// <summary>
	/// Stored by setbaseinternalobject and cleared by destructor; getbaseinternalobject in this
	/// class does not return it.
	/// </summary>
	[PBVariableAttribute((VariableTypeKind)2, "io_baseinternalobject", null, "n_comobj", null, null, (PBModifier)1, "")]
	protected c__n_internalobject io_baseinternalobject;

	// Shared variables accessor
	[DebuggerBrowsable(DebuggerBrowsableState.Never)] // Hide the property in debugger
	private c__n_internal_application IO_INTERNAL_APPLICATION_SHARED
	{
		get
		{
			// Shared objects keep their own copy in the private field, and other objects use the
			// field on the current application. setinternalapplication and getinternalapplication
			// write and read that application field directly rather than through this accessor.
			if (IsSharedObject)
			{
				return n_comobj__io_internal_application_shared__sharedvariable;
			}
			else
			{
				return c__dotnetxmlapi.GetCurrentApplication().n_comobj_8__io_internal_application_shared_30;
			}
		}
		set
		{
			if (IsSharedObject)
			{
				this.n_comobj__io_internal_application_shared__sharedvariable = value;
			}
			else
			{
				c__dotnetxmlapi.GetCurrentApplication().n_comobj_8__io_internal_application_shared_30 = value;
			}
		}
	}

	public c__n_comobj()
	{
		_init();
	}

	[PBEventTokenAttribute((PBEventTokens)672), PBNoImplement, PBEventAttribute("activate")]
	public virtual PBLong activate()
	{
		return PBLong.NullValue;
	}

	[PBEventAttribute("deactivate"), PBEventTokenAttribute((PBEventTokens)673), PBNoImplement]
	public virtual PBLong deactivate()
	{
		return PBLong.NullValue;
	}

	[PBFunctionAttribute("setinternalapplication", new string[] { "n_internal_application" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setinternalapplication(c__n_internal_application ao_internal_app)
	{
		// An invalid argument returns -1 and leaves both stores unchanged.
		if (!(bool)PBSystemFunctions.IsValid(ao_internal_app))
		{
			return new PBInt(-1);
		}
		if ((bool)ao_internal_app.getthreadsafe())
		{
			io_internal_application_threadsafe = ao_internal_app;
		}
		else
		{
			// A non-thread-safe application replaces the application-wide value seen by every
			// instance that has no thread-safe application of its own.
			c__dotnetxmlapi.GetCurrentApplication().n_comobj_8__io_internal_application_shared_30 = ao_internal_app;
		}
		return new PBInt(1);
	}

	[PBFunctionAttribute("getinternalapplication", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual c__n_internal_application getinternalapplication()
	{
		if ((bool)PBSystemFunctions.IsValid(this.io_internal_application_threadsafe))
		{
			return this.io_internal_application_threadsafe as c__n_internal_application;
		}

		// The fallback is returned without a validity check, so it can be null if no
		// non-thread-safe application has been stored.
		return c__dotnetxmlapi.GetCurrentApplication().n_comobj_8__io_internal_application_shared_30;
	}

	[PBFunctionAttribute("getdotnetname", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getdotnetname()
	{
		PBThrowable lthr_throwable = null;

		// This default throws a PBThrowable that names the class, so a class that uses
		// getdotnetobject must override getdotnetname.
		lthr_throwable = CreateInstance(typeof(PBThrowable), new object[0]) as PBThrowable;
		lthr_throwable.Text = (new PBString("The object ")) + (this.ClassName()) + (new PBString(" has not implemented the function \"GetDotNetName\""));

		throw new PBThrowableE(lthr_throwable);
	}

	[PBFunctionAttribute("getdotnetobject", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBOleObject getdotnetobject()
	{
		c__n_internal_application linv_internapp = default(c__n_internal_application);
		PBString ls_name = null;
		PBOleObject lole_obj = null;
		// Reuses the .NET object cached on the internal object. Only when none is valid is a new
		// one created by name through the internal application and stored back, so later calls get
		// the same instance.
		lole_obj = (this.getbaseinternalobject().getdotnetobject()) as PBOleObject;
		if (!(bool)PBSystemFunctions.IsValid(lole_obj))
		{
			ls_name = this.getdotnetname();

			linv_internapp = this.getinternalapplication();

			lole_obj = (linv_internapp.getnewdotnetinstance(ls_name, this)) as PBOleObject;

			this.getbaseinternalobject().setdotnetobject(lole_obj);

		}

		return lole_obj;
	}

	[PBFunctionAttribute("setbaseinternalobject", new string[] { "n_internalobject" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setbaseinternalobject(c__n_internalobject internalobject)
	{
		this.io_baseinternalobject = internalobject;
		// Passes on the internal application as it stands now, and a later setinternalapplication
		// does not reach this internal object.
		io_baseinternalobject.setapplication(this.getinternalapplication());
		return new PBInt(1);
	}

	[PBFunctionAttribute("setdotnetobject", new string[] { "oleobject" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt setdotnetobject(PBOleObject dotnetobject)
	{
		return this.getbaseinternalobject().setdotnetobject(dotnetobject);
	}

	[PBFunctionAttribute("getnewinternalobjectname", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBString getnewinternalobjectname()
	{
		return new PBString("");
	}

	[PBFunctionAttribute("getbaseinternalobject", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public virtual c__n_internalobject getbaseinternalobject()
	{
		// Returns null here rather than io_baseinternalobject, so getdotnetobject and
		// setdotnetobject need an override that returns a real object.
		c__n_internalobject lnvo_internal = default(c__n_internalobject);
		lnvo_internal = null;

		return lnvo_internal;
	}

	// Events
	[PBEventAttribute("create")]
	public override void create()
	{
		base.create();

		this.TriggerEvent(new PBString("constructor"));
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		this.TriggerEvent(new PBString("destructor"));

		base.destroy();
	}

	[PBEventTokenAttribute((PBEventTokens)168), PBEventAttribute("destructor")]
	public override PBLong destructor()
	{
		// Only drops the reference; the internal object itself is not destroyed here.
		this.io_baseinternalobject = null;

		return new PBLong(0);
	}

	public static explicit operator c__n_comobj(PBAny av_value)
	{
		if (av_value.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray la_values = (PBUnboundedAnyArray)av_value.Value;
			c__n_comobj lo_object = new c__n_comobj();
			if (lo_object.FromUnboundedAnyArray(la_values) > 0)
			{
				return lo_object;
			}
			return null;
		}
		return (c__n_comobj)av_value.Value;
	}
}
