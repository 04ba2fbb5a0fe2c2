    /*
     * Holds a product-category list whose data is kept in a c__n_intlist_prodcatg object, which is
     * built on first use and stored in the inherited io_baseinternalobject field.
     * getbaseinternalobject creates that object or reuses it, and getinternaldescendentlist
     * returns it typed as the concrete list. The create and destroy events only run the base
     * handlers.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_prodcatg_offline", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_prodcatg_offline : c__n_comdataobj_list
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
            // IsValid is false for a null or destroyed object. The internal list is therefore
            // built on the first call and rebuilt after it has been destroyed, and later calls
            // reuse the cached one.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // The new object is also handed to setbaseinternalobject, so the base class is
                // told about the same instance.
                this.io_baseinternalobject = (c__n_intlist_prodcatg) this.CreateInstance(typeof(c__n_intlist_prodcatg), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternaldescendentlist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_prodcatg getinternaldescendentlist()
        {
            // This cast works while the field holds the type created in getbaseinternalobject; any
            // other object stored there would throw InvalidCastException.
            return (c__n_intlist_prodcatg) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_prodcatg");
        }

        public c__n_comlist_prodcatg_offline()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_prodcatg_offline(PBAny v)
        {
            // An any array is unpacked into a new instance, which is returned only when
            // FromUnboundedAnyArray gives a positive result and is null otherwise. Any other held
            // value is cast directly.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_prodcatg_offline local = new c__n_comlist_prodcatg_offline();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_prodcatg_offline) v.Value;
        }
    }

