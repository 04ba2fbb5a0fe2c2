/*
 * Wraps an inventory list held in an internal object that getbaseinternalobject creates lazily and
 * caches in the inherited io_baseinternalobject field. The typed accessor returns that cached
 * instance. Converting from PBAny either casts an existing instance or fills a new one from an
 * unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_inventory", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_inventory : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_inventory getinternaldescendentlist()
		{
			// The cast holds because the override below creates a c__n_intlist_inventory.
			return (c__n_intlist_inventory)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_inventory");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// A new internal object is created and registered when none is held or the held one is
			// invalid.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_inventory)CreateInstance(typeof(c__n_intlist_inventory));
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

		public c__n_comlist_inventory()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_inventory(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_inventory();
				// For example, a count of 0 returns null instead of a partly filled object.
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			// A null Value gives null, and a value of another type throws InvalidCastException.
			return (c__n_comlist_inventory)(object)v.Value;
		}
	}

