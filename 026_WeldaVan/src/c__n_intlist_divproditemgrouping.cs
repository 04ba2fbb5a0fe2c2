/*
 * Wraps a list datastore over the divproditemgrouping table and offers a retrying save plus
 * guarded setters for string, null, date/time and numeric values. save rolls back each failed
 * update and asks the application object, through setdisconnected, whether to go on, for at most
 * five attempts. The setters return -1 for a row outside 1..rowcount(). The string and null
 * setters return 0 without writing when the cell already holds the value, and run AcceptText after
 * a successful of_setitem. The date/time and numeric setters write straight to ids_data.SetItem.
 * The constructor event binds ids_data to a DataObject named after the table.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using pfc; 

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_divproditemgrouping", /*PBGroupType*/Sybase.PowerBuilder.PBGroupType.n_class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_divproditemgrouping : c__n_internaldataobj_list
{

	/// <summary>
	/// Returns -1 without updating when there are no rows; otherwise it returns the code from the
	/// last pfc_update. A success is committed only when autocommit is true; otherwise the caller
	/// must commit or roll back. Example: attempt 1 fails and is rolled back, setdisconnected
	/// returns 1, and attempt 2 returns 1, so save returns 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("save", new string[] {"boolean"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt save(PBBoolean autocommit)
	{
		PBInt rtn = PBInt.DefaultValue;
		PBInt li = PBInt.DefaultValue;
		PBLong ll_rowcount = PBLong.DefaultValue;
		ll_rowcount = rowcount();
		if (ll_rowcount < 1)
		{
			return -1;
		}
		// Set up call again for dropped connection
		for (li = 1; li <= 5; li += (short)1)
		{
			// Each attempt is committed on success when autocommit is set. On failure it is rolled back before the next
			// try, so a retry starts from a clean transaction.
			rtn = ids_data.pfc_update(true, true);
			if (rtn == 1)
			{
				if (autocommit)
				{
					ids_data.itr_object.of_commit();
				}
				break;
			}
			ids_data.itr_object.of_rollback();
			// A result below 1 from setdisconnected ends the loop, and save returns the failed
			// update code. If all five attempts fail, the fifth code is returned.
			if (getappobj().setdisconnected(true) < 1)
			{
				break;
			}
		}
		return rtn;
	}

	/// <summary>
	/// Returns -1 for an out-of-range row and 0, with nothing written, when the cell already equals
	/// value. Otherwise it returns of_setitem's code, or AcceptText's result in its place when that
	/// code is 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitem", new string[] {"long", "string", "string"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitem(PBLong row, PBString column, PBString value)
	{
		PBInt retval = PBInt.DefaultValue;
		if (row < 1 || row > rowcount())
		{
			return -1;
		}
		if (getitem(row, column) == value)
			return 0;
		retval = ids_data.inv_base.of_setitem(row, column, value);
		// AcceptText is skipped after a failed write, so the failure code reaches the caller
		// unchanged.
		if ((retval == 1))
		{
			retval = ids_data.AcceptText();
		}
		return retval;
	}

	/// <summary>
	/// Picks the conversion from the first five characters of ColType, lower-cased and trimmed. For
	/// example, "datetime" gives "datet" and is written whole, "date" keeps only the date part, and
	/// "time" keeps only the time part. Other column types write nothing, and retval keeps its
	/// default. No AcceptText runs here.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitemdatetime", new string[] {"long", "string", "datetime"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value)
	{
		PBInt retval = PBInt.DefaultValue;
		PBTime lt_time = PBTime.DefaultValue;
		PBDate ld_date = PBDate.DefaultValue;
		if (row < 1 || row > rowcount())
		{
			return -1;
		}
		// .NET divide, null and index faults become PowerBuilder runtime errors. A PBRuntimeErrorE
		// reaching the outer catch is absorbed, and retval is returned as it stood.
		try
		{
			try
			{
				if (PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + ".ColType"), 5))) == "date")
				{
					ld_date = PBSystemFunctions.Date(value);
					retval = ids_data.SetItem(row.Value, column.Value, ld_date);
				}
				else if (PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + ".ColType"), 5))) == "datet")
				{
					retval = ids_data.SetItem(row.Value, column.Value, value);
				}
				else if (PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + ".ColType"), 5))) == "time")
				{
					lt_time = PBSystemFunctions.Time(value);
					retval = ids_data.SetItem(row.Value, column.Value, lt_time);
				}
			}
			catch (System.DivideByZeroException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.DivideByZero);
				throw new Exception();
			}
			catch (System.NullReferenceException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.InvalidNullObjectReference);
				throw new Exception();
			}
			catch (System.IndexOutOfRangeException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.OutOfBounds);
				throw new Exception();
			}
		}
		catch (PBRuntimeErrorE e)
		{
		}
		return retval;
	}

	/// <summary>
	/// Clears the cell to null. Returns -1 for a bad row, 0 if it is already null, and otherwise
	/// the of_setitem code, replaced by AcceptText's result when that code is 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitemnull", new string[] {"long", "string"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitemnull(PBLong row, PBString column)
	{
		PBInt retval = PBInt.DefaultValue;
		PBAny ls_value = PBAny.DefaultValue;
		// The any is nulled first, so the cast hands of_setitem a null PBString.
		ls_value.SetNull();
		if (row < 1 || row > rowcount())
		{
			return -1;
		}
		if (PBSystemFunctions.IsNull(getitem(row, column)))
			return 0;
		retval = ids_data.inv_base.of_setitem(row, column, (PBString)ls_value);
		if ((retval == 1))
		{
			retval = ids_data.AcceptText();
		}
		return retval;
	}

	/// <summary>
	/// Writes the double at once, without the unchanged-value check or AcceptText that setitem
	/// uses. Errors are absorbed as in setitemdatetime.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitemnumber", new string[] {"long", "string", "double"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitemnumber(PBLong row, PBString column, PBDouble value)
	{
		PBInt retval = PBInt.DefaultValue;
		if (row < 1 || row > rowcount())
		{
			return -1;
		}
		try
		{
			try
			{
				retval = ids_data.SetItem(row.Value, column.Value, value);
			}
			catch (System.DivideByZeroException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.DivideByZero);
				throw new Exception();
			}
			catch (System.NullReferenceException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.InvalidNullObjectReference);
				throw new Exception();
			}
			catch (System.IndexOutOfRangeException e)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.OutOfBounds);
				throw new Exception();
			}
		}
		catch (PBRuntimeErrorE e)
		{
		}
		return retval;
	}

	[Sybase.PowerBuilder.PBEventAttribute("create")]
	public override void create()
	{
		base.create();
	}

	[Sybase.PowerBuilder.PBEventAttribute("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

	/// <summary>
	/// After the base constructor, binds ids_data to d_list_divproditemgrouping, built from
	/// is_maintablename. The event always returns 0.
	/// </summary>
	[Sybase.PowerBuilder.PBEventAttribute("constructor"), Sybase.PowerBuilder.PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		PBLong retval = PBLong.DefaultValue;
		base.constructor();
		is_maintablename = "divproditemgrouping";
		ids_data.DataObject = "d_list_" + is_maintablename;
		return 0;
	}

	#region "Constructors and implicit converters"

	public c__n_intlist_divproditemgrouping()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array fills a new instance, or yields null if FromUnboundedAnyArray does
	/// not return a positive value. Anything else is cast directly, throwing InvalidCastException
	/// if the value is of another type.
	/// </summary>
	public static explicit operator c__n_intlist_divproditemgrouping(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intlist_divproditemgrouping rtn = new c__n_intlist_divproditemgrouping();
			if (rtn.FromUnboundedAnyArray(arr) > 0) return rtn;
			return null;
		}
		else
		{
			return ((c__n_intlist_divproditemgrouping)v.Value);
		}
	}

	#endregion
}
