using System;
using Sybase.PowerBuilder;

[PBGroup("n_intlist_proditemgrouping", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_intlist_proditemgrouping : c__n_internaldataobj_list
{
	#region Forward Declarations
	/// <summary>
	/// Returns -1 when there are no rows, otherwise the last update result, where 1 means success.
	/// </summary>
	[PBFunction("save", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Function)]
	virtual public PBInt save(PBBoolean autocommit) {
		PBInt i = PBInt.DefaultValue;
		PBInt li_rc = PBInt.DefaultValue;
		PBLong ll_rc = PBLong.DefaultValue;
	
		ll_rc = this.rowcount();
		if ((ll_rc < new PBInt(1))) {
			return new PBInt(-1);
		}
		// Tries the update up to five times, committing on the first success when autocommit is set; each failure is
		// rolled back before another try.
		for (i = new PBInt(1); (i <= new PBInt(5)); i += new PBInt(1)) {
			li_rc = ids_data.pfc_update(new PBBoolean(true), new PBBoolean(true));
			if ((li_rc == new PBInt(1))) {
				if ((autocommit)) {
					ids_data.itr_object.of_commit();
				}
				break;
			}
			else {
				ids_data.itr_object.of_rollback();
				// Stops retrying if the application cannot be marked disconnected, so the failed
				// update result is returned.
				if ((this.getappobj().setdisconnected(new PBBoolean(true)) < new PBInt(1))) {
					break;
				}
			}
		}
		return li_rc;
	}
	
	[PBFunction("setitemnumber", new string[] {"long", "string", "double"}, PBModifier.Public, PBFunctionType.Function)]
	virtual public PBInt setitemnumber(PBLong row, PBString column, PBDouble value) {
		PBInt li_Rtn = PBInt.DefaultValue;
	
		// If the column or row number isn't specified, return an error
		if ((row < new PBInt(1) || row > this.rowcount())) {
			return new PBInt(-1);
		}
		
		try {
			// Set the value
			li_Rtn = ids_data.SetItem(row, column, value);
		}
		catch (PBRuntimeErrorE E) {
		}
		
		return li_Rtn;
	}
	
	[PBFunction("setitemnull", new string[] {"long", "string"}, PBModifier.Public, PBFunctionType.Function)]
	virtual public PBInt setitemnull(PBLong row, PBString column) {
		PBInt li_Rtn = PBInt.DefaultValue;
		PBAny la_null = PBAny.DefaultValue;
		// Setting null must go through a typed variable, so a null Any is cast to a string for the
		// setter.
		la_null.SetNull();
	
		// If the column or row number isn't specified, return an error
		if ((row < new PBInt(1) || row > this.rowcount())) {
			return new PBInt(-1);
		}
		
		// Is the value already null
		if ((PBSystemFunctions.IsNull(this.getitem(row, column)))) {
			return new PBInt(0);
		}
		
		// Set the value
		li_Rtn = ids_data.inv_base.of_setitem(row, column, (PBString)la_null);
		
		// If the value has be set accept the value
		if ((li_Rtn == new PBInt(1))) {
			// The change is only committed to the buffer when the setter reports 1; other results
			// are returned unchanged.
			li_Rtn = ids_data.AcceptText();
		}
		
		return li_Rtn;
	}
	
	[PBFunction("setitem", new string[] {"long", "string", "string"}, PBModifier.Public, PBFunctionType.Function)]
	virtual public PBInt setitem(PBLong row, PBString column, PBString value) {
		PBInt li_Rtn = PBInt.DefaultValue;
	
		// If the column or row number isn't specified, return an error
		if ((row < new PBInt(1) || row > this.rowcount())) {
			return new PBInt(-1);
		}
		
		// Is the value already set
		if ((this.getitem(row, column) == value)) {
			return new PBInt(0);
		}
		
		// Set the value
		li_Rtn = ids_data.inv_base.of_setitem(row, column, value);
		
		// If the value has be set accept the value
		if ((li_Rtn == new PBInt(1))) {
			li_Rtn = ids_data.AcceptText();
		}
		
		return li_Rtn;
	}
	
	[PBFunction("setitemdatetime", new string[] {"long", "string", "datetime"}, PBModifier.Public, PBFunctionType.Function)]
	virtual public PBInt setitemdatetime(PBLong row, PBString column, PBDateTime value) {
		PBInt li_Rtn = PBInt.DefaultValue;
		PBTime lt_Time = PBTime.DefaultValue;
		PBDate ld_Date = PBDate.DefaultValue;
	
		// If the column or row number isn't specified, return an error
		if ((row < new PBInt(1) || row > this.rowcount())) {
			return new PBInt(-1);
		}
		
		try {
			// Get the column type info
			PBString ls_ColType = PBSystemFunctions.Trim(PBSystemFunctions.Lower(PBSystemFunctions.Left(ids_data.Describe(column + ".ColType"), new PBLong(5))));
			// The value is converted to match the column type; for any other column type nothing
			// is set and the default return value is kept.
			if ((ls_ColType == new PBString("date"))) {
				// It is a date column, explicitly make it a date
				ld_Date = PBSystemFunctions.Date(value);
				li_Rtn = ids_data.SetItem(row, column, ld_Date);
			}
			else if ((ls_ColType == new PBString("datet"))) {
				// It is a datetime column, same thing
				li_Rtn = ids_data.SetItem(row, column, value);
			}
			else if ((ls_ColType == new PBString("time"))) {
				// It is a time column, explicitly make it a time
				lt_Time = PBSystemFunctions.Time(value);
				li_Rtn = ids_data.SetItem(row, column, lt_Time);
			}
			
		} 
		catch (PBRuntimeErrorE E) {
		}
		
		return li_Rtn;
	}
	
	[PBEvent("create")]
	public override void create() {
		base.create();
	}
	
	[PBEvent("destroy")]
	public override void destroy() {
		base.destroy();
	}
	
	[PBEvent("constructor"), PBEventToken(PBEventTokens.VoidToken)]
	public override PBLong constructor() {
		PBLong ll_rc = PBLong.DefaultValue;
		
		//call inherited
		base.constructor();
		
		//DO OTHER EVENT CODING
		is_maintablename = "proditemgrouping";
		// The layout name follows the table name, giving "d_list_proditemgrouping".
		ids_data.DataObject = "d_list_" + is_maintablename;
		
		//EXIT THE SCRIPT CODE
		return new PBLong(0);
	}
	
	#endregion
	
	public c__n_intlist_proditemgrouping() {
		_init();
	}
	
	public static explicit operator c__n_intlist_proditemgrouping(PBAny v) {
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray la_array = (PBUnboundedAnyArray)(object)v.Value;
			c__n_intlist_proditemgrouping lnv_object = new c__n_intlist_proditemgrouping();
			if (lnv_object.FromUnboundedAnyArray(la_array) > 0) {
				return lnv_object;
			}
			return null;
		}
		return (c__n_intlist_proditemgrouping)(object)v.Value;
	}
}
