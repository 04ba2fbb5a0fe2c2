/*
 * Wraps a list of division product item groups held in an internal object that is created lazily
 * and cached in the inherited io_baseinternalobject field. The typed accessor and
 * getbaseinternalobject share that one instance. Converting from PBAny either casts an existing
 * instance or populates a new one from an unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_divproditemgroup", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_divproditemgroup : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_divproditemgroup getinternaldescendentlist()
		{
			// Goes through getbaseinternalobject, so the internal object exists before the cast is
			// applied.
			return (c__n_intlist_divproditemgroup)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_divproditemgroup");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// The internal object is rebuilt only when it is missing or no longer valid, which
			// keeps one shared instance across calls.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_divproditemgroup)CreateInstance(typeof(c__n_intlist_divproditemgroup));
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

		public c__n_comlist_divproditemgroup()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_divproditemgroup(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_divproditemgroup();
				if (o.FromUnboundedAnyArray(arr) > 0) {
					// For example, a count of 3 returns the new object, while a count of 0 returns
					// null.
					return o;
				}
				return null;
			}

			// A value that is neither an array nor this class throws InvalidCastException.
			return (c__n_comlist_divproditemgroup)(object)v.Value;
		}
	}

