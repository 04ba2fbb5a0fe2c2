/*
 * Gives callers a contract list held in an internal object. getbaseinternalobject creates that
 * object on first use and keeps it in the inherited io_baseinternalobject field. Both the typed
 * accessor and the quick-search call reach the list through it. The PBAny conversion accepts
 * either an existing instance or an unbounded any-array that fills a new one.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_contract", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_contract : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_contract getinternaldescendentlist()
		{
			// The cast holds because the getbaseinternalobject override below creates a
			// c__n_intlist_contract.
			return (c__n_intlist_contract)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_contract");
		}

		[PBFunction("buildquicksearchsql", new string[]{"string"}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString buildquicksearchsql(Sybase.PowerBuilder.PBString searchtext)
		{
			// Passes the search text on unchanged and returns the resulting string as it is.
			return getinternaldataobjlist().buildquicksearchsql(searchtext);
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// Creates a new internal object and registers it when none is held or the held one is
			// no longer valid.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_contract)CreateInstance(typeof(c__n_intlist_contract));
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

		public c__n_comlist_contract()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_contract(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_contract();
				// A count of 0 or less means failure, so the caller gets null rather than a partly
				// filled object.
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			return (c__n_comlist_contract)(object)v.Value;
		}
	}

