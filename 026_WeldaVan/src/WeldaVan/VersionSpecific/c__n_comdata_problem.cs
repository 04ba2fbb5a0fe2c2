/*
 * Exposes problem records by delegating loading, note taking, notepad reading and status changes
 * to an internal problem object. Every member reaches that object through
 * getinternaldescendentobject, which calls getbaseinternalobject. That method creates a
 * c__n_intdata_problem the first time, or whenever the held one is no longer valid, and then
 * stores and registers it. Because one instance is reused, notes and status changes act on
 * whatever record the last load put into it.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_problem


    [PBGroupAttribute("n_comdata_problem", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_problem : c__n_comdataobj_detail
    {
        #region Added Methods
        /// <summary>
        /// The cast fails with InvalidCastException if the base holds an object of any other type.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_problem getinternaldescendentobject()
        {
            return (c__n_intdata_problem)this.getbaseinternalobject();
        }
        /// <summary>
        /// The id goes to the internal load unchanged, and the internal object is created first if
        /// none is held yet.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "long" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBLong id)
        {
            return this.getinternaldescendentobject().load(id);
        }
        /// <summary>
        /// This is the shortest of the three addnote overloads and passes only the note text.
        /// </summary>
        [PBFunctionAttribute("addnote", new string[] { "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBInt addnote(PBString note)
        {
            return this.getinternaldescendentobject().addnote(note);
        }
        /// <summary>
        /// This overload also passes a spoke code, unchanged, to the internal addnote with the same
        /// two parameters.
        /// </summary>
        [PBFunctionAttribute("addnote", new string[] { "string", "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBInt addnote(PBString note, PBString spokecode)
        {
            return this.getinternaldescendentobject().addnote(note, spokecode);
        }
        /// <summary>
        /// This overload adds a recall user, date and time, and all five values are forwarded in
        /// the same order.
        /// </summary>
        [PBFunctionAttribute("addnote", new string[] { "string", "string", "string", "date", "time" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBInt addnote(PBString note, PBString spokecode, PBString recalluser, PBDate recalldate, PBTime recalltime)
        {
            return this.getinternaldescendentobject().addnote(note, spokecode, recalluser, recalldate, recalltime);
        }
        /// <summary>
        /// The text is read from the internal object, so it reflects whatever that object currently
        /// holds.
        /// </summary>
        [PBFunctionAttribute("getnotepad", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBString getnotepad()
        {
            return this.getinternaldescendentobject().getnotepad();
        }
        /// <summary>
        /// With no access modifier this method is private in C#, so only code inside this class,
        /// including its other partial parts, can call it. The internal result is explicitly
        /// converted to PBLong.
        /// </summary>
        [PBFunctionAttribute("setproblemstatus", new string[] { "long", "string", "string" }, (Sybase.PowerBuilder.PBModifier)2, (Sybase.PowerBuilder.PBFunctionType)4)]
        PBLong setproblemstatus(PBLong row, PBString statuscode, PBString statusdetailcode)
        {
            return (PBLong)this.getinternaldescendentobject().setproblemstatus(row, statuscode, statusdetailcode);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// The name must stay matched with the type that getbaseinternalobject creates.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_problem");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // A destroyed or null internal object fails IsValid and is replaced by a new instance.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_problem)this.CreateInstance(typeof(c__n_intdata_problem));
                // Registering the instance with the base keeps the base and io_baseinternalobject
                // referring to the same object.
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


        public c__n_comdata_problem()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array becomes a new instance filled by FromUnboundedAnyArray, or null
        /// when that call returns 0 or less. Other values are cast directly, where null passes
        /// through and a wrong type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_problem(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_problem();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_problem)v.Value;
            }
        }
    }

