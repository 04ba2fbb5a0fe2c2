using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_job in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_job", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_job : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_job.</summary>
        /// <param name="id">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) id=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong id) {
            // Forwards the id and returns the internal object's result; the object is created on
            // first use.
            return getinternaldescendentobject().load(id);
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_job.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Must name the same type that getbaseinternalobject creates.
            return new PBString(@"n_intdata_job");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_job.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_job:n_intdata_job]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Creates the internal object once and reuses it while valid; an invalid one is
            // replaced.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_job)CreateInstance(typeof(c__n_intdata_job), new object[0]);
                // Hands the new instance to the base class so both refer to it.
                setbaseinternalobject(io_baseinternalobject);
            }
            return io_baseinternalobject;
        }

        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_job.</summary>
        /// <returns>c__n_intdata_job(c__n_intdata_job) object.</returns>
        // IL variable types: (return=c__n_intdata_job:n_intdata_job)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_job getinternaldescendentobject() {
            // This cast relies on getbaseinternalobject creating only this type.
            return (c__n_intdata_job)getbaseinternalobject();
        }

        [PBEvent("create")]
        public override void create() {
            // Base create must still run.
            base.create();
        }

        [PBEvent("destroy")]
        public override void destroy() {
            // Base destroy must still run.
            base.destroy();
        }

        /// <summary>Create a new instance of n_comdata_job</summary>
        public c__n_comdata_job() {
            // Initialisation has to precede use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_job</summary>
        public static explicit operator c__n_comdata_job(PBAny v) {
            // An any array is rebuilt into a new instance, or null if the rebuild does not return
            // a positive count; other values are cast directly and throw on a type mismatch.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_job o = new c__n_comdata_job();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_job)(v.Value);
        }
    }

