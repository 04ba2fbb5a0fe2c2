/*
 * Configures thirteen list objects, each a subclass of c__n_internaldataobj_list. They differ only
 * in the table name and list data object they install, plus one column alias in the campaign list.
 * Each constructor event first runs the ancestor's constructor, then sets is_maintablename and
 * points ids_data.DataObject at the "d_list_" data object for that table. Five of the lists also
 * store that name in is_dwlist. The create and destroy events only forward to the ancestor. Each
 * class also converts from PBAny, either rebuilding an instance from an unbounded any array or
 * casting the wrapped value directly.
 */
using System.Windows.Forms;
using Sybase.PowerBuilder;

    #pragma warning disable 626, 1634, 1522

/* 
** PB object classes
*/

	[PBGroup("n_intlist_campaign", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_campaign : c__n_internaldataobj_list
	{
		#region Functions

        /// <summary>
        /// Returns PBString.NullValue for any searchtext, including an empty one. The PBFunction
        /// attribute registers it under its PowerBuilder name with one string argument and the
        /// Virtual modifier.
        /// </summary>
        [PBNoImplement]
		[PBFunction("buildquicksearchdefaultsql", new string[] {"string"}, PBModifier.Virtual, PBFunctionType.TypeFunction)]
		public virtual PBString buildquicksearchdefaultsql(PBString searchtext) { return PBString.NullValue; }

		#endregion

		#region ancestor override

		/// <summary>
		/// Overrides the ancestor's getitem only to translate one column name before the lookup.
		/// Callers can then ask for "totalbudget" and read the value held under
		/// "campaign_totalbudget".
		/// </summary>
		[PBFunction("getitem", new string[] { "long", "string" }, default(PBModifier), PBFunctionType.TypeFunction)]
		public override PBString getitem(PBLong row, PBString column)
		{
			// Only the exact value "totalbudget" is rewritten. For example, getitem(3,
			// "totalbudget") becomes base.getitem(3, "campaign_totalbudget"), while getitem(3,
			// "name") passes through untouched. The row argument is never altered.
			if (column == new PBString("totalbudget")) column = new PBString("campaign_totalbudget");
			
			// Whatever the ancestor returns for the row and the possibly renamed column is handed
			// back unchanged.
			return base.getitem(row, column);
		}

		#endregion

		#region Events

		/// <summary>
		/// Both lifecycle events forward straight to the ancestor with no work of their own, so any
		/// setup or teardown for this list lives in c__n_internaldataobj_list.
		/// </summary>
		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		/// <summary>
		/// Constructor event that configures the list and always returns 0.
		/// </summary>
		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			// The ancestor's constructor runs first, so anything it assigns to is_dwlist, ids_data
			// or is_maintablename is replaced by the values below rather than the other way round.
			base.constructor();
			is_dwlist = new PBString("d_list_campaign");
			// ids_data.DataObject receives the name just stored in is_dwlist, so the two hold the
			// same value after construction.
			ids_data.DataObject = is_dwlist;
			is_maintablename = new PBString("campaign");
			return new PBLong(0);
		}

		#endregion

        /// <summary>
        /// The C# constructor only calls _init. The PowerBuilder constructor event above is a
        /// separate method and is not invoked from here.
        /// </summary>
        public c__n_intlist_campaign()
        {
            this._init();
        }

        /// <summary>
        /// Converts a PBAny to this type. A wrapped PBUnboundedAnyArray is turned into a fresh
        /// instance, and any other wrapped value is cast directly.
        /// </summary>
        public static explicit operator c__n_intlist_campaign(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_campaign();
                // FromUnboundedAnyArray must return a positive result for the new object to be
                // handed out. Zero or a negative result yields null instead of a partly filled
                // instance.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            // This is a plain C# reference cast: a null Value gives null, and a value of an
            // unrelated type throws InvalidCastException.
            return (c__n_intlist_campaign)v.Value;
        }
	}

	/// <summary>
	/// List object for the campaignactivity table. It has the same shape as the campaign list but
	/// no getitem column alias.
	/// </summary>
	[PBGroup("n_intlist_campaignactivity", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_campaignactivity : c__n_internaldataobj_list
	{
		#region Functions

		/// <summary>
		/// Same signature as the campaign list's stub, and likewise yields the null string for
		/// every searchtext.
		/// </summary>
		[PBNoImplement]
		[PBFunction("buildquicksearchdefaultsql", new string[] {"string"}, PBModifier.Virtual, PBFunctionType.TypeFunction)]
		public virtual PBString buildquicksearchdefaultsql(PBString searchtext) { return PBString.NullValue; }

		#endregion

		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			// Ancestor setup comes first, so the field values assigned below are the ones that
			// remain afterwards.
			base.constructor();
			// is_dwlist must hold "d_list_campaignactivity" before the next line reads it into
			// ids_data.DataObject.
			is_dwlist = new PBString("d_list_campaignactivity");
			ids_data.DataObject = is_dwlist;
			is_maintablename = new PBString("campaignactivity");
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_campaignactivity()
        {
            this._init();
        }

        /// <summary>
        /// Unbounded any arrays become a new populated instance, and anything else is cast as-is.
        /// </summary>
        public static explicit operator c__n_intlist_campaignactivity(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_campaignactivity();
                // A non-positive result from FromUnboundedAnyArray discards the new object and
                // returns null.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_campaignactivity)v.Value;
        }
	}

	/// <summary>
	/// List object for campaignactivitycontact. Unlike the two campaign lists above, it builds the
	/// data object name from the table name and does not assign is_dwlist.
	/// </summary>
	[PBGroup("n_intlist_campaignactivitycontact", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_campaignactivitycontact : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// The table name is assigned before the next line concatenates it, so "d_list_" +
			// "campaignactivitycontact" gives "d_list_campaignactivitycontact". Reversing the two
			// lines would build the name from whatever is_maintablename held before.
			is_maintablename = new PBString("campaignactivitycontact");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_campaignactivitycontact()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_campaignactivitycontact(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_campaignactivitycontact();
                // Only a positive result from FromUnboundedAnyArray returns the rebuilt object;
                // otherwise the caller gets null.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            // A null wrapped value casts to null, while a wrapped object of another class throws.
            return (c__n_intlist_campaignactivitycontact)v.Value;
        }
	}

	/// <summary>
	/// List object for the company table, configured through is_dwlist in the same way as the
	/// campaign list.
	/// </summary>
	[PBGroup("n_intlist_company", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_company : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			// Runs before the company-specific assignments so they take precedence over anything
			// the ancestor sets.
			base.constructor();
			is_dwlist = new PBString("d_list_company");
			// The data object name comes from is_dwlist, so both hold "d_list_company".
			ids_data.DataObject = is_dwlist;
			is_maintablename = new PBString("company");
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_company()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_company(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_company();
                // The new instance is returned only when FromUnboundedAnyArray reports a positive
                // result.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_company)v.Value;
        }
	}

	/// <summary>
	/// List object for the contact table. Its name is set through is_dwlist, and it has no quick
	/// search function of its own.
	/// </summary>
	[PBGroup("n_intlist_contact", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_contact : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Stored in is_dwlist first so that ids_data.DataObject on the next line receives
			// "d_list_contact".
			is_dwlist = new PBString("d_list_contact");
			ids_data.DataObject = is_dwlist;
			is_maintablename = new PBString("contact");
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_contact()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_contact(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_contact();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_contact)v.Value;
        }
	}

	/// <summary>
	/// List object for contactauthorisation. The data object name is derived from the table name,
	/// and is_dwlist is left unassigned here.
	/// </summary>
	[PBGroup("n_intlist_contactauthorisation", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_contactauthorisation : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Needed before the concatenation below, which yields "d_list_contactauthorisation".
			is_maintablename = new PBString("contactauthorisation");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_contactauthorisation()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_contactauthorisation(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_contactauthorisation();
                // A non-positive result from FromUnboundedAnyArray returns null rather than the
                // new instance.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_contactauthorisation)v.Value;
        }
	}

	/// <summary>
	/// List object for the contactspendlimit table, following the derived-name pattern.
	/// </summary>
	[PBGroup("n_intlist_contactspendlimit", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_contactspendlimit : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Table name first, data object second: "d_list_" + "contactspendlimit" produces
			// "d_list_contactspendlimit".
			is_maintablename = new PBString("contactspendlimit");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_contactspendlimit()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_contactspendlimit(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_contactspendlimit();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_contactspendlimit)v.Value;
        }
	}

	/// <summary>
	/// List object for the contract table. It combines the derived data object name with the quick
	/// search stub.
	/// </summary>
	[PBGroup("n_intlist_contract", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_contract : c__n_internaldataobj_list
	{
		#region Functions

		/// <summary>
		/// For any searchtext this returns PBString.NullValue, exactly like the stubs in the
		/// campaign lists.
		/// </summary>
		[PBNoImplement]
		[PBFunction("buildquicksearchdefaultsql", new string[] {"string"}, PBModifier.Virtual, PBFunctionType.TypeFunction)]
		public virtual PBString buildquicksearchdefaultsql(PBString searchtext) { return PBString.NullValue; }

		#endregion

		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// The concatenation on the next line depends on this value, giving "d_list_contract".
			is_maintablename = new PBString("contract");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_contract()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_contract(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_contract();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_contract)v.Value;
        }
	}

	/// <summary>
	/// List object for contractschedule, shaped like the contract list.
	/// </summary>
	[PBGroup("n_intlist_contractschedule", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_contractschedule : c__n_internaldataobj_list
	{
		#region Functions

		/// <summary>
		/// Yields the null string regardless of searchtext.
		/// </summary>
		[PBNoImplement]
		[PBFunction("buildquicksearchdefaultsql", new string[] {"string"}, PBModifier.Virtual, PBFunctionType.TypeFunction)]
		public virtual PBString buildquicksearchdefaultsql(PBString searchtext) { return PBString.NullValue; }

		#endregion

		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Assigned before the data object name is derived from it, which gives
			// "d_list_contractschedule".
			is_maintablename = new PBString("contractschedule");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_contractschedule()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_contractschedule(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_contractschedule();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_contractschedule)v.Value;
        }
	}

	/// <summary>
	/// List object for the deliverylocations table. The name is derived from the table, and there
	/// is no quick search stub.
	/// </summary>
	[PBGroup("n_intlist_deliverylocations", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_deliverylocations : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Precedes the concatenation, so the data object becomes "d_list_deliverylocations".
			is_maintablename = new PBString("deliverylocations");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_deliverylocations()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_deliverylocations(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_deliverylocations();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_deliverylocations)v.Value;
        }
	}

	/// <summary>
	/// List object for the divcostcentre table, following the derived-name pattern.
	/// </summary>
	[PBGroup("n_intlist_divcostcentre", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_divcostcentre : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Must come before the next line, which forms "d_list_divcostcentre" from it.
			is_maintablename = new PBString("divcostcentre");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_divcostcentre()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_divcostcentre(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_divcostcentre();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_divcostcentre)v.Value;
        }
	}

	/// <summary>
	/// List object for the division table, configured through is_dwlist like the company and
	/// contact lists.
	/// </summary>
	[PBGroup("n_intlist_division", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_division : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// is_dwlist gets "d_list_division" first, and ids_data.DataObject copies it on the
			// next line.
			is_dwlist = new PBString("d_list_division");
			ids_data.DataObject = is_dwlist;
			is_maintablename = new PBString("division");
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_division()
        {
            this._init();
        }

        public static explicit operator c__n_intlist_division(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_division();
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_division)v.Value;
        }
	}

	/// <summary>
	/// List object for divisionbudget, the last of the derived-name lists.
	/// </summary>
	[PBGroup("n_intlist_divisionbudget", PBGroupType.PBObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intlist_divisionbudget : c__n_internaldataobj_list
	{
		#region Events

		[PBEvent("create")]
		public override void create()
        {
            base.create();
 		}
		[PBEvent("destroy")]
		public override void destroy()
        {
            base.destroy();
		}

		[PBEventToken(PBEventTokens.Constructor)]
		[PBEvent("constructor")]
		public override PBLong constructor()
        {
			PBLong returnValue = PBLong.DefaultValue;

			base.constructor();
			// Set ahead of the concatenation, which yields "d_list_divisionbudget".
			is_maintablename = new PBString("divisionbudget");
			ids_data.DataObject = new PBString("d_list_") + is_maintablename;
			return new PBLong(0);
		}

		#endregion

        public c__n_intlist_divisionbudget()
        {
            this._init();
        }

        /// <summary>
        /// Same conversion as the other lists: it rebuilds the object from an unbounded any array
        /// and otherwise casts directly.
        /// </summary>
        public static explicit operator c__n_intlist_divisionbudget(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                var a = (PBUnboundedAnyArray)v.Value;
                var t = new c__n_intlist_divisionbudget();
                // The rebuilt instance is returned only when FromUnboundedAnyArray gives a
                // positive result; otherwise the result is null.
                if (t.FromUnboundedAnyArray(a) > 0) return t;
                return null;
            }
            return (c__n_intlist_divisionbudget)v.Value;
        }
	}

