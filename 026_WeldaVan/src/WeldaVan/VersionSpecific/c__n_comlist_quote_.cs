    /*
     * Holds a quote list whose data is kept in a c__n_intlist_quote object, built on first use and
     * stored in the inherited io_baseinternalobject field. getbaseinternalobject creates or reuses
     * that object, and getinternalquotelist returns it typed as the concrete list. The create and
     * destroy events only run the base handlers.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_quote", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_quote : c__n_comdataobj_list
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
            // IsValid is false for a null or destroyed object, so the internal list is created on
            // the first call or after destruction. Later calls reuse the cached one.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                // The new object is also handed to setbaseinternalobject so the base class sees
                // the same instance.
                this.io_baseinternalobject = (c__n_intlist_quote) this.CreateInstance(typeof(c__n_intlist_quote), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternalquotelist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_quote getinternalquotelist()
        {
            // The cast succeeds while the field holds a c__n_intlist_quote; any other stored type
            // would throw InvalidCastException.
            return (c__n_intlist_quote) this.getbaseinternalobject();
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_quote");
        }

        public c__n_comlist_quote()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_quote(PBAny v)
        {
            // An any array is unpacked into a new instance, returned only when
            // FromUnboundedAnyArray reports a positive result and null otherwise. Other values are
            // cast directly.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_quote local = new c__n_comlist_quote();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_quote) v.Value;
        }
    }

