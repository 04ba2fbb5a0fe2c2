/*
 * Exposes a contract-schedule list through an internal object. getbaseinternalobject creates it
 * lazily and stores it in the inherited io_baseinternalobject field, and getinternaldescendentlist
 * hands it out in typed form. The explicit PBAny conversion either casts an existing instance or
 * builds one from an unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_contractschedule", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_contractschedule : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_contractschedule getinternaldescendentlist()
		{
			// Calling this creates the internal object if it is not yet valid, so callers need no
			// separate setup step.
			return (c__n_intlist_contractschedule)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_contractschedule");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// The check uses validity, not just null, so an internal object that has been
			// destroyed is replaced by a fresh one.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_contractschedule)CreateInstance(typeof(c__n_intlist_contractschedule));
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

		public c__n_comlist_contractschedule()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_contractschedule(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_contractschedule();
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			// Values that are not arrays are cast straight to this class, and a value of any other
			// type throws InvalidCastException.
			return (c__n_comlist_contractschedule)(object)v.Value;
		}
	}

