/*
 * Gives callers a pledger object whose real work is done by a separate internal object, which is
 * created on first use and then reused. Each public call goes through getinternaldescendentobject,
 * which in turn calls getbaseinternalobject. That method keeps the instance in
 * io_baseinternalobject and registers it with setbaseinternalobject. newrecord is the one member
 * that never reaches the internal object.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_pledger


    [PBGroupAttribute("n_comdata_pledger", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_pledger : c__n_comdataobj_detail
    {
        /// <summary>
        /// This override returns -1 on every call and adds nothing, whatever state the internal
        /// object is in.
        /// </summary>
        [PBFunctionAttribute("newrecord", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBInt newrecord()
        {
            return (PBInt)(-1);
        }

        #region Added Methods
        /// <summary>
        /// The cast throws InvalidCastException if the object held by the base is not a
        /// c__n_intdata_pledger.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_pledger getinternaldescendentobject()
        {
            return (c__n_intdata_pledger)this.getbaseinternalobject();
        }
        /// <summary>
        /// Both codes are passed through unchanged, and the internal object's result is returned as
        /// it is.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "string", "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBString operatingcompany, PBString purchaseledgercode)
        {
            return this.getinternaldescendentobject().load(operatingcompany, purchaseledgercode);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// The name must match the type that getbaseinternalobject creates.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_pledger");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // IsValid is false both for null and for a destroyed object, so either case gets a
            // fresh instance here.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_pledger)this.CreateInstance(typeof(c__n_intdata_pledger));
                // Registering the new instance keeps the base class pointing at the same object as
                // io_baseinternalobject.
                this.setbaseinternalobject(this.io_baseinternalobject);
            }
            return this.io_baseinternalobject;
        }
        [PBEventAttribute("create")]
        public override void create()
        {
            base.create();
        }
        [PBEventAttribute("destroy")]
        public override void destroy()
        {
            base.destroy();
        }
        #endregion Overridden Methods


        public c__n_comdata_pledger()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array is unpacked into a new instance, and the result is null when
        /// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, so null stays
        /// null and a value of another type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_pledger(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_pledger();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_pledger)v.Value;
            }
        }
    }

