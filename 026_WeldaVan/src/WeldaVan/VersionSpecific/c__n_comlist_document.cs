/*
 * Exposes a document list through an internal object that is created on demand and cached in the
 * inherited io_baseinternalobject field. getinternaldocumentlist returns it in typed form. A PBAny
 * conversion either casts an existing instance or fills a new one from an unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_document", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_document : c__n_comdataobj_list
	{
		[PBFunction("getinternaldocumentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_document getinternaldocumentlist()
		{
			// The first call creates the internal object, and later calls reuse it while it
			// remains valid.
			return (c__n_intlist_document)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_document");
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// The check is for validity, not just null, so a destroyed internal object is
			// replaced.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_document)CreateInstance(typeof(c__n_intlist_document));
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

		public c__n_comlist_document()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_document(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_document();
				// Only a positive count returns the new object, and a count of 0 or below returns
				// null.
				if (o.FromUnboundedAnyArray(arr) > 0) {
					return o;
				}
				return null;
			}

			return (c__n_comlist_document)(object)v.Value;
		}
	}

