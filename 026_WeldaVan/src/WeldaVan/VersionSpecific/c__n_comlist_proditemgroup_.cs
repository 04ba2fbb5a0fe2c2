    /*
     * Holds a product-item-group list backed by a c__n_intlist_proditemgroup object that is made
     * on first request and cached in the inherited io_baseinternalobject field.
     * getbaseinternalobject does the lazy creation, getinternaldescendentlist hands back the same
     * object as its concrete type, and getnewinternalobjectname reports the matching type name.
     * The create and destroy events just call the base versions.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_proditemgroup", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_proditemgroup : c__n_comdataobj_list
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
            // Because IsValid is false for null or destroyed objects, creation happens on the
            // first call and again after the internal list has been destroyed.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // The created object is registered through setbaseinternalobject as well as stored
                // in the field.
                this.io_baseinternalobject = (c__n_intlist_proditemgroup) this.CreateInstance(typeof(c__n_intlist_proditemgroup), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternaldescendentlist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_proditemgroup getinternaldescendentlist()
        {
            // This cast holds only while the field contains a c__n_intlist_proditemgroup; another
            // type would raise InvalidCastException.
            return (c__n_intlist_proditemgroup) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_proditemgroup");
        }

        public c__n_comlist_proditemgroup()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_proditemgroup(PBAny v)
        {
            // An any array fills a new instance, which is kept only if FromUnboundedAnyArray
            // returns a positive value; a result of zero or below yields null.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_proditemgroup local = new c__n_comlist_proditemgroup();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_proditemgroup) v.Value;
        }
    }

