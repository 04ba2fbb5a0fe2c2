/*
 * Exposes a division list through an internal object that is created on first request and cached
 * in the inherited io_baseinternalobject field. getinternaldivisionlist returns that object in
 * typed form. A PBAny conversion builds an instance from an unbounded any-array or casts an
 * existing one.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_division", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_division : c__n_comdataobj_list
	{
		[PBFunction("getinternaldivisionlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_division getinternaldivisionlist()
		{
			// The first call creates and registers the internal object, and later calls return the
			// same instance while it stays valid.
			return (c__n_intlist_division)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_division");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// An invalid held object, such as one already destroyed, counts the same as no object
			// and is replaced.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_division)CreateInstance(typeof(c__n_intlist_division));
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

		public c__n_comlist_division()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_division(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_division();
				if (o.FromUnboundedAnyArray(arr) > 0) {
					// A count of 0 or below leads to null instead of a half-filled object.
					return o;
				}
				return null;
			}

			return (c__n_comlist_division)(object)v.Value;
		}
	}

