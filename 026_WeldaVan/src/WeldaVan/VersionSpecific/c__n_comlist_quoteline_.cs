    /*
     * Holds a quote-line list whose data lives in a c__n_intlist_quotelne object that
     * getbaseinternalobject makes on first use and caches in the inherited io_baseinternalobject
     * field. The three formatting getters compare the requested row with rowcount before
     * forwarding. A row past the end therefore yields an empty string without any call into the
     * internal list. All other arguments pass through as given.
     */
    using Sybase.PowerBuilder;

    [PBGroup("n_comlist_quoteline", PBGroupType.n_standalone_attribute, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comlist_quoteline : c__n_comdataobj_list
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
            // first use or rebuilt after destruction. The new object is then passed to
            // setbaseinternalobject.
            if (!PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intlist_quotelne) this.CreateInstance(typeof(c__n_intlist_quotelne), new object[0]);
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }

        [PBFunction("getinternalquotelnelist", new string[0], PBModifier.pt_function_variable, PBFunctionType.n_presto_external)]
        public virtual c__n_intlist_quotelne getinternalquotelnelist()
        {
            // This cast relies on the field holding a c__n_intlist_quotelne; any other type there
            // would throw InvalidCastException.
            return (c__n_intlist_quotelne) this.getbaseinternalobject();
        }

        [PBFunction("getitemcurrency", new string[] { "long", "string", "string", "integer", "integer", "boolean" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
        {
            // Only the upper bound is tested. With a rowcount of 3, row 4 returns an empty string,
            // while rows 1 to 3, and also a row of 0 or below, reach the internal list.
            if (row > this.rowcount())
            {
                return new PBString("");
            }
            // The currency code, format style, rounding style and symbol flag are forwarded
            // untouched. The formatted text is produced entirely by the internal list.
            return this.getinternalquotelnelist().getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol);
        }

        [PBFunction("getitemcurrencymask", new string[] { "long", "string", "string", "integer", "boolean" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBString getitemcurrencymask(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBBoolean includesymbol)
        {
            // The same guard as in getitemcurrency applies, so a row beyond rowcount gives an
            // empty mask string.
            if (row > this.rowcount())
            {
                return new PBString("");
            }
            return this.getinternalquotelnelist().getitemcurrencymask(row, column, currencycode, formatstyle, includesymbol);
        }

        [PBFunction("getitemquantity", new string[] { "long", "string", "integer", "integer" }, PBModifier.none, PBFunctionType.n_presto_external)]
        public virtual PBString getitemquantity(PBLong row, PBString column, PBInt formatstyle, PBInt roundingstyle)
        {
            // The same guard applies again, so when rowcount is 0 every positive row returns an
            // empty string.
            if (row > this.rowcount())
            {
                return new PBString("");
            }
            return this.getinternalquotelnelist().getitemquantity(row, column, formatstyle, roundingstyle);
        }

        [PBFunction("getnewinternalobjectname", new string[0], PBModifier.none, PBFunctionType.n_presto_external)]
        public override PBString getnewinternalobjectname()
        {
            return new PBString("n_intlist_quotelne");
        }

        public c__n_comlist_quoteline()
        {
            this._init();
        }

        public static explicit operator c__n_comlist_quoteline(PBAny v)
        {
            // An any array fills a new instance that is kept only when FromUnboundedAnyArray
            // returns more than zero, and null is returned otherwise. Any other value is cast as
            // it is.
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
                c__n_comlist_quoteline local = new c__n_comlist_quoteline();
                if (local.FromUnboundedAnyArray(arr) > 0)
                {
                    return local;
                }
                return null;
            }
            return (c__n_comlist_quoteline) v.Value;
        }
    }

