/*
 * Wraps a delivery-locations list held in an internal object that is built on demand and cached in
 * the inherited io_baseinternalobject field. The typed accessor returns that same cached instance.
 * Converting from PBAny either casts an existing instance or fills a new one from an unbounded
 * any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_deliverylocations", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_deliverylocations : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_deliverylocations getinternaldescendentlist()
		{
			return (c__n_intlist_deliverylocations)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			// Returns a string that matches the name of the internal list type created below.
			return new Sybase.PowerBuilder.PBString("n_intlist_deliverylocations");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				// The new instance is assigned to the field before setbaseinternalobject receives
				// it, so the value returned afterwards is that same instance.
				io_baseinternalobject = (c__n_intlist_deliverylocations)CreateInstance(typeof(c__n_intlist_deliverylocations));
				setbaseinternalobject(io_baseinternalobject);
			}
			
			return io_baseinternalobject;
		}

		[PBEvent("create")]
		public override void create()
		{
			base.create();
			return;
		}

		[PBEvent("destroy")]
		public override void destroy()
		{
			base.destroy();
			return;
		}

		public c__n_comlist_deliverylocations()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_deliverylocations(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_deliverylocations();
				// For example, a return of 0 from FromUnboundedAnyArray skips this branch and the
				// conversion yields null.
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			return (c__n_comlist_deliverylocations)(object)v.Value;
		}
	}

