/*
 * Gives access to the extra record of a contract schedule, keyed by scheduleid. load retrieves
 * that record through select criteria. When no record exists yet but the parent schedule does,
 * load creates a row in memory that carries the key and clears its modified flag. The constructor
 * sets the table name to contractschedule_xtra after the ancestor constructor runs, and load
 * builds its column name from that value.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;


[PBGroup("n_intdata_contractschedule_xtra", PBGroupType.Object, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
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
[PBFieldInfoCollection(new object[]{"is_maintablename","quote_xtra",typeof(PBString)})]
partial class c__n_intdata_contractschedule_xtra : c__n_internaldataobj_detail_xtra
{
    [PBFunction("load", new[] {"long"}, PBModifier.Public, PBFunctionType.Event)]
    public override PBLong load(PBLong id)
    {
        PBString ls_scheduleid;
        PBLong ll_rows;
        PBInt li_count = PBInt.DefaultValue;
        
        // Clearing first stops criteria from an earlier load from narrowing this retrieve.
        this.clearselectcriteria();
            
        ls_scheduleid = "scheduleid";
        //reset the scheduleid (instead of being setfilter()'ed until the save has finished
        this.addselectcriteria(ls_scheduleid, PBSystemFunctions.String(id), 1);

        //now try and get the existing record
        ll_rows = (PBLong) this.ids_data.of_saferetrieve();
        // Only an empty result leads on; a negative result from the retrieve is returned as it is.
        if(ll_rows == 0)
        {
            do
			{
					// Counts the parent schedules with this id. The select repeats until
					// f_validateconnection accepts the connection.
					IPBValue[] countvalues = new IPBValue[]{li_count};
					DBStatement countselect = new DBStatement(
						new DBStatement(new string[]{"select count (*) from dba.contractschedule where scheduleid = ", "    "}, new IPBValue[]{id}),
						new DBOutputVarInfo[]{new DBOutputVarInfo(false)});
					PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, countselect, new IPBValue[]{id}, countvalues, new PBDataType[]{PBDataType.PBInt}, (PBTransaction)this.ids_data.itr_object);
					li_count = (PBInt)countvalues[0];
			}while(!c__f_validateconnection.f_validateconnection(this.ids_data.itr_object));
            // A row is created only when the parent schedule exists; with a count of 0, load
            // returns 0.
            if(li_count > 0)
            {
            	//not existing, so insert a row
                this.@new();
                // With the constructor's table name, the column is
                // contractschedule_xtra_scheduleid, so id 42 is stored as "42".
                this.setitem(1,is_maintablename + "_" + ls_scheduleid,PBSystemFunctions.String(id));
                // Setting row 1 to NotModified removes the modified flag left by setitem, so
                // assigning the key alone is not treated as an edit.
                this.ids_data.SetItemStatus(1,0,new PBDWBufferValue(PBDWBuffer.Primary),new PBDWItemStatusValue(PBDWItemStatus.NotModified));
                // Reported as one row loaded, so callers handle the new row like a retrieved one.
                ll_rows = 1;
            }
        }

        return ll_rows;
	}

    [PBEventToken(PBEventTokens.Constructor)]
    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        PBLong rtn = PBLong.DefaultValue;
		
		//Call our ancestor
        base.constructor();

        is_maintablename = "contractschedule_xtra";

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

    public c__n_intdata_contractschedule_xtra()
    {
        _init();
    }

    public static explicit operator c__n_intdata_contractschedule_xtra(PBAny v)
    {
        PBUnboundedAnyArray values = v.Value as PBUnboundedAnyArray;
        if(values != null)
        {
            c__n_intdata_contractschedule_xtra result = new c__n_intdata_contractschedule_xtra();
            return result.FromUnboundedAnyArray(values) > 0 ? result : null;
        }
        return (c__n_intdata_contractschedule_xtra)v.Value;
    }
}
