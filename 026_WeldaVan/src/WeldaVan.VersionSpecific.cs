/*
 * Keeps a case-insensitive name/value message in three parallel 1-based arrays: item names, their
 * values, and a slot for object references. Adding a name blanks any existing entry with that name
 * and appends a new slot, so arrays only grow until of_clearall resets them, and blanked slots
 * stay in place. The typed of_getitem overloads all go through of_getanyitem and return 1 when
 * found and 0 when not. of_copyto, of_copyto_commessage and of_copyfrom_commessage move the
 * entries to another instance of this class or to an OLE object, one entry per method call.
 */
using System;
using Sybase.PowerBuilder;
[Sybase.PowerBuilder.PBGroupAttribute("n_abs_message", Sybase.PowerBuilder.PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
	class c__n_abs_message : Sybase.PowerBuilder.PBNonVisualObject 
	{
		/// <summary>
		/// Item names, stored lower-cased by of_additem; an empty string marks a slot blanked by
		/// of_clearitem.
		/// </summary>
		[PBVariable(Sybase.PowerBuilder.VariableTypeKind.InstanceVariable, "is_item", Sybase.PowerBuilder.PBModifier.Protected, "n_abs_message")]
		[PBArray(typeof(PBString))]
		protected Sybase.PowerBuilder.PBArray is_item = new Sybase.PowerBuilder.PBUnboundedStringArray();
		/// <summary>
		/// Values, kept at the same index as their name in is_item.
		/// </summary>
		[PBVariable(Sybase.PowerBuilder.VariableTypeKind.InstanceVariable, "ia_value", Sybase.PowerBuilder.PBModifier.Protected, "n_abs_message")]
		[PBArray(typeof(PBAny))]
		protected Sybase.PowerBuilder.PBArray ia_value = new Sybase.PowerBuilder.PBUnboundedAnyArray();
		/// <summary>
		/// Object slot per index; of_copyto and of_copyto_commessage treat a valid entry here as an
		/// object item rather than a plain value.
		/// </summary>
		[PBVariable(Sybase.PowerBuilder.VariableTypeKind.InstanceVariable, "inv_object", Sybase.PowerBuilder.PBModifier.Protected, "n_abs_message")]
		[PBArray(typeof(PBPowerObject))]
		protected Sybase.PowerBuilder.PBArray inv_object = new Sybase.PowerBuilder.PBUnboundedArray(typeof(PBPowerObject));
		public c__n_abs_message()
		{
			_init();
		}
		/// <summary>
		/// When the Any holds an unbounded Any array, a fresh instance is built and filled from it,
		/// and null is returned unless FromUnboundedAnyArray reports a positive result; any other
		/// content is cast directly.
		/// </summary>
		public static explicit operator c__n_abs_message (PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray) {
				PBUnboundedAnyArray pba = (PBUnboundedAnyArray) v.Value;
				c__n_abs_message pbo = new c__n_abs_message();
				if (pbo.FromUnboundedAnyArray(pba) > 0)
					return pbo;
				return null;
			}
			return (c__n_abs_message )v.Value;
		}
		[PBFunction("of_additem", new string[]{"string", "any"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_additem(Sybase.PowerBuilder.PBString as_item, Sybase.PowerBuilder.PBAny as_value)
		{
			PBInt li_status = PBInt.DefaultValue;
			// Blanks the earlier slot with this name so later lookups, which stop at the first
			// match, find only the new slot. The old value stays in ia_value.
			of_clearitem(as_item);
			// New slot index is one past the current end; with three slots, including blanked
			// ones, the new item goes to index 4.
			li_status = (PBInt) (PBSystemFunctions.UpperBound(is_item) + (PBInt) 1);
			is_item[((PBArray) is_item).Extend(li_status)] = PBSystemFunctions.Lower(as_item);
			// Sets the object slot at the new index to null so of_copyto copies this entry as a
			// plain value.
			inv_object.SetNull(li_status);
			// Extend grows ia_value to the same length as is_item, keeping the two arrays aligned
			// by index.
			ia_value[((PBArray) ia_value).Extend(li_status)] = as_value;
			return (PBInt) 1;

		}
		[PBFunction("of_additem", new string[]{"string", "ref powerobject"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_additem_2_1063099506<T1>(Sybase.PowerBuilder.PBString as_item, ref T1 ao_object) where T1 : Sybase.PowerBuilder.PBPowerObject
		{
			PBInt li_status = PBInt.DefaultValue;
			of_clearitem(as_item);
			li_status = (PBInt) (PBSystemFunctions.UpperBound(is_item) + (PBInt) 1);
			is_item[((PBArray) is_item).Extend(li_status)] = PBSystemFunctions.Lower(as_item);
			// The object is stored in ia_value wrapped as an Any. inv_object is left as it is at
			// this index.
			ia_value[((PBArray) ia_value).Extend(li_status)] = (PBAny) (PBPowerObject) ao_object;
			return (PBInt) 1;

		}
		[PBFunction("of_getitem", new string[]{"string", "ref powerobject"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem_2_1063099506<T1>(Sybase.PowerBuilder.PBString as_item, ref T1 ao_object) where T1 : Sybase.PowerBuilder.PBPowerObject
		{
			PBInt li_index = PBInt.DefaultValue;
			PBInt li_item_count = PBInt.DefaultValue;
			li_index = (PBInt) (0);
			li_item_count = (PBInt) (1);
			// Linear scan that stops at the first slot whose lower-cased name equals the
			// lower-cased argument. li_index serves as both the found flag and the return value.
			for (;(li_item_count <= PBSystemFunctions.UpperBound(is_item)) && (li_index == (PBInt) (0));) {
				if (PBSystemFunctions.Lower((PBString) is_item[li_item_count]) == PBSystemFunctions.Lower(as_item)) {
					// A null stored value comes back as the default of T1. When no name matches,
					// ao_object is left unchanged and 0 is returned.
					if (PBSystemFunctions.IsNull(new PBAny(ia_value[li_item_count])))
						ao_object = default(T1); else
						ao_object = (T1) (PBPowerObject) new PBAny(ia_value[li_item_count]);
					li_index = (PBInt) (1);
				} else {
					li_item_count++;
				}
			}
			return li_index;
		}
		[PBFunction("of_getitem", new string[]{"string", "ref string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBString as_value)
		{
			PBAny la_return = PBAny.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			// Each typed getter delegates the search to of_getanyitem and then converts the Any it
			// returns.
			li_return = of_getanyitem(as_item, ref la_return);
			// A missing item and a stored null both give a null out-value; only the return value,
			// 1 or 0, tells them apart.
			if (li_return < (PBInt) 1) {
				as_value.SetNull();
			} else if (PBSystemFunctions.IsNull(la_return)) {
				as_value.SetNull();
			} else {
				// The cast assumes the stored Any holds a string; values added through
				// of_copyfrom_commessage are always strings.
				as_value = (PBString) la_return;
			}
			return li_return;

		}
		[PBFunction("of_getitem", new string[]{"string", "ref long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBLong al_value)
		{
			PBAny la_return = PBAny.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			li_return = of_getanyitem(as_item, ref la_return);
			if (li_return < (PBInt) 1) {
				al_value.SetNull();
			} else if (PBSystemFunctions.IsNull(la_return)) {
				al_value.SetNull();
			} else {
				// Example: a value added as a long with of_additem("qty", 5) comes back here as 5,
				// with a return value of 1.
				al_value = (PBLong) la_return;
			}
			return li_return;

		}
		[PBFunction("of_getanyitem", new string[]{"string", "ref any"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getanyitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBAny aa_value)
		{
			PBInt li_index = PBInt.DefaultValue;
			PBInt li_item_count = PBInt.DefaultValue;
			li_index = (PBInt) (0);
			li_item_count = (PBInt) (1);
			// Same first-match, case-insensitive search as the object getter. On a miss, aa_value
			// keeps whatever the caller passed in.
			for (;(li_item_count <= PBSystemFunctions.UpperBound(is_item)) && (li_index == (PBInt) (0));) {
				if (PBSystemFunctions.Lower((PBString) is_item[li_item_count]) == PBSystemFunctions.Lower(as_item)) {
					aa_value = new PBAny(ia_value[li_item_count]);
					li_index = (PBInt) (1);
				} else {
					li_item_count++;
				}
			}
			return li_index;
		}
		[PBFunction("of_getitem", new string[]{"string", "ref integer"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBInt ai_value)
		{
			PBAny la_return = PBAny.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			li_return = of_getanyitem(as_item, ref la_return);
			if (li_return < (PBInt) 1) {
				ai_value.SetNull();
			} else if (PBSystemFunctions.IsNull(la_return)) {
				ai_value.SetNull();
			} else {
				// A stored null is caught in the branch above, so this cast only ever sees a
				// non-null value.
				ai_value = (PBInt) la_return;
			}
			return li_return;

		}
		[PBFunction("of_getitem", new string[]{"string", "ref boolean"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBBoolean ab_value)
		{
			PBAny la_return = PBAny.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			li_return = of_getanyitem(as_item, ref la_return);
			if (li_return < (PBInt) 1) {
				ab_value.SetNull();
			} else if (PBSystemFunctions.IsNull(la_return)) {
				ab_value.SetNull();
			} else {
				// Conversion to boolean follows the same pattern as the other typed getters.
				ab_value = (PBBoolean) la_return;
			}
			return li_return;

		}
		[PBFunction("of_clearitem", new string[]{"string"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_clearitem(Sybase.PowerBuilder.PBString as_item)
		{
			PBInt li_return = PBInt.DefaultValue;
			PBInt li_item_count = PBInt.DefaultValue;
			li_return = (PBInt) (0);
			li_item_count = (PBInt) (1);
			// Only the first matching slot is blanked. Because of_additem blanks before every
			// append, at most one live slot per name exists when items are added only through
			// of_additem.
			for (;(li_item_count <= PBSystemFunctions.UpperBound(is_item)) && (li_return == (PBInt) (0));) {
				if (PBSystemFunctions.Lower((PBString) is_item[li_item_count]) == PBSystemFunctions.Lower(as_item)) {
					// The slot is blanked rather than removed, so indexes in all three arrays stay
					// aligned. The value at this index is kept.
					is_item[li_item_count] = (PBString) ("");
					li_return = (PBInt) (1);
				} else {
					li_item_count++;
				}
			}
			return li_return;
		}
		[PBFunction("of_copyto", new string[]{"ref n_abs_message"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_copyto_1_538116377<T0>(ref T0 anv_message) where T0 : c__n_abs_message
		{
			PBInt li_i = PBInt.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			// An invalid target returns -1 and nothing is copied.
			if (PBSystemFunctions.IsValid(anv_message)) {
				// Every slot is visited, including blanked ones, which are passed on with an empty
				// name.
				for (li_i = (PBInt) 1; li_i <= PBSystemFunctions.UpperBound(is_item); li_i += (PBInt) 1) {
					// A valid object slot is copied through the by-ref helper; any other slot is
					// copied as a plain Any value.
					if (PBSystemFunctions.IsValid((PBPowerObject) inv_object[li_i]))
						of_additem_2_1063099506_2_n_ab422708378(anv_message, (PBString) (is_item[li_i]) , (inv_object), (int)(li_i)); else
						anv_message.of_additem((PBString) (is_item[li_i]) , new PBAny(ia_value[li_i]));
				}
				li_return = (PBInt) 1;
			} else {
				li_return = (PBInt) (-1);
			}
			return li_return;
		}
		[PBFunction("of_getitemcount", new string[]{}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitemcount()
		{
			PBInt li_return = PBInt.DefaultValue;
			PBInt li_item_count = PBInt.DefaultValue;
			li_return = (PBInt) (0);
			for (li_item_count = (PBInt) (1); li_item_count <= PBSystemFunctions.UpperBound(is_item); li_item_count++) {
				// Counts only slots whose name is non-null and not blank after trimming, so
				// blanked slots are excluded. Example: names a, "", b give 2.
				if (!(PBSystemFunctions.IsNull((PBString) is_item[li_item_count])) && !(PBSystemFunctions.Trim((PBString) is_item[li_item_count]) == (PBString) (""))) {
					li_return++;
				}
			}
			return li_return;
		}
		[PBFunction("of_getitemname", new string[]{"integer"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBString of_getitemname(Sybase.PowerBuilder.PBInt ai_position)
		{
			PBInt li_index = PBInt.DefaultValue;
			PBInt li_item_count = PBInt.DefaultValue;
			PBBoolean lb_found = new PBBoolean(false);
			li_index = (PBInt) (0);
			li_item_count = (PBInt) (1);
			// Walks the slots, counting live names until the count reaches ai_position. Example:
			// names a, "", b and position 2: slot 1 makes the count 1, slot 2 is blank, slot 3
			// makes it 2, so b is returned.
			for (;(li_item_count <= PBSystemFunctions.UpperBound(is_item)) && !(lb_found);) {
				if (!(PBSystemFunctions.IsNull((PBString) is_item[li_item_count])) && !(PBSystemFunctions.Trim((PBString) is_item[li_item_count]) == (PBString) (""))) {
					li_index++;
				}
				if (li_index == ai_position) {
					lb_found = new PBBoolean(true);
				} else {
					li_item_count++;
				}
			}
			// If fewer live names exist than ai_position, an empty string is returned.
			if (lb_found)
				return PBSystemFunctions.Trim((PBString) is_item[li_item_count]); else
				return (PBString) ("");
		}
		[PBFunction("of_clearall", new string[]{}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_clearall()
		{
			// Empty arrays of the matching types are assigned over the fields, which resets all
			// three to length zero.
			PBArray sa_blank = new Sybase.PowerBuilder.PBUnboundedStringArray();
			PBArray la_blank = new Sybase.PowerBuilder.PBUnboundedAnyArray();
			PBArray po_blank = new Sybase.PowerBuilder.PBUnboundedArray(typeof(PBPowerObject));
			is_item.AssignFrom(sa_blank);
			ia_value.AssignFrom(la_blank);
			inv_object.AssignFrom(po_blank);
			return (PBInt) 1;
		}
		[PBFunction("of_copyto_commessage", new string[]{"ref oleobject"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_copyto_commessage_1_681806943<T0>(ref T0 anv_message) where T0 : PBOleObject
		{
			PBInt li_i = PBInt.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			PBString ls_null = PBString.DefaultValue;
			PBString ls_data = PBString.DefaultValue;
			c__n_cst_string ln_cst_string = null;
			ln_cst_string = (c__n_cst_string)((IPBSession) PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			ls_null = (PBString) ("");
			if (PBSystemFunctions.IsValid(anv_message)) {
				// The OLE object's existing data is cleared first, so afterwards it holds only
				// what this loop sends.
				anv_message.__invoke_method((PBString) ("cleardata"), (PBUInt) 0, new PBUnboundedAnyArray(new PBAny[0]{}), PBBoolean.True);
				for (li_i = (PBInt) 1; li_i <= PBSystemFunctions.UpperBound(is_item); li_i += (PBInt) 1) {
					// Slots with a valid object are skipped, because only string data is sent to
					// the OLE object.
					if (!(PBSystemFunctions.IsValid((PBPowerObject) inv_object[li_i]))) {
						// A null value is sent as an empty string. Any other value is converted
						// with String() before setdatastring is called.
						if (PBSystemFunctions.IsNull(new PBAny(ia_value[li_i]))) {
							anv_message.__invoke_method((PBString) ("setdatastring"), (PBUInt) 2, new PBUnboundedAnyArray(new PBAny[2]{(PBAny) (PBString) (is_item[li_i]), (PBAny) (ls_null)}), PBBoolean.True);
						} else {
							ls_data = (PBString) (PBSystemFunctions.String(new PBAny(ia_value[li_i])));
							anv_message.__invoke_method((PBString) ("setdatastring"), (PBUInt) 2, new PBUnboundedAnyArray(new PBAny[2]{(PBAny) (PBString) (is_item[li_i]), (PBAny) (ls_data)}), PBBoolean.True);
						}
					}
				}
				li_return = (PBInt) 1;
			} else {
				li_return = (PBInt) (-1);
			}
			return li_return;
		}
		[PBFunction("of_copyfrom_commessage", new string[]{"ref oleobject"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_copyfrom_commessage_1_681806943<T0>(ref T0 anv_message) where T0 : PBOleObject
		{
			PBInt li_i = PBInt.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			PBString ls_name = PBString.DefaultValue;
			PBString ls_value = PBString.DefaultValue;
			PBInt li_count = PBInt.DefaultValue;
			c__n_cst_string ln_cst_string = null;
			ln_cst_string = (c__n_cst_string)((IPBSession) PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			// Existing items are cleared before the validity check, so an invalid OLE object
			// leaves this message empty and returns -1.
			of_clearall();
			if (PBSystemFunctions.IsValid(anv_message)) {
				// The OLE object is read by position: getdatacount gives the number of entries,
				// getdataname gives the name at each position, and the value is then fetched by
				// that name.
				li_count = (PBInt) anv_message.__invoke_method((PBString) ("getdatacount"), (PBUInt) 0, new PBUnboundedAnyArray(new PBAny[0]{}), PBBoolean.True);
				for (li_i = (PBInt) 1; li_i <= li_count; li_i += (PBInt) 1) {
					ls_name = (PBString) anv_message.__invoke_method((PBString) ("getdataname"), (PBUInt) 1, new PBUnboundedAnyArray(new PBAny[1]{(PBAny) li_i}), PBBoolean.True);
					ls_value = (PBString) anv_message.__invoke_method((PBString) ("getdatavaluestring"), (PBUInt) 1, new PBUnboundedAnyArray(new PBAny[1]{(PBAny) ls_name}), PBBoolean.True);
					// Values are always stored as strings here, so a later numeric getter casts a
					// string Any.
					of_additem(ls_name, (PBAny) ls_value);
				}
				li_return = (PBInt) 1;
			} else {
				li_return = (PBInt) (-1);
			}
			return li_return;
		}
		[PBFunction("of_getitem", new string[]{"string", "ref blob"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.Event)]
		public virtual Sybase.PowerBuilder.PBInt of_getitem(Sybase.PowerBuilder.PBString as_item, ref Sybase.PowerBuilder.PBBlob ab_value)
		{
			PBAny la_return = PBAny.DefaultValue;
			PBInt li_return = PBInt.DefaultValue;
			li_return = of_getanyitem(as_item, ref la_return);
			if (li_return < (PBInt) 1) {
				ab_value.SetNull();
			} else if (PBSystemFunctions.IsNull(la_return)) {
				ab_value.SetNull();
			} else {
				// The blob is copied into the caller's variable with AssignFrom, not by replacing
				// the reference.
				ab_value.AssignFrom((PBBlob) la_return);
			}
			return li_return;
		}
		
		/// <summary>
		/// Passes one element of an object array by reference to this__object's object of_additem,
		/// then writes the possibly updated reference back into the same element.
		/// </summary>
		public Sybase.PowerBuilder.PBInt of_additem_2_1063099506_2_n_ab422708378(c__n_abs_message this__object, Sybase.PowerBuilder.PBString as_item, Sybase.PowerBuilder.PBArray ao_object, int ao_object_dim_0)
		{
			// Reads the element at ao_object_dim_0 into a temporary, which is then passed by ref.
			Sybase.PowerBuilder.PBPowerObject 	tmp_ro1 	= (PBPowerObject) ((PBUnboundedArray) ao_object)[ao_object_dim_0, true];
			Sybase.PowerBuilder.PBInt 	tmp_rl1 	= (PBInt) this__object.of_additem_2_1063099506<PBPowerObject> (as_item, ref tmp_ro1);
			// Writes the temporary back so any change made through the ref parameter reaches the
			// array.
			ao_object[ao_object_dim_0] = tmp_ro1;
			return tmp_rl1;

		}

		[Sybase.PowerBuilder.PBEventAttribute("create")]
		public override void create() 
		{
			base.create();
			// The constructor event fires only after the base create has run.
			this.TriggerEvent(new PBString("constructor"));
		}
		
		[Sybase.PowerBuilder.PBEventAttribute("destroy")]
		public override void destroy()
		{
			// The destructor event fires before the base destroy runs.
			this.TriggerEvent(new PBString("destructor"));
			base.destroy();
		}

	}
