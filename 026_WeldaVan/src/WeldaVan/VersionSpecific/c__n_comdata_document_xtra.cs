using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_document_xtra in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_document_xtra", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_document_xtra : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_document_xtra.</summary>
        /// <param name="id">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) id=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong id) {
            // Forwards the id and returns the internal object's result unchanged; the object is
            // created on first use.
            return getinternalobj().load(id);
        }

        /// <summary>Function getinternalobj in prospcom.pbl.n_comdata_document_xtra.</summary>
        /// <returns>c__n_intdata_document_xtra(c__n_intdata_document_xtra) object.</returns>
        // IL variable types: (return=c__n_intdata_document_xtra:n_intdata_document_xtra)
        [PBFunction("getinternalobj", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_document_xtra getinternalobj() {
            // This cast relies on getbaseinternalobject here creating only this type.
            return (c__n_intdata_document_xtra)getbaseinternalobject();
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_document_xtra.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Must match the type that getbaseinternalobject creates.
            return new PBString(@"n_intdata_document_xtra");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_document_xtra.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_document_xtra:n_intdata_document_xtra]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Lazy creation; the same instance is reused while it stays valid.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_document_xtra)CreateInstance(typeof(c__n_intdata_document_xtra), new object[0]);
                // Keeps the base class pointing at the same instance as this field.
                setbaseinternalobject(io_baseinternalobject);
            }
            return io_baseinternalobject;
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

        /// <summary>Create a new instance of n_comdata_document_xtra</summary>
        public c__n_comdata_document_xtra() {
            // Initialises the object before use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_document_xtra</summary>
        public static explicit operator c__n_comdata_document_xtra(PBAny v) {
            // An any array is rebuilt into a new instance, or null if the rebuild fails; other
            // values are cast directly and throw on a type mismatch.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_document_xtra o = new c__n_comdata_document_xtra();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_document_xtra)(v.Value);
        }
    }

