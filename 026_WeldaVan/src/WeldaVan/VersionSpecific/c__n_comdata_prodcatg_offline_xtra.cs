/*
 * Loads extra product category data by operating company and category code through an internal
 * c__n_intdata_prodcatg_xtra object. getbaseinternalobject builds that object on first need, or
 * again once the held one is invalid. It stores the object in io_baseinternalobject and registers
 * it with setbaseinternalobject, so every later call uses one shared instance.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_prodcatg_offline_xtra


    [PBGroupAttribute("n_comdata_prodcatg_offline_xtra", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_prodcatg_offline_xtra : c__n_comdataobj_detail
    {
        #region Added Methods
        /// <summary>
        /// This throws InvalidCastException if the base holds an object of another type.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_prodcatg_xtra getinternaldescendentobject()
        {
            return (c__n_intdata_prodcatg_xtra)this.getbaseinternalobject();
        }
        /// <summary>
        /// The operating company and category code reach the internal load unchanged, and that
        /// object is created first if absent.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "string", "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBString operatingcompany, PBString categorycode)
        {
            return this.getinternaldescendentobject().load(operatingcompany, categorycode);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// The name must stay matched with the type that getbaseinternalobject creates.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_prodcatg_xtra");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // When the field is null or its object has been destroyed, a fresh instance is made.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_prodcatg_xtra)this.CreateInstance(typeof(c__n_intdata_prodcatg_xtra));
                // The new instance is handed to the base so both refer to the same object.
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


        public c__n_comdata_prodcatg_offline_xtra()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array is unpacked into a new instance, and the result is null if
        /// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, so null
        /// passes through and a wrong type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_prodcatg_offline_xtra(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_prodcatg_offline_xtra();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_prodcatg_offline_xtra)v.Value;
            }
        }
    }

