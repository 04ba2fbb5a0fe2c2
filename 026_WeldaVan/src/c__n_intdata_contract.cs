/*
 * Loads and saves one contract record through the inherited datastore ids_data, and when a new
 * contract is saved for the first time it also adds that contract's row in dba.contract_xtra. The
 * constructor sets the table name, the key field and the DataObject, so load and save rely on it
 * having run. save passes the write to the ancestor and then checks that exactly one row is held.
 * It uses the row status captured before the write to decide whether the extra insert is needed.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;


[PBGroup("n_intdata_contract", PBGroupType.Object, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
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
partial class c__n_intdata_contract : c__n_internaldataobj_detail
{
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Event)]
    public virtual PBLong load(PBLong id)
    { 
        // The id becomes a string in a one-element array bounded 1 to 1. That array is converted
        // to an unbounded any array because the retrieve wrapper takes a generic argument list,
        // and the result is widened to PBLong.
        return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data,(PBUnboundedAnyArray)new PBBoundedStringArray(new PBArray.ArrayBounds(new int[]{1,1},false),new PBString[]{(PBSystemFunctions.String(id))}).ToUnbounded(typeof(PBAny)));
	}

    [PBFunction("save", new[] {"boolean"}, PBModifier.Public, PBFunctionType.Event)]
    public override PBInt save(PBBoolean autocommit)
    {
        PBInt rtn = 0;
        PBLong ll_contractid;
        PBDWItemStatusValue ll_savetheitemstatus;
		
		// The caller's flag is overwritten, so the ancestor save always receives true.
		autocommit = true;

		// Captured before base.save so the insert check below sees the row's status as it was when
		// save was called.
		ll_savetheitemstatus = this.ids_data.GetItemStatus(1,0,new PBDWBufferValue(PBDWBuffer.Primary));
		
		//This is the base 'save' method, to actually save the records
		rtn = base.save(autocommit);
		// Zero rows or several rows turn any ancestor result into -1, which also skips the
		// post-save work.
		if(this.rowcount() != 1)
		{
			rtn = -1;		//something has gone wrong with it! Catch it in child function
		}
		
		//If all's well, post-save process
		if(rtn >= 0)
		{
			//Get the record's ID, for the xtra save check
			ll_contractid = PBSystemFunctions.Long(this.getitem(1,"contract_contractid"));
			
			// Only a NewModified row, meaning a newly inserted one, triggers the xtra insert. ON
			// EXISTING SKIP leaves a row already holding that contractid untouched.
			if(ll_savetheitemstatus == new PBDWItemStatusValue(PBDWItemStatus.NewModified))
			{
			//if this row has been inserted (not updated) then perform XTRA table insert if necessary ----------------------------------------------------------
			PBSQL.Insert(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
				new DBStatement(new string[]{"insert INTO dba.contract_xtra (contractid)ON EXISTING SKIP VALUES (", ")"}, new IPBValue[]{ll_contractid}),
				new IPBValue[]{ll_contractid},(PBTransaction)ids_data.itr_object);
			}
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

        // The DataObject name below is built from the table name, giving d_detail_contract.
        is_maintablename = "contract";
        is_primarykeyfield = "contractid";

        //set-up the datastore
        this.ids_data.DataObject = "d_detail_" + is_maintablename;

        return rtn;
    }

	/// <summary>
	/// Copies the caller's arguments into a new unbounded any array and returns the datastore's
	/// safe retrieve result unchanged.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
			PBArray retrievearguments_a = (PBArray) new PBUnboundedAnyArray();
  			retrievearguments_a.AssignFrom(args);
  			PBInt rtn = this__object.of_saferetrieve_1_1875022546(retrievearguments_a);



		return rtn;
	}

    public c__n_intdata_contract()
    {
        _init();
    }

    /// <summary>
    /// An unbounded any array is unpacked into a new instance, and the result is null when
    /// FromUnboundedAnyArray reports nothing loaded. Any other value is cast directly, which throws
    /// if it is of another type.
    /// </summary>
    public static explicit operator c__n_intdata_contract(PBAny v)
    {
        PBUnboundedAnyArray values = v.Value as PBUnboundedAnyArray;
        if(values != null)
        {
            c__n_intdata_contract result = new c__n_intdata_contract();
            return result.FromUnboundedAnyArray(values) > 0 ? result : null;
        }
        return (c__n_intdata_contract)v.Value;
    }
}
