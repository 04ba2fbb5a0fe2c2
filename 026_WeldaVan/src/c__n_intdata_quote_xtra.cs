/*
 * Loads and inserts the one-row quote_xtra record tied to a quote number, through the datastore
 * ids_data and its transaction itr_object. load retrieves by quoteno. When nothing comes back but
 * the quote header exists, it fills an unsaved row so callers still get a record. overrideinsert
 * then writes that row's quoteno to the table. Each raw SQL call is repeated until
 * f_validateconnection accepts the transaction.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroupAttribute("n_intdata_quote_xtra", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[PBFieldInfoCollectionAttribute(new object[] {"is_maintablename", "quote_xtra", typeof(PBString)})]
internal class c__n_intdata_quote_xtra : c__n_internaldataobj_detail_xtra
{
	[PBFunction("load", new string[] {"long"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public override PBLong load(PBLong id)
	{
		PBLong li_result = PBLong.DefaultValue;
		PBInt li_test = PBInt.DefaultValue;
		clearselectcriteria();
		// The criteria are cleared first so that criteria from an earlier call are not combined
		// with this one; the id is passed as text.
		addselectcriteria(new PBString("quoteno"), PBSystemFunctions.String(id), 1);
		li_result = ids_data.of_saferetrieve();
		// Zero rows means quotehdr is checked before a row is built, so no extra record is made
		// for a quote with no header. Example: id 500 with no quote_xtra row but one header row
		// gives li_test 1, and the method returns 1.
		if (li_result == 0)
		{
			do
			{
				IPBValue[] parms = new IPBValue[1]{li_test};
				DBStatement statement = new DBStatement(new DBStatement(new []{"select count (*) from dba.quotehdr where quoteno = ", "    "}, new IPBValue[1]{id}), new DBOutputVarInfo[1]{new DBOutputVarInfo(false)});
				PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, statement, new IPBValue[1]{id}, parms, new PBDataType[1]{PBDataType.Integer}, ids_data.itr_object);
				li_test = (PBInt)parms[0];
			} while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			if (li_test > 0)
			{
				@new();
				((PBExtObject)ids_data.Object)[new PBString("quote_xtra_quoteno"), new PBUInt(1), new PBUnboundedLongArray(new PBLong[1]{new PBLong(1)})] = (PBAny)id;
				// Row 1 holds the id but is marked NotModified, so the built row does not show as
				// a pending edit.
				ids_data.SetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
				li_result = 1;
			}
		}
		return li_result;
	}

	[PBFunction("overrideinsert", new string[] {}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public override PBLong overrideinsert()
	{
		PBLong li_result = PBLong.DefaultValue;
		PBLong ll_quoteno = PBLong.DefaultValue;
		PBString ls_colname = PBString.DefaultValue;
		ls_colname = "quote_xtra_quoteno";
		ll_quoteno = (PBLong)ids_data.GetItemNumber(1, ls_colname);
		do
		{
			PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new []{"insert INTO \"dba\".\"quote_xtra\" (\"quoteno\")VALUES (", ")"}, new IPBValue[1]{ll_quoteno}), new IPBValue[1]{ll_quoteno}, ids_data.itr_object);
		} while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		// SQLCode is read after the retry loop, so it reflects the last attempt. A non-zero code
		// goes to dberror for row 1 in the primary buffer, and the method returns -1.
		li_result = ids_data.itr_object.SQLCode;
		if (li_result != 0)
		{
			ids_data.dberror(ids_data.itr_object.SQLCode, ids_data.itr_object.SQLErrText, "", new PBDWBufferValue(PBDWBuffer.Primary), 1);
			return -1;
		}
		else
		{
			// On success the quoteno column is reset to NotModified, so the value just inserted is
			// not treated as a pending change. The SetItemStatus result is returned.
			li_result = ids_data.SetItemStatus(1, ls_colname, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
		}
		return li_result;
	}

	[PBEventAttribute("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		is_maintablename = "quote_xtra";
		return 0;
	}
	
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
	
	public c__n_intdata_quote_xtra()
	{ 
		_init();
	}

	// An unbounded any array is unpacked into a new instance, giving null when
	// FromUnboundedAnyArray returns 0 or less. Any other value is cast directly.
	public static explicit operator c__n_intdata_quote_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			var nv = new c__n_intdata_quote_xtra();
			if (nv.FromUnboundedAnyArray(arr) > 0)
			{
				return nv;
			}
			else
			{
				return null;
			}
		}
		else
		{
			return (c__n_intdata_quote_xtra)v.Value;
		}
	}
}
