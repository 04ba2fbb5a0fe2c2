/*
 * Wraps a datastore held in ids_data for one detail record type, adding checked item setters,
 * saving with key assignment and retry, and creating and copying records. The update class checks
 * each row number against rowcount, writes through ids_data and accepts the text. Its save
 * validates, asks setprimarykey for a key when any row is NewModified, then runs the update up to
 * five times and commits on success. The detail class supplies new, duplicate and a key setter
 * that draws numbers from the application's autoincrement object. The addphone and address classes
 * bind a data object and a table name in their constructor and load one record by id.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

/// <summary>
/// Base for updatable internal data objects. Its setprimarykey and validatedata return 1 without
/// doing anything, so save only assigns keys or rejects data when a subclass overrides them.
/// </summary>
[PBGroupAttribute("n_internaldataobj_update", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
class c__n_internaldataobj_update : c__n_internaldataobj {

	#region Constructor/Destructor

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

	#endregion

	#region PB Events

	/// <summary>
	/// Hook that always returns 1 here; subclasses may override it.
	/// </summary>
	[PBEventAttribute("ue_duplicateafter")]
	public virtual PBInt ue_duplicateafter(PBLong row)
	{
		return 1;
	}

	#endregion

	#region User defined functions

	[PBFunctionAttribute("addrow", new string[] { }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong addrow()
	{
		// Passing 0 to insertrow appends a row at the end of ids_data, so the result is the new
		// row's number.
		return (PBLong)this.insertrow(0);
	}

	[PBFunctionAttribute("setprimarykey", new string[] { "boolean" }, PBModifier.Protected, PBFunctionType.kUserFunction)]
	public virtual PBInt setprimarykey(PBBoolean state)
	{
		return 1;
	}

	[PBFunctionAttribute("validatedata", new string[] { }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt validatedata()
	{
		return 1;
	}

	[PBFunctionAttribute("setitemnumber", new string[] { "long", "string", "double" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt setitemnumber(PBLong row, PBString column, PBDouble value)
	{
		PBInt il_rc = PBInt.DefaultValue;
		// The row must lie in 1..rowcount. With 3 rows, row 0 or row 4 returns -1 before anything
		// is written. The single | evaluates both comparisons, which is harmless because neither
		// has side effects.
		if (((row) < (1) | (row) > (this.rowcount())))
		{
			return -1;
		}
		try
		{
			try
			{
				// Divide-by-zero, null-reference and index errors from the write are turned into
				// runtime errors. A PBRuntimeErrorE that reaches the outer catch is swallowed, so
				// il_rc keeps its default value.
				il_rc = this.ids_data.SetItem(row, column, (PBAny)value);
			}
			catch (DivideByZeroException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0001);
				throw new Exception();
			}
			catch (NullReferenceException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0002);
				throw new Exception();
			}
			catch (IndexOutOfRangeException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0003);
				throw new Exception();
			}
		}
		catch (PBRuntimeErrorE)
		{
		}
		return il_rc;
	}

	[PBFunctionAttribute("setitemdatetime", new string[] { "long", "string", "datetime" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value)
	{
		PBInt il_rc = PBInt.DefaultValue;
		PBTime lt_value_t = PBTime.DefaultValue;
		PBDate ld_value = PBDate.DefaultValue;
		if (((row) < (1) | (row) > (this.rowcount())))
		{
			return -1;
		}
		try
		{
			try
			{
				// The first five characters of the column type pick the conversion. For example,
				// "date" stays "date", "datetime" becomes "datet" and "time" stays "time". Any
				// other type matches no branch, writes nothing and leaves il_rc at its default.
				PBString ls_data_type = PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + ".ColType"), 5)));
				if ((ls_data_type == "date"))
				{
					// A date column gets only the date part of value, and a time column gets only
					// the time part.
					ld_value = PBSystemFunctions.Date((PBAny)value);
					il_rc = ids_data.SetItem(row, column, (PBAny)ld_value);
				}
				else if ((ls_data_type == "datet"))
				{
					il_rc = ids_data.SetItem(row, column, (PBAny)value);
				}
				else if ((ls_data_type == "time"))
				{
					lt_value_t = PBSystemFunctions.Time((PBAny)value);
					il_rc = ids_data.SetItem(row, column, (PBAny)lt_value_t);
				}
			}
			catch (DivideByZeroException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0001);
				throw new Exception();
			}
			catch (NullReferenceException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0002);
				throw new Exception();
			}
			catch (IndexOutOfRangeException)
			{
				PBRuntimeError.Throw(RuntimeErrorCode.RT_R0003);
				throw new Exception();
			}
		}
		catch (PBRuntimeErrorE)
		{
		}
		return il_rc;
	}

	[PBFunctionAttribute("setitem", new string[] { "long", "string", "string" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt setitem(PBLong row, PBString column, PBString value)
	{
		PBInt il_rc = PBInt.DefaultValue;
		if (((row) < (1) | (row) > (this.rowcount())))
		{
			return -1;
		}
		// If the column already holds value, the method returns 0 and writes nothing, which keeps
		// the row from being marked modified.
		if ((this.getitem(row, column) == value))
		{
			return 0;
		}
		// AcceptText runs only after of_setitem returns 1, so a failed set returns that code
		// unchanged.
		il_rc = this.ids_data.inv_base.of_setitem(row, column, value);
		if ((il_rc == 1))
		{
			il_rc = this.ids_data.AcceptText();
		}
		return il_rc;
	}

	[PBFunctionAttribute("save", new string[] { "boolean" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt save(PBBoolean autocommit)
	{
		PBInt return_code = PBInt.DefaultValue;
		PBLong count = PBLong.DefaultValue;
		PBLong i = PBLong.DefaultValue;
		PBInt ci = PBInt.DefaultValue;
		count = this.rowcount();
		// An empty datastore is never saved: the method returns -1.
		if ((count < 1))
		{
			return -1;
		}
		// Validate data before anything else
		return_code = this.validatedata();
		// Any validatedata result below 1 stops the save and is passed back to the caller as is.
		if ((return_code < 1))
		{
			return return_code;
		}
		// Check for setting primary key field(s)
		for ((i) = 1;i <= count;i+=1)
		{
			// setprimarykey is called at most once, without a row number, as soon as any row is
			// found with status NewModified.
			if ((this.ids_data.GetItemStatus(i, 0, new PBDWBufferValue(PBDWBuffer.Primary)) == new PBDWItemStatusValue(PBDWItemStatus.NewModified)))
			{
				this.setprimarykey(true);
				break;
			}
		}
		// Update database - try up to five times if necessary
		for ((ci) = 1;ci <= 5;ci+=1)
		{
			// After a successful update the transaction is committed and the loop ends. Otherwise
			// the application object is asked to mark itself disconnected; if that returns less
			// than 1, retrying stops. The method returns the code from the last update attempt.
			return_code = this.ids_data.pfc_update(true, true);
			if ((return_code == 1 & new PBBoolean(true)))
			{
				this.ids_data.itr_object.of_commit();
				break;
			}
			if (((PBLong)this.getappobj().setdisconnected(true)) < (1))
			{
				break;
			}
		}
		return return_code;
	}

	[PBFunctionAttribute("insertrow", new string[] { "long" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt insertrow(PBLong row)
	{
		PBLong rtn = PBLong.DefaultValue;
		// The value from InsertRow is returned narrowed to PBInt.
		rtn = this.ids_data.InsertRow(row);
		return (PBInt)rtn;
	}

	[PBFunctionAttribute("setitemnull", new string[] { "long", "string" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt setitemnull(PBLong row, PBString column)
	{
		PBInt il_rc = PBInt.DefaultValue;
		PBAny ls_null = PBAny.DefaultValue;
		// ls_null is set to null so that it can be passed as a string to of_setitem.
		ls_null.SetNull();
		if (((row) < (1) | (row) > (this.rowcount())))
		{
			return -1;
		}
		// A column that is already null returns 0 without a write.
		if (PBSystemFunctions.IsNull((PBAny)this.getitem(row, column)))
		{
			return 0;
		}
		il_rc = this.ids_data.inv_base.of_setitem(row, column, (PBString)ls_null);
		if ((il_rc == 1))
		{
			il_rc = this.ids_data.AcceptText();
		}
		return il_rc;
	}

	#endregion

	#region Variables
	/// <summary>
	/// Key column name used by the detail class's setprimarykey. While it is empty, that method
	/// leaves the key alone.
	/// </summary>
	[PBVariableAttribute(VariableTypeKind.kInstanceVar, "is_primarykeyfield", null, "n_internaldataobj_update", null, null, PBModifier.Protected, "")]
	protected PBString is_primarykeyfield = PBString.DefaultValue;

	#endregion

	#region Instance Initializer
	public c__n_internaldataobj_update()
	{
		_init();
	}
	#endregion

	#region object variable constructor
	public static explicit operator c__n_internaldataobj_update(PBAny v)
	{
		// An unbounded any array is used to build and fill a new instance, and null is returned if
		// filling reports 0 or less. Any other value is cast directly, so a value of the wrong
		// type throws.
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_internaldataobj_update obj = new c__n_internaldataobj_update();
			if(obj.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return obj;
			return null;
		}
		else
			return (c__n_internaldataobj_update)v.Value;
	}
	#endregion
}

/// <summary>
/// Adds new, duplicate and primary-key assignment for detail records, built on is_maintablename and
/// is_primarykeyfield.
/// </summary>
[PBGroupAttribute("n_internaldataobj_detail", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
class c__n_internaldataobj_detail : c__n_internaldataobj_update {

	#region Constructor/Destructor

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

	#endregion

	#region User defined functions

	[PBFunctionAttribute("new", new string[] { }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt @new()
	{
		PBLong il_row = PBLong.DefaultValue;
		// Reset discards all rows, so the datastore holds exactly one new row afterwards.
		this.ids_data.Reset();
		il_row = this.ids_data.InsertRow(0);
		if ((il_row > 0))
		{
			// Indicate new detail row
			this.setitem(il_row, this.is_maintablename + "_statusflag", "A");
			this.setitem(il_row, "statusflag", "A");
			// Both status flags are set to "A", then the row is marked NotModified, so these
			// defaults alone do not count as user edits.
			this.ids_data.SetItemStatus(il_row, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		}
		// The new row number is returned, or the failure value from InsertRow.
		return (PBInt)il_row;
	}

	[PBFunctionAttribute("duplicate", new string[] { }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt duplicate()
	{
		// Check that this function has one and only one row - if not, return..
		if ((this.rowcount() != 1))
		{
			// Copying requires exactly one row.
			return -1;
		}
		// Check that this dataobject is valid.
		if (!PBSystemFunctions.IsValid(ids_data))
		{
			return -1;
		}
		// Clear primary key field(s).
		(this).setprimarykey(false);
		// Identify the row as a "new modified row".
		this.ids_data.SetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NewModified));
		// The key has been cleared and row 1 marked NewModified. The next save therefore finds a
		// NewModified row and calls setprimarykey(true) to get a fresh key.
		return 1;
	}

	[PBFunctionAttribute("setprimarykey", new string[] { "boolean" }, PBModifier.Protected, PBFunctionType.kUserFunction)]
	public override PBInt setprimarykey(PBBoolean state)
	{
		c__n_autoincrement lnva_autoincrement = null;
		PBLong ll_pk = PBLong.DefaultValue;
		PBLong ll_row = PBLong.DefaultValue;
		// Key assignment is skipped, returning 1, unless both the key field and the table name are
		// non-empty.
		if (((PBString)this.is_primarykeyfield > "") & ((PBString)this.is_maintablename > ""))
		{
			// Acts on the current row; with no current row it returns 0.
			ll_row = this.ids_data.GetRow();
			if ((ll_row < 1))
			{
				return 0;
			}
			// Set primary key
			if (((PBBoolean)state))
			{
				lnva_autoincrement = this.getappobj().getautoincrement();
				// The counter is named "table.field" and the value goes to column "table_field".
				// For addphone, that is counter "addphone.addphoneid" and column
				// "addphone_addphoneid".
				ll_pk = lnva_autoincrement.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename + "." + this.is_primarykeyfield);
			}
			else
			{
				// With state false the key column is set to null.
				ll_pk.SetNull();
			}
			this.setitemnumber(ll_row, this.is_maintablename + "_" + this.is_primarykeyfield, (PBDouble)ll_pk);
			// -1 means a key was requested but the counter returned null.
			if (PBSystemFunctions.IsNull((PBAny)ll_pk) & state)
			{
				return -1;
			}
			return 1;
		}
		return 1;
	}

	#endregion

	#region Instance Initializer
	public c__n_internaldataobj_detail()
	{
		_init();
	}
	#endregion

	#region object variable constructor
	public static explicit operator c__n_internaldataobj_detail(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_internaldataobj_detail obj = new c__n_internaldataobj_detail();
			if(obj.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return obj;
			return null;
		}
		else
			return (c__n_internaldataobj_detail)v.Value;
	}
	#endregion
}

[PBGroupAttribute("n_intdata_addphone", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
class c__n_intdata_addphone : c__n_internaldataobj_detail {

	#region Constructor/Destructor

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

	#endregion

	#region Events

	[PBEventAttribute("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		// Binds the data object, table and key field after the base constructor has run.
		this.ids_data.DataObject = "d_detail_addphone";
		this.is_maintablename = "addphone";
		this.is_primarykeyfield = "addphoneid";
		return 0;
	}

	public PBInt of_saferetrieve_1_1875022546_1390584316(c__n_ds this__object, PBArray args)
	{
		// Copies the arguments into an unbounded any array before calling of_saferetrieve on the
		// given datastore.
		PBArray args_2 = new PBUnboundedAnyArray();
		args_2.AssignFrom(args);
		PBInt ret = this__object.of_saferetrieve_1_1875022546(args_2);
		return ret;
	}

	#endregion

	#region User defined functions

	[PBFunctionAttribute("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong load(PBLong addphoneid)
	{
		// Retrieves with a single long argument, addphoneid.
		return (PBLong)this.of_saferetrieve_1_1875022546_1390584316(this.ids_data, new PBBoundedLongArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBLong[] { addphoneid }).ToUnbounded(typeof(PBAny)));
	}

	#endregion

	#region Instance Initializer
	public c__n_intdata_addphone()
	{
		_init();
	}
	#endregion

	#region object variable constructor
	public static explicit operator c__n_intdata_addphone(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_addphone obj = new c__n_intdata_addphone();
			if(obj.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return obj;
			return null;
		}
		else
			return (c__n_intdata_addphone)v.Value;
	}
	#endregion
}

[PBGroupAttribute("n_intdata_address", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
class c__n_intdata_address : c__n_internaldataobj_detail {

	#region Constructor/Destructor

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

	#endregion

	#region Events

	[PBEventAttribute("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		this.ids_data.DataObject = "d_detail_address";
		// No key field is set here, so this class relies on its own setprimarykey override, which
		// does not check the names.
		this.is_maintablename = "address";
		return 0;
	}

	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		PBArray args_2 = new PBUnboundedAnyArray();
		args_2.AssignFrom(args);
		PBInt ret = this__object.of_saferetrieve_1_1875022546(args_2);
		return ret;
	}

	#endregion

	#region User defined functions

	[PBFunctionAttribute("setprimarykey", new string[] { "boolean" }, PBModifier.Protected, PBFunctionType.kUserFunction)]
	public override PBInt setprimarykey(PBBoolean state)
	{
		c__n_autoincrement lnva_autoincrement = null;
		// This function is overriden in order to ignore the primary key on the address entity
		// (which is char not int); the key is written to address_addrno instead
		PBLong ll_pk = PBLong.DefaultValue;
		PBLong ll_row = PBLong.DefaultValue;
		// Like the inherited version, this acts on the current row and returns 0 if there is none.
		ll_row = this.ids_data.GetRow();
		if ((ll_row < 1))
		{
			return 0;
		}
		// Set primary key
		if (((PBBoolean)state))
		{
			lnva_autoincrement = this.getappobj().getautoincrement();
			// The counter key is just the table name, "address".
			ll_pk = lnva_autoincrement.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename);
		}
		else
		{
			ll_pk.SetNull();
		}
		((PBExtObject)this.ids_data.Object)["address_addrno", new PBUInt(1), new PBUnboundedLongArray(new PBLong[] { (PBLong)1 })] = (PBAny)ll_pk;
		// -1 is returned when a key was requested but none was produced.
		if (PBSystemFunctions.IsNull((PBAny)ll_pk) & state)
		{
			return -1;
		}
		return 1;
	}

	[PBFunctionAttribute("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong load(PBLong addressid)
	{
		// The id is converted to a string before retrieval; for example, 42 is passed as "42" in a
		// one-element string array.
		return (PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] { 1, 1 }, false), new PBString[] { PBSystemFunctions.String((PBAny)addressid) }).ToUnbounded(typeof(PBAny)));
	}

	#endregion

	#region Instance Initializer
	public c__n_intdata_address()
	{
		_init();
	}
	#endregion

	#region object variable constructor
	public static explicit operator c__n_intdata_address(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_address obj = new c__n_intdata_address();
			if(obj.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
				return obj;
			return null;
		}
		else
			return (c__n_intdata_address)v.Value;
	}
	#endregion
}
