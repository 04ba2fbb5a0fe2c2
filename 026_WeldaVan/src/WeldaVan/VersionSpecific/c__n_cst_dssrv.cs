/*
 * Reads one cell of the DataWindow object held in ids_requestor as text, either formatted for
 * display, unformatted, or as a null test. Each public method asks Describe for the column's
 * ColType, keeps its first five characters in lower case, and calls the matching typed GetItem.
 * Columns with no recognised type are checked for being computed fields, whose expression is run
 * for the row through Describe("Evaluate(...)"). The two-argument overloads read current values
 * from the primary buffer. The formatting path also reads the column's edit mask, display format
 * and lookup edit styles.
 */
using System;
using Sybase.PowerBuilder;

	[PBGroup("n_cst_dssrv", PBGroupType.Nonvisual, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jdx 2. full build\combase.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_cst_dssrv : c__pfc_n_cst_dssrv
	{
		#region Functions
		/// <summary>
		/// Returns the cell as display text, using the edit mask if it has one, otherwise the
		/// display format. For primary-buffer reads of lookup-style columns it returns the lookup's
		/// display value instead. It returns an empty string for a column that is neither a known
		/// type nor computed.
		/// </summary>
		[PBFunction("of_getitem", new string[] { "long", "string", "dwbuffer", "boolean" }, PBModifier.Public, PBFunctionType.kUserFunction)]
		public override PBString of_getitem(PBLong al_row, PBString as_column, PBDWBufferValue adw_buffer, PBBoolean ab_orig_value)
		{
			PBString ls_format = PBString.DefaultValue;
			PBString ls_mask = PBString.DefaultValue;
			PBString ls_modstring = PBString.DefaultValue;
			PBString ls_data = PBString.DefaultValue;
			PBString ls_eval = PBString.DefaultValue;
			PBString ls_expfunction = PBString.DefaultValue;
			PBBoolean lb_hasEditmask = new PBBoolean(false);
			// String service instance; only its of_globalreplace is used below.
			c__n_cst_string ln_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			PBDate ld_date = PBDate.DefaultValue;
			PBDateTime ldt_datetime = PBDateTime.DefaultValue;
			PBDecimal lc_decimal = new PBDecimal(new decimal(0));
			PBLong ll_long = PBLong.DefaultValue;
			PBTime lt_time = PBTime.DefaultValue;
			PBBoolean lb_codeTable = PBBoolean.DefaultValue;
			PBBoolean lb_radio = PBBoolean.DefaultValue;
			PBBoolean lb_dddw = PBBoolean.DefaultValue;
			// Describe returns "!" or "?" when a property cannot be read, so both results are
			// tested for those values below.
			ls_format = this.ids_requestor.Describe(as_column + new PBString(".format"));
			ls_mask = this.ids_requestor.Describe(as_column + new PBString(".editmask.mask"));
			// The edit mask wins whenever Describe returns one; only then is lb_hasEditmask set,
			// which later turns the mask into a string picture for char columns.
			if (ls_mask == new PBString("!") || ls_mask == new PBString("?"))
			{
				ls_modstring = ls_format;
			}
			else
			{
				ls_modstring = ls_mask;
				lb_hasEditmask = new PBBoolean(true);
			}
			// When both the mask and the format lookups failed, no picture is applied and each
			// typed branch falls back to plain String().
			if (ls_modstring == new PBString("!") || ls_modstring == new PBString("?"))
			{
				ls_modstring = new PBString("");
			}
			// A tab in the picture means the text after it is an expression giving the picture per
			// row. That text, minus any trailing double quote, is evaluated for al_row.
			if (PBSystemFunctions.Pos(ls_modstring, new PBString("\t")) > new PBInt(0))
			{
				ls_expfunction = PBSystemFunctions.Mid(ls_modstring, PBSystemFunctions.Pos(ls_modstring, new PBString("\t")) + new PBInt(1));
				if (PBSystemFunctions.Right(ls_expfunction, new PBInt(1)) == new PBString("\""))
				{
					ls_expfunction = PBSystemFunctions.Left(ls_expfunction, PBSystemFunctions.Len(ls_expfunction) - new PBInt(1));
				}
				ls_expfunction = this.ids_requestor.Describe(new PBString("Evaluate ( \"") + ls_expfunction + new PBString("\", ") + PBSystemFunctions.String(al_row) + new PBString(" )"));
				// The result replaces the picture only if Evaluate succeeded; otherwise the full
				// text with the tab is kept.
				if (ls_expfunction != new PBString("!") && ls_expfunction != new PBString("?"))
				{
					ls_modstring = ls_expfunction;
				}
			}
			// Only the first five characters are compared, e.g. "char(10)" gives "char(",
			// "datetime" gives "datet", "decimal(2)" gives "decim", "number" gives "numbe" and
			// "timestamp" gives "times".
			PBString ls_coltype = PBSystemFunctions.Lower(PBSystemFunctions.Left(this.ids_requestor.Describe(as_column + new PBString(".ColType")), new PBInt(5)));
			if (ls_coltype == new PBString("char("))
			{
				// Edit-mask placeholders are rewritten to "@", the per-character placeholder
				// String() understands for strings, so a mask "###-##" becomes "@@@-@@".
				if (lb_hasEditmask == new PBBoolean(true))
				{
					ls_modstring = ln_string.of_globalreplace(ls_modstring, new PBString("^"), new PBString("@"));
					ls_modstring = ln_string.of_globalreplace(ls_modstring, new PBString("!"), new PBString("@"));
					ls_modstring = ln_string.of_globalreplace(ls_modstring, new PBString("#"), new PBString("@"));
					ls_modstring = ln_string.of_globalreplace(ls_modstring, new PBString("a"), new PBString("@"));
					ls_modstring = ln_string.of_globalreplace(ls_modstring, new PBString("x"), new PBString("@"));
				}
				ls_data = this.ids_requestor.GetItemString(al_row, as_column, adw_buffer, ab_orig_value);
				ls_data = PBSystemFunctions.String(ls_data, ls_modstring);
			}
			
			else if (ls_coltype == new PBString("date"))
			{
				ld_date = this.ids_requestor.GetItemDate(al_row, as_column, adw_buffer, ab_orig_value);
				if (PBSystemFunctions.Len(ls_modstring) > new PBInt(0))
				{
					ls_data = PBSystemFunctions.String(ld_date, ls_modstring);
				}
				else
				{
					ls_data = PBSystemFunctions.String(ld_date);
				}
			}
			
			else if (ls_coltype == new PBString("datet"))
			{
				ldt_datetime = this.ids_requestor.GetItemDateTime(al_row, as_column, adw_buffer, ab_orig_value);
				if (PBSystemFunctions.Len(ls_modstring) > new PBInt(0))
				{
					ls_data = PBSystemFunctions.String(ldt_datetime, ls_modstring);
				}
				else
				{
					ls_data = PBSystemFunctions.String(ldt_datetime);
				}
			}
			
			else if (ls_coltype == new PBString("decim") || ls_coltype == new PBString("real") || ls_coltype == new PBString("numbe"))
			{
				// number and real columns are read as decimals, like decimal columns, so
				// fractional digits are kept before formatting.
				lc_decimal.AssignFrom(this.ids_requestor.GetItemDecimal(al_row, as_column, adw_buffer, ab_orig_value));
				if (PBSystemFunctions.Len(ls_modstring) > new PBInt(0))
				{
					// "[general]" is swapped for a picture with up to 17 optional decimals.
					if (PBSystemFunctions.Lower(ls_modstring) == new PBString("[general]"))
					{
						ls_modstring = new PBString("#0.#################");
					}
					ls_data = PBSystemFunctions.String(lc_decimal, ls_modstring);
					// With optional decimals a whole value such as 5 comes out as "5.", so a
					// trailing dot is removed to give "5".
					if (PBSystemFunctions.Right(ls_data, new PBInt(1)) == new PBString("."))
					{
						ls_data = PBSystemFunctions.Left(ls_data, PBSystemFunctions.Len(ls_data) - new PBInt(1));
					}
				}
				else
				{
					ls_data = PBSystemFunctions.String(lc_decimal);
				}
			}
			
			else if (ls_coltype == new PBString("long") || ls_coltype == new PBString("ulong"))
			{
				// The number returned by GetItemNumber is narrowed to PBLong before formatting.
				ll_long = (PBLong)this.ids_requestor.GetItemNumber(al_row, as_column, adw_buffer, ab_orig_value);
				if (PBSystemFunctions.Len(ls_modstring) > new PBInt(0))
				{
					ls_data = PBSystemFunctions.String(ll_long, ls_modstring);
				}
				else
				{
					ls_data = PBSystemFunctions.String(ll_long);
				}
			}
			
			else if (ls_coltype == new PBString("time") || ls_coltype == new PBString("times"))
			{
				lt_time = this.ids_requestor.GetItemTime(al_row, as_column, adw_buffer, ab_orig_value);
				if (PBSystemFunctions.Len(ls_modstring) > new PBInt(0))
				{
					ls_data = PBSystemFunctions.String(lt_time, ls_modstring);
				}
				else
				{
					ls_data = PBSystemFunctions.String(lt_time);
				}
			}
			
			else if (this.ids_requestor.Describe(as_column + new PBString(".Type")) == new PBString("compute"))
			{
				// Single quotes are turned into double quotes because the expression is placed
				// inside single quotes in the Evaluate call below.
				ls_eval = this.ids_requestor.Describe(as_column + new PBString(".Expression"));
				ls_eval = ln_string.of_globalreplace(ls_eval, new PBString("'"), new PBString("\""));
				// An expression starting with the three characters double quote, tilde, double
				// quote loses its first and last characters.
				if (PBSystemFunctions.Left(ls_eval, new PBInt(3)) == new PBString("\"~\""))
				{
					ls_eval = PBSystemFunctions.Mid(ls_eval, new PBInt(2), PBSystemFunctions.Len(ls_eval) - new PBInt(2));
				}

				// The evaluated text gets the column's picture and is returned at once, so
				// computed fields never reach the lookup-display step.
				ls_data = this.ids_requestor.Describe(new PBString("Evaluate('") + ls_eval + new PBString("', ") + PBSystemFunctions.String(al_row) + new PBString(")"));
				ls_data = PBSystemFunctions.String(ls_data, ls_modstring);
				return ls_data;
			}
			
			else
			{
				return new PBString("");
			}
			
			// Only reached by the typed branches. Lookup display text is fetched only for the
			// primary buffer, since LookUpDisplay is evaluated against the row number without
			// naming a buffer.
			if (adw_buffer == new PBDWBufferValue(PBDWBuffer.Primary))
			{
				ls_format = this.ids_requestor.Describe(as_column + new PBString(".Edit.CodeTable"));
				lb_codeTable = PBSystemFunctions.Lower(ls_format) == new PBString("yes");
				ls_format = this.ids_requestor.Describe(as_column + new PBString(".EditMask.CodeTable"));
				lb_codeTable = lb_codeTable || PBSystemFunctions.Lower(ls_format) == new PBString("yes");
				ls_format = this.ids_requestor.Describe(as_column + new PBString(".RadioButtons.Columns"));
				// A radio-button or DDDW setting counts as present when its Describe result
				// compares greater than "?" as a string, so "?" itself counts as absent.
				lb_radio = ls_format > new PBString("?");
				ls_format = this.ids_requestor.Describe(as_column + new PBString(".DDDW.DataColumn"));
				lb_dddw = ls_format > new PBString("?");
				// Code tables, radio buttons and drop-down DataWindows replace the formatted value
				// with the display value the user sees.
				if (lb_codeTable || lb_radio || lb_dddw)
				{
					ls_data = this.ids_requestor.Describe(new PBString("Evaluate('LookUpDisplay(") + as_column + new PBString(")', ") + PBSystemFunctions.String(al_row) + new PBString(")"));
				}
				else if (this.ids_requestor.Describe(as_column + new PBString(".CheckBox.On")) > new PBString("?"))
				{
					// For a checkbox column the display value is appended after a tab, so the
					// caller gets "formatted<TAB>display".
					ls_data = ls_data + new PBString("\t") + this.ids_requestor.Describe(new PBString("Evaluate('LookUpDisplay(") + as_column + new PBString(")', ") + PBSystemFunctions.String(al_row) + new PBString(")"));
				}
			}
			
			return ls_data;
		}
		/// <summary>
		/// Same type dispatch as of_getitem but with no picture and no lookup display. Each value
		/// goes through the plain String() conversion, or the raw string for char columns.
		/// </summary>
		[PBFunction("of_getitemunformatted", new string[] { "long", "string", "dwbuffer", "boolean" }, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBString of_getitemunformatted(PBLong al_row, PBString as_column, PBDWBufferValue adw_buffer, PBBoolean ab_orig_value)
		{
			PBString ls_ret = PBString.DefaultValue;
			PBString ls_eval = PBString.DefaultValue;
			c__n_cst_string ln_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			PBDate ld_date = PBDate.DefaultValue;
			PBDateTime ldt_datetime = PBDateTime.DefaultValue;
			PBDecimal lc_decimal = new PBDecimal(new decimal(0));
			PBLong ll_long = PBLong.DefaultValue;
			PBTime lt_time = PBTime.DefaultValue;
			PBString ls_coltype = PBSystemFunctions.Lower(PBSystemFunctions.Left(this.ids_requestor.Describe(as_column + new PBString(".ColType")), new PBInt(5)));
			if (ls_coltype == new PBString("char("))
			{
				ls_ret = this.ids_requestor.GetItemString(al_row, as_column, adw_buffer, ab_orig_value);
			}
			
			else if (ls_coltype == new PBString("date"))
			{
				ld_date = this.ids_requestor.GetItemDate(al_row, as_column, adw_buffer, ab_orig_value);
				ls_ret = PBSystemFunctions.String(ld_date);
			}
			
			else if (ls_coltype == new PBString("datet"))
			{
				ldt_datetime = this.ids_requestor.GetItemDateTime(al_row, as_column, adw_buffer, ab_orig_value);
				ls_ret = PBSystemFunctions.String(ldt_datetime);
			}
			
			else if (ls_coltype == new PBString("decim") || ls_coltype == new PBString("real") || ls_coltype == new PBString("numbe"))
			{
				lc_decimal.AssignFrom(this.ids_requestor.GetItemDecimal(al_row, as_column, adw_buffer, ab_orig_value));
				ls_ret = PBSystemFunctions.String(lc_decimal);
			}
			
			else if (ls_coltype == new PBString("long") || ls_coltype == new PBString("ulong"))
			{
				// As in of_getitem, number and real columns go through GetItemDecimal above, not
				// GetItemNumber.
				ll_long = (PBLong)this.ids_requestor.GetItemNumber(al_row, as_column, adw_buffer, ab_orig_value);
				ls_ret = PBSystemFunctions.String(ll_long);
			}
			
			else if (ls_coltype == new PBString("time") || ls_coltype == new PBString("times"))
			{
				lt_time = this.ids_requestor.GetItemTime(al_row, as_column, adw_buffer, ab_orig_value);
				ls_ret = PBSystemFunctions.String(lt_time);
			}
			
			else if (this.ids_requestor.Describe(as_column + new PBString(".Type")) == new PBString("compute"))
			{
				ls_eval = this.ids_requestor.Describe(as_column + new PBString(".Expression"));
				if (PBSystemFunctions.Left(ls_eval, new PBInt(3)) == new PBString("\"~\""))
				{
					ls_eval = PBSystemFunctions.Mid(ls_eval, new PBInt(2), PBSystemFunctions.Len(ls_eval) - new PBInt(2));
				}
				else
				{
					// Here the expression sits inside double quotes in Evaluate, so embedded
					// double quotes are escaped as ~" instead of quotes being swapped as in
					// of_getitem.
					ls_eval = ln_string.of_globalreplace(ls_eval, new PBString("\""), new PBString("~\""));
				}
				ls_ret = this.ids_requestor.Describe(new PBString("Evaluate(\"") + ls_eval + new PBString("\", ") + PBSystemFunctions.String(al_row) + new PBString(")"));
			}
			
			else
			{
				// Unknown, non-computed columns give an empty string rather than null.
				ls_ret = new PBString("");
			}
			
			return ls_ret;
		}
		/// <summary>
		/// Convenience form that reads the current (not original) value from the primary buffer.
		/// </summary>
		[PBFunction("of_getitemunformatted", new string[] { "long", "string" }, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBString of_getitemunformatted(PBLong al_row, PBString as_column)
		{
			return this.of_getitemunformatted(al_row, as_column, new PBDWBufferValue(PBDWBuffer.Primary), new PBBoolean(false));
		}

		/// <summary>
		/// Reports whether the cell is null, using the same ColType dispatch. Unlike the two
		/// methods above, number and real columns are read with GetItemNumber; only decimal columns
		/// use GetItemDecimal.
		/// </summary>
		[PBFunction("of_isitemnull", new string[] { "long", "string", "dwbuffer", "boolean" }, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBBoolean of_isitemnull(PBLong al_row, PBString as_column, PBDWBufferValue adw_buffer, PBBoolean ab_orig_value)
		{
			PBString ls_ret = PBString.DefaultValue;
			PBString ls_eval = PBString.DefaultValue;
			c__n_cst_string ln_string = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			PBDate ld_date = PBDate.DefaultValue;
			PBDateTime ldt_datetime = PBDateTime.DefaultValue;
			PBDecimal lc_decimal = new PBDecimal(new decimal(0));
			PBLong ll_long = PBLong.DefaultValue;
			PBTime lt_time = PBTime.DefaultValue;
			PBString ls_coltype = PBSystemFunctions.Lower(PBSystemFunctions.Left(this.ids_requestor.Describe(as_column + new PBString(".ColType")), new PBInt(5)));
			if (ls_coltype == new PBString("char("))
			{
				ls_ret = this.ids_requestor.GetItemString(al_row, as_column, adw_buffer, ab_orig_value);
				return PBSystemFunctions.IsNull(ls_ret);
			}
			
			if (ls_coltype == new PBString("date"))
			{
				ld_date = this.ids_requestor.GetItemDate(al_row, as_column, adw_buffer, ab_orig_value);
				return PBSystemFunctions.IsNull(ld_date);
			}
			
			if (ls_coltype == new PBString("datet"))
			{
				ldt_datetime = this.ids_requestor.GetItemDateTime(al_row, as_column, adw_buffer, ab_orig_value);
				return PBSystemFunctions.IsNull(ldt_datetime);
			}
			
			if (ls_coltype == new PBString("decim"))
			{
				lc_decimal.AssignFrom(this.ids_requestor.GetItemDecimal(al_row, as_column, adw_buffer, ab_orig_value));
				return PBSystemFunctions.IsNull(lc_decimal);
			}
			
			if (ls_coltype == new PBString("numbe") || ls_coltype == new PBString("long") || ls_coltype == new PBString("ulong") || ls_coltype == new PBString("real"))
			{
				ll_long = (PBLong)this.ids_requestor.GetItemNumber(al_row, as_column, adw_buffer, ab_orig_value);
				return PBSystemFunctions.IsNull(ll_long);
			}
			
			if (ls_coltype == new PBString("time") || ls_coltype == new PBString("times"))
			{
				lt_time = this.ids_requestor.GetItemTime(al_row, as_column, adw_buffer, ab_orig_value);
				return PBSystemFunctions.IsNull(lt_time);
			}
			
			if (this.ids_requestor.Describe(as_column + new PBString(".Type")) == new PBString("compute"))
			{
				ls_eval = this.ids_requestor.Describe(as_column + new PBString(".Expression"));
				if (PBSystemFunctions.Left(ls_eval, new PBInt(3)) == new PBString("\"~\""))
				{
					ls_eval = PBSystemFunctions.Mid(ls_eval, new PBInt(2), PBSystemFunctions.Len(ls_eval) - new PBInt(2));
				}
				else
				{
					ls_eval = ln_string.of_globalreplace(ls_eval, new PBString("\""), new PBString("~\""));
				}
				// For computed fields the null test applies to the text Describe returns from
				// Evaluate.
				ls_ret = this.ids_requestor.Describe(new PBString("Evaluate(\"") + ls_eval + new PBString("\", ") + PBSystemFunctions.String(al_row) + new PBString(")"));
				return PBSystemFunctions.IsNull(ls_ret);
			}
			
			// A column that is neither a recognised type nor computed is reported as not null.
			return new PBBoolean(false);
		}
		/// <summary>
		/// Convenience form checking the current value in the primary buffer.
		/// </summary>
		[PBFunction("of_isitemnull", new string[] { "long", "string" }, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBBoolean of_isitemnull(PBLong al_row, PBString as_column)
		{
			return this.of_isitemnull(al_row, as_column, new PBDWBufferValue(PBDWBuffer.Primary), new PBBoolean(false));
		}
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
		#endregion
		/// <summary>
		/// _init sets up the instance state before any method is called.
		/// </summary>
		public c__n_cst_dssrv()
		{
			this._init();
		}
		/// <summary>
		/// A PBAny holding an unbounded any array is unpacked into a new instance, and null is
		/// returned if FromUnboundedAnyArray reports no success (zero or less). Any other value is
		/// cast directly, so a value of another type throws InvalidCastException.
		/// </summary>
		public static explicit operator c__n_cst_dssrv(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray)v.Value;
				c__n_cst_dssrv result = new c__n_cst_dssrv();
				if (result.FromUnboundedAnyArray(anyArray) > 0)
				{
					return result;
				}
				return null;
			}
			return (c__n_cst_dssrv)v.Value;
		}
	}

