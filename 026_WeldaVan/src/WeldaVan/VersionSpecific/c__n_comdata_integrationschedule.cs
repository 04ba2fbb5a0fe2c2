using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_integrationschedule in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_integrationschedule", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_integrationschedule : c__n_comdataobj_detail {
        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_integrationschedule.</summary>
        /// <returns>c__n_intdata_integrationschedule(c__n_intdata_integrationschedule) object.</returns>
        // IL variable types: (return=c__n_intdata_integrationschedule:n_intdata_integrationschedule)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual c__n_intdata_integrationschedule getinternaldescendentobject() {
            // Public here, unlike in several sibling wrappers, so callers can reach the internal
            // schedule object directly; the cast holds because getbaseinternalobject creates only
            // this type.
            return (c__n_intdata_integrationschedule)getbaseinternalobject();
        }

        /// <summary>Function getsetting in prospcom.pbl.n_comdata_integrationschedule.</summary>
        /// <param name="sectionname">Parameter of type string(PBString)</param>
        /// <param name="settingname">Parameter of type string(PBString)</param>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString) sectionname=string:PBString settingname=string:PBString
        [PBFunction("getsetting", new string[]{"string", "string"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBString getsetting(PBString sectionname, PBString settingname) {
            // Section and setting names pass through unchanged, and the returned string comes from
            // the internal object.
            return getinternaldescendentobject().getsetting(sectionname, settingname);
        }

        /// <summary>Function load in prospcom.pbl.n_comdata_integrationschedule.</summary>
        /// <param name="scheduleid">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) scheduleid=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong scheduleid) {
            // Forwards the schedule id; the internal object is created on first use if needed.
            return getinternaldescendentobject().load(scheduleid);
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_integrationschedule.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Must name the same type that getbaseinternalobject creates.
            return new PBString(@"n_intdata_integrationschedule");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_integrationschedule.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_integrationschedule:n_intdata_integrationschedule]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Creates the internal object once and reuses it while valid; an invalid one is
            // replaced by a fresh instance.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_integrationschedule)CreateInstance(typeof(c__n_intdata_integrationschedule), new object[0]);
                // Registers the new instance with the base class so both share one object.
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

        /// <summary>Create a new instance of n_comdata_integrationschedule</summary>
        public c__n_comdata_integrationschedule() {
            // Initialisation has to precede any use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_integrationschedule</summary>
        public static explicit operator c__n_comdata_integrationschedule(PBAny v) {
            // An any array is rebuilt into a new instance, or null when the rebuild does not
            // return a positive count; anything else is cast directly.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_integrationschedule o = new c__n_comdata_integrationschedule();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_integrationschedule)(v.Value);
        }
    }

