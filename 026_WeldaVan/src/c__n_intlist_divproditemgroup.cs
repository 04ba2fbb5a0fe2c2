/*
 * Wraps a list datastore over the divproditemgroup table and adds guarded setters for string,
 * null, date/time and numeric values. Each setter first rejects a row outside 1..rowcount() with
 * -1, so a bad index can be told apart from a failed write. The string and null setters skip the
 * write and return 0 when the cell already holds the requested value. Otherwise they write through
 * ids_data.inv_base.of_setitem and then AcceptText. The date/time and numeric setters write
 * straight to ids_data.SetItem. The constructor event binds ids_data to a DataObject named after
 * the table.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using pfc; 

[Sybase.PowerBuilder.PBGroupAttribute("n_intlist_divproditemgroup", /*PBGroupType*/Sybase.PowerBuilder.PBGroupType.n_class, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_intlist_divproditemgroup : c__n_internaldataobj_list
{

	/// <summary>
	/// Returns -1 for an out-of-range row and 0 when the cell already equals value. Otherwise it
	/// returns the result of of_setitem, or AcceptText's result in its place when that write
	/// returned 1. Example: row 0 gives -1 before the datastore is touched.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitem", new string[] {"long", "string", "string"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitem(PBLong row, PBString column, PBString value)
	{
		PBInt retval = PBInt.DefaultValue;
		if (row < 1 || row > rowcount())
		{
			return -1;
		}
		// An unchanged value skips both the write and AcceptText.
		if (getitem(row, column) == value)
			return 0;
		retval = ids_data.inv_base.of_setitem(row, column, value);
		// AcceptText runs only after a successful write, so a failed write returns of_setitem's
		// own code.
		if ((retval == 1))
		{
			retval = ids_data.AcceptText();
		}
		return retval;
	}

	/// <summary>
	/// Converts value to the column's own type before writing. The first five characters of the
	/// column's ColType, lower-cased and trimmed, pick the branch: "datetime" gives "datet" and is
	/// written as is, "date" is cut to its date part, and "time" to its time part. Any other type
	/// writes nothing, and retval keeps its default. No AcceptText follows, unlike setitem.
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
		// Known .NET faults are re-raised as PowerBuilder runtime errors. Any PBRuntimeErrorE that
		// reaches the outer catch is absorbed, and the method returns retval as it stood.
		try
		{
			try
			{
				// Describe is called again for each branch tested, up to three times per call.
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
	/// Writes a null into the cell. Returns -1 for a bad row and 0 if the cell is already null.
	/// Otherwise it returns the of_setitem result, replaced by AcceptText's result when the write
	/// returned 1.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("setitemnull", new string[] {"long", "string"}, /*PBModifier*/Sybase.PowerBuilder.PBModifier.none, /*PBFunctionType*/Sybase.PowerBuilder.PBFunctionType.Function)]
	public virtual PBInt setitemnull(PBLong row, PBString column)
	{
		PBInt retval = PBInt.DefaultValue;
		PBAny ls_value = PBAny.DefaultValue;
		// ls_value is set null before the cast, so of_setitem receives a null typed as PBString.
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
	/// Writes the double directly, with no unchanged-value check and no AcceptText, so each call
	/// writes again. Runtime errors are absorbed the same way as in setitemdatetime.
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
	/// Runs the base constructor first, then binds ids_data to d_list_divproditemgroup, built from
	/// is_maintablename. The event always returns 0.
	/// </summary>
	[Sybase.PowerBuilder.PBEventAttribute("constructor"), Sybase.PowerBuilder.PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		PBLong retval = PBLong.DefaultValue;
		base.constructor();
		is_maintablename = "divproditemgroup";
		ids_data.DataObject = "d_list_" + is_maintablename;
		return 0;
	}

	#region "Constructors and implicit converters"

	public c__n_intlist_divproditemgroup()
	{
		_init();
	}

	/// <summary>
	/// An unbounded any array is loaded into a new instance, which comes back null unless
	/// FromUnboundedAnyArray returns a positive value. Any other value is cast directly, which
	/// throws InvalidCastException if the value is of another type.
	/// </summary>
	public static explicit operator c__n_intlist_divproditemgroup(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			c__n_intlist_divproditemgroup rtn = new c__n_intlist_divproditemgroup();
			if (rtn.FromUnboundedAnyArray(arr) > 0) return rtn;
			return null;
		}
		else
		{
			return ((c__n_intlist_divproditemgroup)v.Value);
		}
	}

	#endregion
}
