using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_divproditemgrouping in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_divproditemgrouping", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_divproditemgrouping : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_divproditemgrouping.</summary>
        /// <param name="divno">Parameter of type long(PBLong)</param>
        /// <param name="groupcode">Parameter of type string(PBString)</param>
        /// <param name="opcocode">Parameter of type string(PBString)</param>
        /// <param name="prodref">Parameter of type string(PBString)</param>
        // IL variable types: divno=long:PBLong groupcode=string:PBString opcocode=string:PBString prodref=string:PBString
        [PBFunction("load", new string[]{"long", "string", "string", "string"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong divno, PBString groupcode, PBString opcocode, PBString prodref) {
            // Passes all four keys through unchanged; the internal object is created on first use.
            return getinternaldescendentobject().load(divno, groupcode, opcocode, prodref);
        }

        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_divproditemgrouping.</summary>
        /// <returns>c__n_intdata_divproditemgrouping(c__n_intdata_divproditemgrouping) object.</returns>
        // IL variable types: (return=c__n_intdata_divproditemgrouping:n_intdata_divproditemgrouping)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_divproditemgrouping getinternaldescendentobject() {
            // This cast holds only because getbaseinternalobject here always creates this exact
            // type.
            return (c__n_intdata_divproditemgrouping)getbaseinternalobject();
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_divproditemgrouping.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Must name the same type that getbaseinternalobject creates.
            return new PBString(@"n_intdata_divproditemgrouping");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_divproditemgrouping.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_divproditemgrouping:n_intdata_divproditemgrouping]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Lazy creation: one internal instance is reused for as long as it stays valid.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_divproditemgrouping)CreateInstance(typeof(c__n_intdata_divproditemgrouping), new object[0]);
                // Registers the new instance with the base class so both refer to the same object.
                setbaseinternalobject(io_baseinternalobject);
            }
            return io_baseinternalobject;
        }

        [PBEvent("create")]
        public override void create() {
            // The base create event has to run for setup.
            base.create();
        }

        [PBEvent("destroy")]
        public override void destroy() {
            // The base destroy has to run for cleanup.
            base.destroy();
        }

        /// <summary>Create a new instance of n_comdata_divproditemgrouping</summary>
        public c__n_comdata_divproditemgrouping() {
            // Initialises the object before first use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_divproditemgrouping</summary>
        public static explicit operator c__n_comdata_divproditemgrouping(PBAny v) {
            // Any arrays are rebuilt into a new instance, and a failed rebuild yields null; any
            // other value is cast directly and throws if the type does not match.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_divproditemgrouping o = new c__n_comdata_divproditemgrouping();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_divproditemgrouping)(v.Value);
        }
    }

