/*
 * Handles one contract schedule record: loading it by id, changing its status, and saving it with
 * follow-up writes. changestatus looks up the requested status in dba.contractschedulestatus and
 * compares that status's flag with the row's current flag. It then either blocks reactivation when
 * linked schedules exist or adjusts the actual end date, and finally calls save. save passes the
 * write to the ancestor and adds a dba.contractschedule_xtra row for a newly inserted schedule. It
 * also assigns this schedule to the matching delivery locations. The database statements are
 * repeated until f_validateconnection reports the connection valid.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;


[PBGroup("n_intdata_contractschedule", PBGroupType.Object, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
[SuppressMessage("ReSharper", "RedundantExtendsListEntry")]
[SuppressMessage("ReSharper", "RedundantNameQualifier")]
[SuppressMessage("ReSharper", "RedundantUsingDirective")]
[SuppressMessage("ReSharper", "RedundantCast")]
[SuppressMessage("ReSharper", "RedundantCommaInArrayInitializer")]
[SuppressMessage("ReSharper", "PartialTypeWithSinglePart")]
[SuppressMessage("ReSharper", "InconsistentNaming")]
[SuppressMessage("ReSharper", "RedundantThisQualifier")]
[SuppressMessage("ReSharper", "UnusedMember.Local")]
[SuppressMessage("ReSharper", "UnusedMember.Global")]
[SuppressMessage("ReSharper", "ClassWithVirtualMembersNeverInherited.Global")]
[SuppressMessage("ReSharper", "InconsistentlySynchronizedField")]
partial class c__n_intdata_contractschedule : c__n_internaldataobj_detail
{
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBLong load(PBLong id)
    { 
        // The id is passed as a string in a one-element array bounded 1 to 1, converted to the
        // generic argument list the retrieve wrapper expects.
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data,(PBUnboundedAnyArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1,1},false),new PBString[]{(PBSystemFunctions.String(id))}).ToUnbounded(typeof(PBAny)));
	}

    /// <summary>
    /// Returns -1 when no row is current, -2 when the schedule id is null, -3 for a null or blank
    /// status code, and -4 when the lookup yields no code. It returns -100 when linked schedules
    /// block reactivation; otherwise it returns the result of save.
    /// </summary>
    [PBFunction("changestatus", new[] {"string"}, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBLong changestatus(PBString statuscode)
    {
        PBString ls_statuscode = PBString.DefaultValue; PBString ls_oldstatuscode = PBString.DefaultValue;
        PBString ls_statusflag;
        PBLong ll_scheduleid;
        PBLong ll_row;
        PBDateTime ld_startdate;
        PBDateTime ld_actualenddate = PBDateTime.DefaultValue;
        c__n_ds lds_overlap = null;
        PBInt li_overlapvalue;

        //If no row active
        ll_row = this.ids_data.GetRow();
        if(ll_row < 1)
        	return -1;

        //get the scheduleid
        ll_scheduleid = (PBLong) this.ids_data.GetItemNumber(1,"contractschedule_scheduleid");
        if(PBSystemFunctions.IsNull(ll_scheduleid))
        	return -2;

        //If given no statuscode, error	
        if(PBSystemFunctions.IsNull(statuscode) || PBSystemFunctions.Trim(statuscode) == "")
        	return -3;
        
        do
		{
				// Despite its name, ls_oldstatuscode receives upper(statusflag) of the requested
				// status, while ls_statuscode receives the code itself. The select is repeated
				// until f_validateconnection accepts the transaction of ids_data.
				IPBValue[] statusvalues = new IPBValue[]{ls_statuscode, ls_oldstatuscode};
				DBStatement statusselect = new DBStatement(
					new DBStatement(new string[]{"select statuscode,upper (statusflag) from dba.contractschedulestatus    where statuscode = ", "    "}, new IPBValue[]{statuscode}),
					new DBOutputVarInfo[]{new DBOutputVarInfo(false), new DBOutputVarInfo(false)});
				PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, statusselect, new IPBValue[]{statuscode}, statusvalues, new PBDataType[]{PBDataType.PBString,PBDataType.PBString}, (PBTransaction)this.io_transactionobject);
				ls_statuscode = (PBString)statusvalues[0];
				ls_oldstatuscode = (PBString)statusvalues[1];
        }while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
        

		//If the statuscode was not found in the status table, error
        if(PBSystemFunctions.IsNull(ls_statuscode) || PBSystemFunctions.Trim(ls_statuscode) == "")
        	return -4;

        
		// This is the flag currently on the row, uppercased. It is compared below with the flag of
		// the requested status.
		ls_statusflag = PBSystemFunctions.Upper(this.ids_data.GetItemString(1,"contractschedulestatus_statusflag"));
		if(PBSystemFunctions.IsNull(ls_statusflag)) ls_statusflag = "A";	//if nothing set for this new one, assume active


		//if the row is currently not available, and the new status is available
        if(ls_statusflag != "A" && ls_oldstatuscode == "A")
        {
            
            // Reactivation path, taken when the current flag is anything other than A and the new
            // flag is A. A temporary datastore retrieves the schedules linked to this scheduleid.
            lds_overlap = (c__n_ds)this.CreateInstance(typeof(c__n_ds), new object[]{});
            lds_overlap.DataObject = "d_list_contractschedule_overlinked";
            lds_overlap.of_settransobject(this.io_transactionobject);
            //now check for any scheduled existings this one is linked to
            li_overlapvalue = of_saferetrieve_1_1875022546_1583897533(lds_overlap,(PBUnboundedAnyArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1,1},false),new PBString[]{(PBSystemFunctions.String(ll_scheduleid))}).ToUnbounded(typeof(PBAny)));
            // Any linked row stops the change before the row is touched. A result below 1 lets the
            // change go ahead.
            if(li_overlapvalue >= 1)
            	return -100;


            this.setitem(1,"contractschedule_statuscode",PBSystemFunctions.Upper(statuscode));
            
            // A reactivated schedule has its actual end date cleared to null before saving.
            ld_actualenddate.SetNull();
            this.setitemdatetime(1,"contractschedule_actualenddate",ld_actualenddate);
            
            return this.save(true);

        }
        else
        {	//otherwise, possible date adjustments are needed

        	// Every other combination of flags arrives here, and the status code is stored
        	// uppercased as in the other branch.
        	this.setitem(1,"contractschedule_statuscode",PBSystemFunctions.Upper(statuscode));
            

            // Suppose the current flag is A and the new flag is X. A missing actual end date is
            // then set to today, but only when a start date exists, and an existing end date is
            // kept. When the new flag is A, only the status code changes.
            if(ls_oldstatuscode != "A")
            {
	            ld_startdate = this.getitemdatetime(1,"contractschedule_startdate");
	            ld_actualenddate = this.getitemdatetime(1,"contractschedule_actualenddate");
	            if(PBSystemFunctions.IsNull(ld_actualenddate) && !PBSystemFunctions.IsNull(ld_startdate))
	            {
	            	ld_actualenddate = PBSystemFunctions.DateTime(PBSystemFunctions.Today());
		            this.setitemdatetime(1,"contractschedule_actualenddate",ld_actualenddate);
	            }
            }
            
            
            return this.save(true);
        }
	}

    [PBFunction("save", new[] {"boolean"}, PBModifier.Public, PBFunctionType.Event)]
    public override PBInt save(PBBoolean autocommit)
    {
        PBInt rtn = 0;
        PBLong ll_scheduleid;
        PBDWItemStatusValue ll_savetheitemstatus;
		
		// The caller's flag is overwritten, so the ancestor always saves with true.
		autocommit = true;
		// Captured before base.save so the insert check below sees the row's status as it was when
		// save was called.
		ll_savetheitemstatus = this.ids_data.GetItemStatus(1,0,new PBDWBufferValue(PBDWBuffer.Primary));
				
		
		//This is the base 'save' method, to actually save the records
		rtn = base.save(autocommit);
		// Zero rows or several rows force -1, which skips both follow-up writes.
		if(this.rowcount() != 1)
		{
			rtn = -1;		//something has gone wrong with it! Catch it in child function
		}
		
		//If all's well, post-save process
		if(rtn >= 0)
		{
			//Get the record's ID, for the xtra save check
			ll_scheduleid = PBSystemFunctions.Long(this.getitem(1,"contractschedule_scheduleid"));

			
			// Only a newly inserted (NewModified) row gets the xtra insert. ON EXISTING SKIP
			// leaves a row already holding that scheduleid as it is.
			if(ll_savetheitemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified))
			{
			//if this row has been inserted (not updated) then perform XTRA table insert if necessary ----------------------------------------------------------
			PBSQL.Insert(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
				new DBStatement(new string[]{"insert INTO dba.contractschedule_xtra (scheduleid)ON EXISTING SKIP VALUES (", ")"}, new IPBValue[]{ll_scheduleid}),
				new IPBValue[]{ll_scheduleid},(PBTransaction)ids_data.itr_object);
			}

			//now set the deliverylocation record's assigned schedule if its mainaddressid is this location set
			do
			{
					// Runs after every successful save, whether insert or update. Delivery
					// locations joined to this schedule on mainaddressid = locationid get its
					// scheduleid. The statement repeats until f_validateconnection accepts the
					// connection.
					PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
						new DBStatement(new string[]{"update dba.deliverylocations join dba.contractschedule on mainaddressid = locationid set deliverylocations.scheduleid = contractschedule.scheduleid    WHERE contractschedule.scheduleid = ", " "}, new IPBValue[]{ll_scheduleid}),
						new IPBValue[]{ll_scheduleid},(PBTransaction)this.io_transactionobject);
			}while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
			

		}

      	return rtn;
    }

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
        PBLong rtn = PBLong.DefaultValue;
		
		//Call our ancestor
        base.constructor();

        // The DataObject below is built from the table name, giving d_detail_contractschedule.
        is_maintablename = "contractschedule";
        is_primarykeyfield = "scheduleid";

        //set-up the datastore
        this.ids_data.DataObject = "d_detail_" + is_maintablename;

        return rtn;
    }

	/// <summary>
	/// Copies the arguments into a new unbounded any array and returns the datastore's safe
	/// retrieve result. load uses it for ids_data, and changestatus uses it for the temporary
	/// overlap datastore.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
			PBArray retrievearguments_a = (PBArray) new PBUnboundedAnyArray();
  			retrievearguments_a.AssignFrom(args);
  			PBInt rtn = this__object.of_saferetrieve_1_1875022546(retrievearguments_a);



		return rtn;
	}

    public c__n_intdata_contractschedule()
    {
        _init();
    }

    /// <summary>
    /// An unbounded any array is unpacked into a new instance, or null when nothing loads. Any
    /// other value is cast directly and throws if it is of another type.
    /// </summary>
    public static explicit operator c__n_intdata_contractschedule(PBAny v)
    {
        PBUnboundedAnyArray values = v.Value as PBUnboundedAnyArray;
        if(values != null)
        {
            c__n_intdata_contractschedule result = new c__n_intdata_contractschedule();
            return result.FromUnboundedAnyArray(values) > 0 ? result : null;
        }
        return (c__n_intdata_contractschedule)v.Value;
    }
}
