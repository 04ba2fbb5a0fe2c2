/*
 * Wraps PowerBuilder nonvisual objects in .NET classes that form a single inheritance chain, each
 * keeping its runtime instance in the shared __nvo__ field. Every public constructor switches to
 * the assembly's session, asks the current session to create the matching runtime type, and then
 * restores the previous session, so those calls must stay paired. Dispose reverses this by
 * destroying the held instance inside the session that owns it. Internal constructors take an
 * instance that already exists.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_internalobject : IDisposable
	{
		/// <summary>
		/// Runtime instance behind this wrapper; each subclass constructor assigns its own, more
		/// specific runtime type here.
		/// </summary>
		internal c__n_internalobject __nvo__;
		/// <summary>
		/// Makes Dispose run only once, so a second call returns before touching the session again.
		/// </summary>
		bool ____disposed____ = false;
		public void Dispose()
		{
			if (____disposed____)
				return;
			____disposed____ = true;
			
			// Switches to the session that owns the instance so the destroy runs there;
			// RestoreOldSession afterwards puts the previous session back.
			c__dotnetxmlapi.InitSession(__nvo__.Session);
			((IPBSession)PBSession.CurrentSession).DestroyObject(__nvo__);
			c__dotnetxmlapi.RestoreOldSession();
		}
		public n_internalobject()
		{
			c__dotnetxmlapi.InitAssembly();
			// The second argument is true only when this constructor matches the runtime type; for
			// example, it is false here while an n_intdata_integrationschedule is built, because
			// its base constructors all run first.
			__nvo__ = (c__n_internalobject)PBSession.CurrentSession.CreateInstance(typeof(c__n_internalobject),  GetType().Name == "n_internalobject");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		/// <summary>
		/// Wraps an existing runtime instance without creating one or switching sessions.
		/// </summary>
		internal n_internalobject(c__n_internalobject nvo)
		{
			__nvo__ = nvo;
		}
	}
	
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_internaldataobj : n_internalobject
	{
		
		public n_internaldataobj()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_internaldataobj)PBSession.CurrentSession.CreateInstance(typeof(c__n_internaldataobj),  GetType().Name == "n_internaldataobj");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_internaldataobj(c__n_internaldataobj nvo)
		{
			__nvo__ = nvo;
		}
	}
	
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_internaldataobj_update : n_internaldataobj
	{
		
		public n_internaldataobj_update()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_internaldataobj_update)PBSession.CurrentSession.CreateInstance(typeof(c__n_internaldataobj_update),  GetType().Name == "n_internaldataobj_update");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_internaldataobj_update(c__n_internaldataobj_update nvo)
		{
			__nvo__ = nvo;
		}
	}
	
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_internaldataobj_detail : n_internaldataobj_update
	{
		
		public n_internaldataobj_detail()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_internaldataobj_detail)PBSession.CurrentSession.CreateInstance(typeof(c__n_internaldataobj_detail),  GetType().Name == "n_internaldataobj_detail");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_internaldataobj_detail(c__n_internaldataobj_detail nvo)
		{
			__nvo__ = nvo;
		}
	}
	
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_intdata_integrationschedulerun : n_internaldataobj_detail
	{
		
		public n_intdata_integrationschedulerun()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_intdata_integrationschedulerun)PBSession.CurrentSession.CreateInstance(typeof(c__n_intdata_integrationschedulerun),  GetType().Name == "n_intdata_integrationschedulerun");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_intdata_integrationschedulerun(c__n_intdata_integrationschedulerun nvo)
		{
			__nvo__ = nvo;
		}
	}
	
	[System.Diagnostics.DebuggerStepThrough]
	public  class n_intdata_integrationschedule : n_internaldataobj_detail
	{
		
		public n_intdata_integrationschedule()
		{
			c__dotnetxmlapi.InitAssembly();
			__nvo__ = (c__n_intdata_integrationschedule)PBSession.CurrentSession.CreateInstance(typeof(c__n_intdata_integrationschedule),  GetType().Name == "n_intdata_integrationschedule");
			c__dotnetxmlapi.RestoreOldSession();
		}
		
		internal n_intdata_integrationschedule(c__n_intdata_integrationschedule nvo)
		{
			__nvo__ = nvo;
		}
	}
}
