    /*
     * Holds a product-item list whose data lives in a c__n_intlist_proditem object that
     * getbaseinternalobject creates lazily and keeps in the inherited io_baseinternalobject field.
     * getinternaldescendentlist returns that same object typed as the concrete list. The create
     * and destroy events only defer to the base handlers.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_proditem", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_proditem : c__n_comdataobj_list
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
            // IsValid fails for a null or destroyed object, so a fresh internal list is made on
            // first use or after destruction. Otherwise the cached instance is returned.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // Passing the new object to setbaseinternalobject keeps the base class pointing at
                // the same instance.
                this.io_baseinternalobject = (c__n_intlist_proditem) this.CreateInstance(typeof(c__n_intlist_proditem), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternaldescendentlist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_proditem getinternaldescendentlist()
        {
            // The cast depends on the field holding a c__n_intlist_proditem; any other type there
            // would throw InvalidCastException.
            return (c__n_intlist_proditem) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_proditem");
        }

        public c__n_comlist_proditem()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_proditem(PBAny v)
        {
            // An any array becomes a new instance only when FromUnboundedAnyArray returns more
            // than zero, and null otherwise. Other values are cast as they are.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_proditem local = new c__n_comlist_proditem();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_proditem) v.Value;
        }
    }

