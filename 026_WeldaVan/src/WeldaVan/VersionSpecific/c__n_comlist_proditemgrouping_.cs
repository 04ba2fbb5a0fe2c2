    /*
     * Holds a product-item-grouping list whose data sits in a c__n_intlist_proditemgrouping
     * object, created lazily by getbaseinternalobject and stored in the inherited
     * io_baseinternalobject field. Besides the shared accessors, it offers save and four setitem
     * variants. Each one fetches the internal list through getinternaldescendentlist and passes
     * its arguments and return code straight through. Because every forwarder goes through that
     * accessor, calling any of them on a fresh object first creates the internal list.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_proditemgrouping", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_proditemgrouping : c__n_comdataobj_list
    {
        [PBEvent("create")]
        public override void create()
        {
            base.create();
        }

        [PBEvent("destroy")]
        public override void destroy()
        {
            base.destroy();
        }

        [PBFunction("getbaseinternalobject", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // IsValid is false for null or destroyed objects, so the internal list is created on
            // the first call or after destruction, and reused otherwise.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // The new object is also given to setbaseinternalobject so the base class refers
                // to the same instance.
                this.io_baseinternalobject = (c__n_intlist_proditemgrouping) this.CreateInstance(typeof(c__n_intlist_proditemgrouping), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternaldescendentlist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_proditemgrouping getinternaldescendentlist()
        {
            // The cast works while the field holds the type created above; another object type
            // stored there would throw InvalidCastException.
            return (c__n_intlist_proditemgrouping) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_proditemgrouping");
        }

        [PBFunction("save", new string[] { "boolean" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt save(PBBoolean autocommit)
        {
            // The autocommit flag and the integer result pass through unchanged, so whether the
            // save counts as a success is decided entirely by the internal list.
            return this.getinternaldescendentlist().save(autocommit);
        }

        [PBFunction("setitem", new string[] { "long", "string", "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitem(PBLong row, PBString column, PBString value)
        {
            // Row and column go through as given, with no range check at this level. An
            // out-of-range row is handled by the internal list, and its return code comes back
            // unchanged.
            return this.getinternaldescendentlist().setitem(row, column, value);
        }

        [PBFunction("setitemdatetime", new string[] { "long", "string", "datetime" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value)
        {
            // This follows the same pass-through pattern as setitem, carrying a datetime value
            // instead of a string.
            return this.getinternaldescendentlist().setitemdatetime(row, column, value);
        }

        [PBFunction("setitemnull", new string[] { "long", "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitemnull(PBLong row, PBString column)
        {
            return this.getinternaldescendentlist().setitemnull(row, column);
        }

        [PBFunction("setitemnumber", new string[] { "long", "string", "double" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitemnumber(PBLong row, PBString column, PBDouble value)
        {
            // The value travels as a double, so any conversion to the column's own type happens in
            // the internal list.
            return this.getinternaldescendentlist().setitemnumber(row, column, value);
        }

        public c__n_comlist_proditemgrouping()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_proditemgrouping(PBAny v)
        {
            // An any array is unpacked into a new instance that is returned only when
            // FromUnboundedAnyArray gives a positive count, and null otherwise. Any other held
            // value is cast directly.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_proditemgrouping local = new c__n_comlist_proditemgrouping();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_proditemgrouping) v.Value;
        }
    }

