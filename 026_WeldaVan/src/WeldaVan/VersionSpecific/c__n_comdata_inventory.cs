using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_inventory in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_inventory", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_inventory : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_inventory.</summary>
        /// <param name="id">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) id=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong id) {
            // Forwards the id; the internal object is created on first use.
            return getinternaldescendentobject().load(id);
        }

        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_inventory.</summary>
        /// <returns>c__n_intdata_inventory(c__n_intdata_inventory) object.</returns>
        // IL variable types: (return=c__n_intdata_inventory:n_intdata_inventory)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_inventory getinternaldescendentobject() {
            // This cast relies on getbaseinternalobject here creating only this type.
            return (c__n_intdata_inventory)getbaseinternalobject();
        }

        /// <summary>Function addtocontractschedule in prospcom.pbl.n_comdata_inventory.</summary>
        /// <param name="scheduleid">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) scheduleid=long:PBLong
        [PBFunction("addtocontractschedule", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong addtocontractschedule(PBLong scheduleid) {
            // Forwards the schedule id and returns the internal object's result unchanged.
            return getinternaldescendentobject().addtocontractschedule(scheduleid);
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_inventory.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Must match the type that getbaseinternalobject creates.
            return new PBString(@"n_intdata_inventory");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_inventory.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_inventory:n_intdata_inventory]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Creates the internal object once and reuses it while valid.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_inventory)CreateInstance(typeof(c__n_intdata_inventory), new object[0]);
                // Registers the new instance with the base class.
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

        /// <summary>Create a new instance of n_comdata_inventory</summary>
        public c__n_comdata_inventory() {
            // Initialisation has to precede use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_inventory</summary>
        public static explicit operator c__n_comdata_inventory(PBAny v) {
            // An any array is rebuilt into a new instance, or null if the rebuild does not return
            // a positive count; anything else is cast directly.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_inventory o = new c__n_comdata_inventory();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_inventory)(v.Value);
        }
    }

