/*
 * Gives callers product item operations and hands every one of them to an internal
 * c__n_intdata_proditem object. Those operations are loading by operating company and product
 * code, converting quantities between stored and formatted form, and reading, formatting and
 * setting currency values. Each method reaches the internal object through
 * getinternaldescendentobject and getbaseinternalobject. The internal object is created lazily,
 * kept in io_baseinternalobject and registered with the base. Row-based methods therefore act on
 * whatever rows the most recent load put into that shared instance.
 */
using WeldaVan.Framework;
using Sybase.PowerBuilder;

    // n_comdata_proditem


    [PBGroupAttribute("n_comdata_proditem", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\prospcom.pbl", (string)null, "dotnetxmlapi")]
    internal partial class c__n_comdata_proditem : c__n_comdataobj_detail
    {
        #region Added Methods
        /// <summary>
        /// The cast throws InvalidCastException if the base holds something other than a
        /// c__n_intdata_proditem.
        /// </summary>
        [PBFunctionAttribute("getinternaldescendentobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)1, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual c__n_intdata_proditem getinternaldescendentobject()
        {
            return (c__n_intdata_proditem)this.getbaseinternalobject();
        }
        /// <summary>
        /// Turns a stored long quantity for the given row into a string. The format and rounding
        /// styles are passed through untouched, so the internal object alone decides what each
        /// value means.
        /// </summary>
        [PBFunctionAttribute("convertdatabasequantity", new string[] { "long", "long", "integer", "integer" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBString convertdatabasequantity(PBLong row, PBLong databasequantity, PBInt formatstyle, PBInt roundingstyle)
        {
            return this.getinternaldescendentobject().convertdatabasequantity(row, databasequantity, formatstyle, roundingstyle);
        }
        /// <summary>
        /// This works in the opposite direction to convertdatabasequantity, taking a formatted
        /// string and returning a long. The row, format style and rounding style are forwarded
        /// exactly as given.
        /// </summary>
        [PBFunctionAttribute("convertformattedquantity", new string[] { "long", "string", "integer", "integer" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong convertformattedquantity(PBLong row, PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
        {
            return this.getinternaldescendentobject().convertformattedquantity(row, formattedquantity, formatstyle, roundingstyle);
        }
        /// <summary>
        /// Returns the row's default selling price as a string for the given date and currency.
        /// includesymbol, formatstyle and roundingstyle go unchanged to the internal object, which
        /// decides how each one shapes the text.
        /// </summary>
        [PBFunctionAttribute("getdefaultsellingprice", new string[] { "long", "date", "string", "integer", "integer", "boolean" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBString getdefaultsellingprice(PBLong row, PBDate pricedate, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
        {
            return this.getinternaldescendentobject().getdefaultsellingprice(row, pricedate, currencycode, formatstyle, roundingstyle, includesymbol);
        }
        /// <summary>
        /// Reads a currency value from the named column of a row as a string. The currency code,
        /// format and rounding styles, and the symbol flag are all handed through unchanged.
        /// </summary>
        [PBFunctionAttribute("getitemcurrency", new string[] { "long", "string", "string", "integer", "integer", "boolean" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBString getitemcurrency(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBInt roundingstyle, PBBoolean includesymbol)
        {
            return this.getinternaldescendentobject().getitemcurrency(row, column, currencycode, formatstyle, roundingstyle, includesymbol);
        }
        /// <summary>
        /// Returns a mask string for a currency column rather than a value, so it takes no rounding
        /// style. Its other arguments match getitemcurrency and are forwarded in the same order.
        /// </summary>
        [PBFunctionAttribute("getitemcurrencymask", new string[] { "long", "string", "string", "integer", "boolean" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBString getitemcurrencymask(PBLong row, PBString column, PBString currencycode, PBInt formatstyle, PBBoolean includesymbol)
        {
            return this.getinternaldescendentobject().getitemcurrencymask(row, column, currencycode, formatstyle, includesymbol);
        }
        /// <summary>
        /// Loads by operating company and product code, creating the internal object first if none
        /// is held. The other row-based methods here work on the rows this load brings in.
        /// </summary>
        [PBFunctionAttribute("load", new string[] { "string", "string" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBLong load(PBString operatingcompany, PBString productcode)
        {
            return this.getinternaldescendentobject().load(operatingcompany, productcode);
        }
        /// <summary>
        /// Writes a currency value given as a string into a row's column. The currency code, format
        /// style and rounding style are forwarded unchanged, and the internal PBInt result is
        /// returned as it is.
        /// </summary>
        [PBFunctionAttribute("setitemcurrency", new string[] { "long", "string", "string", "string", "integer", "integer" }, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public virtual PBInt setitemcurrency(PBLong row, PBString column, PBString currencyvalue, PBString currencycode, PBInt formatstyle, PBInt roundingstyle)
        {
            return this.getinternaldescendentobject().setitemcurrency(row, column, currencyvalue, currencycode, formatstyle, roundingstyle);
        }
        #endregion Added Methods
        #region Overridden Methods
        /// <summary>
        /// The name must stay matched with the type created in getbaseinternalobject.
        /// </summary>
        [PBFunctionAttribute("getnewinternalobjectname", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override PBString getnewinternalobjectname()
        {
            return (PBString)("n_intdata_proditem");
        }
        [PBFunctionAttribute("getbaseinternalobject", new string[] {}, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
        public override c__n_internalobject getbaseinternalobject()
        {
            // A null or destroyed internal object fails IsValid, so a new instance replaces it and
            // later calls act on that new object.
            if (!(bool)PBSystemFunctions.IsValid(this.io_baseinternalobject))
            {
                this.io_baseinternalobject = (c__n_intdata_proditem)this.CreateInstance(typeof(c__n_intdata_proditem));
                // Registering the instance keeps the base class and io_baseinternalobject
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


        public c__n_comdata_proditem()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array yields a new instance filled by FromUnboundedAnyArray, and the
        /// result is null if that call returns 0 or less. Other values are cast directly, so null
        /// stays null and a mismatched type throws InvalidCastException.
        /// </summary>
        public static explicit operator c__n_comdata_proditem(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var c = new c__n_comdata_proditem();
                if (c.FromUnboundedAnyArray(a) > 0)
                    return c;
                else
                    return null;
            }
            else
            {
                return (c__n_comdata_proditem)v.Value;
            }
        }
    }

