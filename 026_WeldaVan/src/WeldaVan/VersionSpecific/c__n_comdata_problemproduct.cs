/*
 * Wraps an internal problem-product object and forwards load to it by id. getbaseinternalobject
 * creates a c__n_intdata_problemproduct when none is held or the held one is invalid. It stores
 * that object in io_baseinternalobject and registers it with the base, so later calls share one
 * instance.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_problemproduct


    [PBGroupAttribute("n_comdata_problemproduct", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_problemproduct : c__n_comdataobj_detail
    {
        #region Added Methods
        /// <summary>
        /// The cast throws InvalidCastException if the base holds any other type.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_problemproduct getinternaldescendentobject()
        {
            return (c__n_intdata_problemproduct)this.getbaseinternalobject();
        }
        /// <summary>
        /// The id passes through unchanged, and the internal object is created on demand before
        /// loading.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBLong id)
        {
            return this.getinternaldescendentobject().load(id);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// This name must agree with the type that getbaseinternalobject instantiates.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_problemproduct");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // IsValid is false for both null and destroyed objects, and either case leads to a
            // fresh instance.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_problemproduct)this.CreateInstance(typeof(c__n_intdata_problemproduct));
                // The base class is told about the new instance so it refers to the same object as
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


        public c__n_comdata_problemproduct()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array yields a new instance filled by FromUnboundedAnyArray, or null
        /// when that call returns 0 or less. Any other value is cast directly, with null passing
        /// through and a mismatched type throwing InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_problemproduct(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_problemproduct();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_problemproduct)v.Value;
            }
        }
    }

