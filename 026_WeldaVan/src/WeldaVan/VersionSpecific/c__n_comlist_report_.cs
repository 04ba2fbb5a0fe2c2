    /*
     * Holds a report list whose data and report definition live in a c__n_intlist_report object,
     * created on first use by getbaseinternalobject and kept in the inherited
     * io_baseinternalobject field. Row edits, inserts, deletes, describe, save and the report
     * setters each fetch that object through getinternaldescendentlist and forward their arguments
     * and result unchanged. The retrieval-criteria accessors go through helper methods that take
     * the internal list as an explicit argument. The setter also converts the caller's array to an
     * unbounded string array first. Any forwarder called on a fresh object creates the internal
     * list as a side effect.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_report", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_report : c__n_comdataobj_list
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
            // IsValid is false for a null or destroyed object, so the internal list is built on
            // the first call and after destruction, and reused otherwise.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // The created object is also passed to setbaseinternalobject so the base class
                // holds the same instance.
                this.io_baseinternalobject = (c__n_intlist_report) this.CreateInstance(typeof(c__n_intlist_report), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("deleterow", new string[] { "long" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt deleterow(PBLong row)
        {
            // No row range check is made here, so the internal list's result for an invalid row is
            // returned as it is.
            return this.getinternaldescendentlist().deleterow(row);
        }

        [PBFunction("describe", new string[] { "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBString describe(PBString propertylist)
        {
            return this.getinternaldescendentlist().describe(propertylist);
        }

        [PBFunction("getinternaldescendentlist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_report getinternaldescendentlist()
        {
            // The cast holds while the field contains a c__n_intlist_report; another type stored
            // there would throw InvalidCastException.
            return (c__n_intlist_report) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_report");
        }

        [PBFunction("getretrievalcriteria", new string[] { "ref string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt getretrievalcriteria_1_345252223([PBArray(typeof(PBString))] ref PBArray criterialist)
        {
            // The array is passed by reference through the helper to the internal list. Whatever
            // the internal list places in criterialist is what the caller sees afterwards.
            return this.getretrievalcriteria_1_3452522491192498(this.getinternaldescendentlist(), ref criterialist);
        }

        [PBFunction("getretrievalcriteriaany", new string[] { "ref any" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt getretrievalcriteriaany_1_1875022546([PBArray(typeof(PBAny))] ref PBArray criterialist)
        {
            // This uses the same by-reference pass-through as getretrievalcriteria, but for an
            // array of any values.
            return this.getretrievalcriteriaany_1_18751239403475(this.getinternaldescendentlist(), ref criterialist);
        }

        [PBFunction("insertrow", new string[] { "long" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBLong insertrow(PBLong position)
        {
            // The position is passed as given, and the long returned by the internal list comes
            // back unchanged.
            return this.getinternaldescendentlist().insertrow(position);
        }

        [PBFunction("save", new string[] { "boolean" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt save(PBBoolean autocommit)
        {
            return this.getinternaldescendentlist().save(autocommit);
        }

        [PBFunction("setitem", new string[] { "long", "string", "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitem(PBLong row, PBString column, PBString value)
        {
            return this.getinternaldescendentlist().setitem(row, column, value);
        }

        [PBFunction("setitemdatetime", new string[] { "long", "string", "datetime" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value)
        {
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
            return this.getinternaldescendentlist().setitemnumber(row, column, value);
        }

        [PBFunction("setreport", new string[] { "string", "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setreport(PBString report, PBString reportlibrary)
        {
            // The report name and library are forwarded as a pair. setreportsyntax below takes a
            // single syntax string instead.
            return this.getinternaldescendentlist().setreport(report, reportlibrary);
        }

        [PBFunction("setreportsyntax", new string[] { "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setreportsyntax(PBString reportsyntax)
        {
            return this.getinternaldescendentlist().setreportsyntax(reportsyntax);
        }

        [PBFunction("setretrievalcriteria", new string[] { "string" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBInt setretrievalcriteria_1_345252223([PBArray(typeof(PBString))] PBArray criterialist)
        {
            // The caller's array is converted with ToUnbounded for PBString elements and cast to
            // PBUnboundedStringArray before the helper receives it. A conversion result of any
            // other type would make the cast throw.
            return this.setretrievalcriteria_1_3452522491192498(this.getinternaldescendentlist(), (PBUnboundedStringArray) criterialist.ToUnbounded(typeof(PBString)));
        }

        /// <summary>
        /// The internal list arrives as an explicit argument. A new PBUnboundedStringArray is built
        /// and filled from criterialist through AssignFrom, and that new array is passed on instead
        /// of the argument. The internal list's result is then returned.
        /// </summary>
        public PBInt setretrievalcriteria_1_3452522491192498(c__n_intlist_report this__object, PBArray criterialist)
        {
            PBArray local = new PBUnboundedStringArray();
            local.AssignFrom(criterialist);
            PBInt local2 = this__object.setretrievalcriteria_1_345252223(local);
            return local2;
        }

        public PBInt getretrievalcriteria_1_3452522491192498(c__n_intlist_report this__object, ref PBArray criterialist)
        {
            // criterialist is passed by reference, so an array the internal list assigns to it
            // replaces the caller's variable through both ref hops.
            PBInt local = this__object.getretrievalcriteria_1_345252223(ref criterialist);
            return local;
        }

        public PBInt getretrievalcriteriaany_1_18751239403475(c__n_intlist_report this__object, ref PBArray criterialist)
        {
            // This mirrors the string helper above for any-valued criteria, with the same
            // by-reference hand-off and an unchanged return code.
            PBInt local = this__object.getretrievalcriteriaany_1_1875022546(ref criterialist);
            return local;
        }

        public c__n_comlist_report()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_report(PBAny v)
        {
            // An any array is unpacked into a new instance that is returned only when
            // FromUnboundedAnyArray gives a positive result, and null otherwise. Any other held
            // value is cast directly and throws if it is of another type.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_report local = new c__n_comlist_report();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_report) v.Value;
        }
    }

