/*
 * Exposes a division-budget list through an internal object that getbaseinternalobject creates
 * lazily and caches in the inherited io_baseinternalobject field. The typed accessor returns that
 * cached instance. A PBAny conversion either casts an existing instance or fills a new one from an
 * unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_divisionbudget", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_divisionbudget : c__n_comdataobj_list
	{
		/// <summary>
		/// Starts as null, and the attribute records it as a protected PowerBuilder instance
		/// variable even though the C# field is public.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "io_list", null, "n_comlist_divisionbudget", null, null, PBModifier.Protected, "")]
		public c__n_internaldataobj_list io_list = null;

		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_divisionbudget getinternaldescendentlist()
		{
			// The cast depends on the override below creating a c__n_intlist_divisionbudget.
			return (c__n_intlist_divisionbudget)getbaseinternalobject();
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// When no valid object is held, a new one is created, stored and registered before it
			// is returned.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_divisionbudget)CreateInstance(typeof(c__n_intlist_divisionbudget));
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

		public c__n_comlist_divisionbudget()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_divisionbudget(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_divisionbudget();
				if (o.FromUnboundedAnyArray(arr) > 0) {
					// Positive counts return the filled object, and 0 or less returns null.
					return o;
				}
				return null;
			}

			return (c__n_comlist_divisionbudget)(object)v.Value;
		}
	}

