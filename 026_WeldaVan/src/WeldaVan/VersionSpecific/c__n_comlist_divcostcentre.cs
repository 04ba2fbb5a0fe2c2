/*
 * Provides a division cost-centre list by delegating to an internal object. That object is created
 * lazily by getbaseinternalobject and held in the inherited io_baseinternalobject field. The
 * constructor does not create it; the first call to getbaseinternalobject does.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_divcostcentre", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_divcostcentre : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_divcostcentre getinternaldescendentlist()
		{
			// This works only because the getbaseinternalobject override creates a
			// c__n_intlist_divcostcentre, so a different type there would make this cast throw.
			return (c__n_intlist_divcostcentre)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_divcostcentre");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// The object is recreated when missing or invalid, and otherwise the cached instance
			// is reused.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_divcostcentre)CreateInstance(typeof(c__n_intlist_divcostcentre));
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

		public c__n_comlist_divcostcentre()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_divcostcentre(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_divcostcentre();
				// Any positive count is treated as success and returns the filled object.
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			// A null Value gives null here, and a value of a different type throws
			// InvalidCastException.
			return (c__n_comlist_divcostcentre)(object)v.Value;
		}
	}

