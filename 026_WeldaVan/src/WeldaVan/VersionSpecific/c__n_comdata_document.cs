using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_document in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_document", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_document : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_document.</summary>
        /// <param name="id">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) id=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong id) {
            // Forwards the id and returns the internal object's result unchanged.
            return getinternaldocument().load(id);
        }

        /// <summary>Function getinternaldocument in prospcom.pbl.n_comdata_document.</summary>
        /// <returns>c__n_intdata_document(c__n_intdata_document) object.</returns>
        // IL variable types: (return=c__n_intdata_document:n_intdata_document)
        [PBFunction("getinternaldocument", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_document getinternaldocument() {
            // This cast is valid because getbaseinternalobject in this class only ever creates
            // this type.
            return (c__n_intdata_document)getbaseinternalobject();
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_document.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Keep this name in step with the type created in getbaseinternalobject.
            return new PBString(@"n_intdata_document");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_document.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_document:n_intdata_document]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Creates the internal object on first use and again whenever the held one is no
            // longer valid.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_document)CreateInstance(typeof(c__n_intdata_document), new object[0]);
                // Hands the new instance to the base class so both refer to the same object.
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

        /// <summary>Create a new instance of n_comdata_document</summary>
        public c__n_comdata_document() {
            // Initialisation has to happen before members are used.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_document</summary>
        public static explicit operator c__n_comdata_document(PBAny v) {
            // An any array becomes a new instance, or null if the rebuild does not return a
            // positive count; any other value is cast directly.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_document o = new c__n_comdata_document();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_document)(v.Value);
        }
    }

