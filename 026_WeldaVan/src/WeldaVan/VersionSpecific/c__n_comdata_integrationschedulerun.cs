using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_integrationschedulerun in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_integrationschedulerun", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_integrationschedulerun : c__n_comdataobj_detail {
        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_integrationschedulerun.</summary>
        /// <returns>c__n_intdata_integrationschedulerun(c__n_intdata_integrationschedulerun) object.</returns>
        // IL variable types: (return=c__n_intdata_integrationschedulerun:n_intdata_integrationschedulerun)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual c__n_intdata_integrationschedulerun getinternaldescendentobject() {
            // Public accessor to the internal run object; the cast holds because
            // getbaseinternalobject creates only this type.
            return (c__n_intdata_integrationschedulerun)getbaseinternalobject();
        }

        /// <summary>Function load in prospcom.pbl.n_comdata_integrationschedulerun.</summary>
        /// <param name="runid">Parameter of type long(PBLong)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) runid=long:PBLong
        [PBFunction("load", new string[]{"long"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong runid) {
            // Forwards the run id and returns the internal object's result.
            return getinternaldescendentobject().load(runid);
        }

        /// <summary>Function logmessage in prospcom.pbl.n_comdata_integrationschedulerun.</summary>
        /// <param name="messagetype">Parameter of type string(PBString)</param>
        /// <param name="messagetext">Parameter of type string(PBString)</param>
        /// <returns>long(PBLong) object.</returns>
        // IL variable types: (return=long:PBLong) messagetype=string:PBString messagetext=string:PBString
        [PBFunction("logmessage", new string[]{"string", "string"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong logmessage(PBString messagetype, PBString messagetext) {
            // Type and text pass through unchanged; the internal object decides what is written
            // and what the returned long means.
            return getinternaldescendentobject().logmessage(messagetype, messagetext);
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_integrationschedulerun.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // Keep this in step with the type created in getbaseinternalobject.
            return new PBString(@"n_intdata_integrationschedulerun");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_integrationschedulerun.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_integrationschedulerun:n_intdata_integrationschedulerun]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Lazy creation; the same instance is reused until it becomes invalid.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_integrationschedulerun)CreateInstance(typeof(c__n_intdata_integrationschedulerun), new object[0]);
                // Keeps the base class in step with this field.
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

        /// <summary>Create a new instance of n_comdata_integrationschedulerun</summary>
        public c__n_comdata_integrationschedulerun() {
            // Initialises the object before use.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_integrationschedulerun</summary>
        public static explicit operator c__n_comdata_integrationschedulerun(PBAny v) {
            // An any array is rebuilt into a new instance, or null if the rebuild fails; other
            // values are cast directly and throw on a type mismatch.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_integrationschedulerun o = new c__n_comdata_integrationschedulerun();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_integrationschedulerun)(v.Value);
        }
    }

