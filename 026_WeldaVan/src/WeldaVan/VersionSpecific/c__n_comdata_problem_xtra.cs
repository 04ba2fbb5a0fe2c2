/*
 * Presents extra problem data by forwarding load to an internal c__n_intdata_problem_xtra object.
 * That object is created lazily in getbaseinternalobject and kept in io_baseinternalobject. It is
 * then registered with setbaseinternalobject and reused while it stays valid.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_problem_xtra


    [PBGroupAttribute("n_comdata_problem_xtra", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_problem_xtra : c__n_comdataobj_detail
    {
        #region Added Methods
        /// <summary>
        /// This throws InvalidCastException if the base holds an object that is not a
        /// c__n_intdata_problem_xtra.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_problem_xtra getinternaldescendentobject()
        {
            return (c__n_intdata_problem_xtra)this.getbaseinternalobject();
        }
        /// <summary>
        /// The id is handed to the internal load unchanged, and its result is returned as it is.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBLong id)
        {
            return this.getinternaldescendentobject().load(id);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// The name must stay matched with the type created in getbaseinternalobject.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_problem_xtra");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // When the field is null or its object has been destroyed, a new internal object is
            // built.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_problem_xtra)this.CreateInstance(typeof(c__n_intdata_problem_xtra));
                // This registration keeps the base class and io_baseinternalobject in step.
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


        public c__n_comdata_problem_xtra()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array is unpacked into a new instance, and the result is null if
        /// FromUnboundedAnyArray returns 0 or less. Other values are cast directly, so null stays
        /// null and another type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_problem_xtra(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_problem_xtra();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_problem_xtra)v.Value;
            }
        }
    }

