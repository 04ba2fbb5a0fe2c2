using Sybase.PowerBuilder;
    /// <summary>Group n_comdata_divproditemgroup in prospcom.pbl.</summary>
    // IL variable types: long:PBLong
    [PBGroup("n_comdata_divproditemgroup", PBGroupType.NonVisualObjectType, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal class c__n_comdata_divproditemgroup : c__n_comdataobj_detail {
        /// <summary>Function load in prospcom.pbl.n_comdata_divproditemgroup.</summary>
        /// <param name="divno">Parameter of type long(PBLong)</param>
        /// <param name="groupcode">Parameter of type string(PBString)</param>
        // IL variable types: divno=long:PBLong groupcode=string:PBString
        [PBFunction("load", new string[]{"long", "string"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBLong load(PBLong divno, PBString groupcode) {
            // Forwards to the internal object, which is created on first use, so calling load
            // before anything else is valid.
            return getinternaldescendentobject().load(divno, groupcode);
        }

        /// <summary>Function deleterowmovechildren in prospcom.pbl.n_comdata_divproditemgroup.</summary>
        /// <param name="row">Parameter of type long(PBLong)</param>
        /// <param name="moveto">Parameter of type string(PBString)</param>
        /// <returns>int(PBInt) object.</returns>
        // IL variable types: (return=int:PBInt) row=long:PBLong moveto=string:PBString
        [PBFunction("deleterowmovechildren", new string[]{"long", "string"}, PBModifier.Public, PBFunctionType.Standard)]
        public virtual PBInt deleterowmovechildren(PBLong row, PBString moveto) {
            // Forwards to the internal object; the result is whatever that object returns for the
            // row and target.
            return getinternaldescendentobject().deleterowmovechildren(row, moveto);
        }

        /// <summary>Function getinternaldescendentobject in prospcom.pbl.n_comdata_divproditemgroup.</summary>
        /// <returns>c__n_intdata_divproditemgroup(c__n_intdata_divproditemgroup) object.</returns>
        // IL variable types: (return=c__n_intdata_divproditemgroup:n_intdata_divproditemgroup)
        [PBFunction("getinternaldescendentobject", new string[]{}, PBModifier.Private, PBFunctionType.Standard)]
        public virtual c__n_intdata_divproditemgroup getinternaldescendentobject() {
            // This cast holds only because the getbaseinternalobject override in this class always
            // creates this exact type.
            return (c__n_intdata_divproditemgroup)getbaseinternalobject();
        }

        /// <summary>Function getnewinternalobjectname in prospcom.pbl.n_comdata_divproditemgroup.</summary>
        /// <returns>string(PBString) object.</returns>
        // IL variable types: (return=string:PBString)
        [PBFunction("getnewinternalobjectname", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override PBString getnewinternalobjectname() {
            // The name must match the type that getbaseinternalobject creates, or code that builds
            // the object by name would make a different type than this wrapper casts to.
            return new PBString(@"n_intdata_divproditemgroup");
        }

        /// <summary>Function getbaseinternalobject in prospcom.pbl.n_comdata_divproditemgroup.</summary>
        /// <returns>c__n_internalobject(c__n_internalobject) object.</returns>
        // IL variable types: (return=c__n_internalobject:n_internalobject) NewInst:[c__n_intdata_divproditemgroup:n_intdata_divproditemgroup]
        [PBFunction("getbaseinternalobject", new string[]{}, PBModifier.Public, PBFunctionType.Standard)]
        public override c__n_internalobject getbaseinternalobject() {
            // Creates the internal object lazily, so every call in this class shares one instance
            // until it is destroyed or invalid, and then a fresh one is made.
            if ((bool)!PBSystemFunctions.IsValid(io_baseinternalobject)) {
                io_baseinternalobject = (c__n_intdata_divproditemgroup)CreateInstance(typeof(c__n_intdata_divproditemgroup), new object[0]);
                // The new instance is also registered with the base class, so base code sees the
                // same object as this field.
                setbaseinternalobject(io_baseinternalobject);
            }
            return io_baseinternalobject;
        }

        [PBEvent("create")]
        public override void create() {
            // Keep the base call, because the base create event has to run for this object to be
            // set up.
            base.create();
        }

        [PBEvent("destroy")]
        public override void destroy() {
            // Keep the base call so the base class can release what it set up.
            base.destroy();
        }

        /// <summary>Create a new instance of n_comdata_divproditemgroup</summary>
        public c__n_comdata_divproditemgroup() {
            // _init has to run in the constructor, before any member is used.
            _init();
        }

        /// <summary>Create a cast of any type to type n_comdata_divproditemgroup</summary>
        public static explicit operator c__n_comdata_divproditemgroup(PBAny v) {
            // An unbounded any array is rebuilt into a new instance, and the result is null when
            // FromUnboundedAnyArray does not return a positive count.
            if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
                Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
                c__n_comdata_divproditemgroup o = new c__n_comdata_divproditemgroup();
                if (o.FromUnboundedAnyArray(a) > 0)
                    return o;
                else
                    return null;
            } else
                return (c__n_comdata_divproditemgroup)(v.Value);
        }
    }

