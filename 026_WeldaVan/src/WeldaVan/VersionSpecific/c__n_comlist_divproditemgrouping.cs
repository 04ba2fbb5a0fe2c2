/*
 * Exposes a list of division product item groupings and passes edits and saves through to a lazily
 * created internal object. getbaseinternalobject builds that object on first use and caches it in
 * the inherited io_baseinternalobject field. Each forwarding method fetches it through
 * getinternaldescendentlist, so any of them can be the call that creates it. None of these
 * forwarders checks or changes the arguments or the result. A PBAny conversion either casts an
 * existing instance or fills a new one from an unbounded any-array.
 */
using Sybase.PowerBuilder;

	[PBGroup("n_comlist_divproditemgrouping", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 xyz 2. full build\galdavex.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_comlist_divproditemgrouping : c__n_comdataobj_list
	{
		[PBFunction("getinternaldescendentlist", new string[]{}, PBModifier.Public, PBFunctionType.Event)]
		public virtual c__n_intlist_divproditemgrouping getinternaldescendentlist()
		{
			// The cast relies on the getbaseinternalobject override creating a
			// c__n_intlist_divproditemgrouping.
			return (c__n_intlist_divproditemgrouping)getbaseinternalobject();
		}

		[PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override Sybase.PowerBuilder.PBString getnewinternalobjectname()
		{
			return new Sybase.PowerBuilder.PBString("n_intlist_divproditemgrouping");
		}

		[PBFunction("save", new string[]{"boolean"}, PBModifier.Protected, PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt save(Sybase.PowerBuilder.PBBoolean autocommit)
		{
			// The autocommit flag goes to the internal list, and its integer result comes back
			// unchanged.
			return getinternaldescendentlist().save(autocommit);
		}

		[PBFunction("setitem", new string[]{"long", "string", "string"}, PBModifier.Protected, PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt setitem(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBString value)
		{
			// The row number, column name and string value are passed through as given, so row and
			// column checks are left to the internal list.
			return getinternaldescendentlist().setitem(row, column, value);
		}

		[PBFunction("setitemdatetime", new string[]{"long", "string", "datetime"}, PBModifier.Protected, PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt setitemdatetime(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBDateTime value)
		{
			// Forwards a datetime value for the given row and column, and returns the internal
			// list's result.
			return getinternaldescendentlist().setitemdatetime(row, column, value);
		}

		[PBFunction("setitemnull", new string[]{"long", "string"}, PBModifier.Protected, PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt setitemnull(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column)
		{
			// Asks the internal list to set the cell at the given row and column to null, and
			// returns its result.
			return getinternaldescendentlist().setitemnull(row, column);
		}

		[PBFunction("setitemnumber", new string[]{"long", "string", "double"}, PBModifier.Protected, PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt setitemnumber(Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString column, Sybase.PowerBuilder.PBDouble value)
		{
			// Numbers reach the internal list as a double, and its integer result is returned
			// unchanged.
			return getinternaldescendentlist().setitemnumber(row, column, value);
		}

		[PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Protected, PBFunctionType.Event)]
		public override c__n_internalobject getbaseinternalobject()
		{
			// The internal object is created and registered when missing or invalid, so the
			// setters and save above all work on the same instance.
			if (!PBSystemFunctions.IsValid(io_baseinternalobject)) {
				io_baseinternalobject = (c__n_intlist_divproditemgrouping)CreateInstance(typeof(c__n_intlist_divproditemgrouping));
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

		public c__n_comlist_divproditemgrouping()
		{
			this._init();
			return;
		}

		public static explicit operator c__n_comlist_divproditemgrouping(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
				var o = new c__n_comlist_divproditemgrouping();
				if (o.FromUnboundedAnyArray(arr) > 0) {
					// A count of 0 or less returns null rather than an object with only some of
					// its data filled.
					return o;
				}
				return null;
			}

			return (c__n_comlist_divproditemgrouping)(object)v.Value;
		}
	}

