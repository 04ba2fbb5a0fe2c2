/*
 * Extends a detail data object for the document_xtra table, keyed by documentno. load retrieves
 * the xtra row for a document. When there is no xtra row but the document exists in dba.document,
 * load adds a fresh row holding the number so the caller still gets one row. overrideinsert writes
 * that number into document_xtra with its own INSERT and passes any nonzero SQLCode to
 * ids_data.dberror. Both methods rerun their SQL until f_validateconnection accepts
 * ids_data.itr_object, and both work on row 1, so they expect a single loaded document.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_document_xtra", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
[global::Sybase.PowerBuilder.PBFieldInfoCollectionAttribute(new object[3]
{
    "is_maintablename",
    "quote_xtra",
    typeof(global::Sybase.PowerBuilder.PBString)
})]
internal class c__n_intdata_document_xtra : c__n_internaldataobj_detail_xtra
{
	// Returns the retrieve result when it is not 0. It returns 1 when a document with this number
	// exists but has no xtra row yet, and 0 when neither is found. Example: id 42 retrieves 0 rows
	// and the count query finds 1 document, so a row with document_xtra_documentno 42 is added and
	// 1 is returned.
	[PBFunctionAttribute("load", new string[] { "long" }, (PBModifier)0, (PBFunctionType)4)]
	public override PBLong load(global::Sybase.PowerBuilder.PBLong id)
	{
		global::Sybase.PowerBuilder.PBLong result = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBInt count = global::Sybase.PowerBuilder.PBInt.DefaultValue;
		// Criteria left from an earlier load are cleared first, so only the documentno filter
		// applies to this retrieve.
		clearselectcriteria();
		addselectcriteria((global::Sybase.PowerBuilder.PBString)"documentno", PBSystemFunctions.String((PBAny)id), new global::Sybase.PowerBuilder.PBInt(1));
		result = (global::Sybase.PowerBuilder.PBLong)ids_data.of_saferetrieve();
		if (result == new global::Sybase.PowerBuilder.PBInt(0))
		{
			// The count query is rerun for as long as f_validateconnection returns false for the
			// transaction; the loop has no other exit.
			do
			{
				IPBValue[] output_variable_list = new IPBValue[1]
				{
					count
				};
				nint rTThis = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
				string[] fragments = new string[2]
				{
					"select count (*) from dba.document where documentno = ",
					"    "
				};
				DBStatement stmt = new DBStatement(fragments, new IPBValue[1]
				{
					id
				});
				DBStatement dBStatement = new DBStatement(stmt, new DBOutputVarInfo[1]
				{
					new DBOutputVarInfo(false)
				});
				IPBValue[] input_variable_list = new IPBValue[1]
				{
					id
				};
				global::Sybase.PowerBuilder.PBDataType[] output_variable_datatypes = new global::Sybase.PowerBuilder.PBDataType[1]
				{
					(global::Sybase.PowerBuilder.PBDataType)7
				};
				PBSQL.Select(rTThis, dBStatement, input_variable_list, output_variable_list, output_variable_datatypes, ids_data.itr_object);
				// Select fills output_variable_list rather than count itself, so the value has to
				// be copied back from element 0.
				count = (global::Sybase.PowerBuilder.PBInt)output_variable_list[0];
			}
			while (!global::c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			// A count of 0 leaves result at 0, so no row is created for a number that is not in
			// dba.document.
			if (count > new global::Sybase.PowerBuilder.PBInt(0))
			{
				// The added row is the only row after an empty retrieve, which is why the column
				// is set on row 1.
				@new();
				((PBExtObject)ids_data.Object)[(global::Sybase.PowerBuilder.PBString)"document_xtra_documentno", new global::Sybase.PowerBuilder.PBUInt((ushort)1), new PBUnboundedLongArray(new global::Sybase.PowerBuilder.PBLong[1]
				{
					new global::Sybase.PowerBuilder.PBLong(1)
				})] = (PBAny)id;
				// Passing column 0 sets the status of row 1 as a whole rather than of one column.
				ids_data.SetItemStatus(new global::Sybase.PowerBuilder.PBInt(1), new global::Sybase.PowerBuilder.PBInt(0), new PBDWBufferValue((PBDWBuffer)0), new PBDWItemStatusValue((PBDWItemStatus)0));
				result = new global::Sybase.PowerBuilder.PBInt(1);
			}
		}
		return result;
	}

	// Inserts the document number held in row 1 as a new document_xtra row; only documentno is
	// written by this statement. It returns -1 on any nonzero SQLCode, including 100, after
	// handing the code and text to ids_data.dberror. On success it returns what SetItemStatus
	// gives for that column.
	[PBFunctionAttribute("overrideinsert", new string[] { }, (PBModifier)0, (PBFunctionType)4)]
	public override PBLong overrideinsert()
	{
		global::Sybase.PowerBuilder.PBLong result = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBLong documentno = global::Sybase.PowerBuilder.PBLong.DefaultValue;
		global::Sybase.PowerBuilder.PBString columnname = global::Sybase.PowerBuilder.PBString.DefaultValue;
		columnname = (global::Sybase.PowerBuilder.PBString)"document_xtra_documentno";
		documentno = (global::Sybase.PowerBuilder.PBLong)ids_data.GetItemNumber(new global::Sybase.PowerBuilder.PBInt(1), columnname);
		do
		{
			nint rTThis = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession.RTThis;
			string[] fragments = new string[2]
			{
				"insert INTO \"dba\".\"document_xtra\" (\"documentno\")VALUES (",
				")"
			};
			DBStatement stmt = new DBStatement(fragments, new IPBValue[1]
			{
				documentno
			});
			PBSQL.Insert(rTThis, stmt, new IPBValue[1]
			{
				documentno
			}, ids_data.itr_object);
		}
		while (!global::c__f_validateconnection.f_validateconnection(ids_data.itr_object));
		result = ids_data.itr_object.SQLCode;
		if (result != new global::Sybase.PowerBuilder.PBInt(0))
		{
			ids_data.dberror(ids_data.itr_object.SQLCode, ids_data.itr_object.SQLErrText, (global::Sybase.PowerBuilder.PBString)"", new PBDWBufferValue((PBDWBuffer)0), new global::Sybase.PowerBuilder.PBInt(1));
			return new global::Sybase.PowerBuilder.PBInt(-1);
		}
		// The column's status is changed only after a successful INSERT, so a failed insert leaves
		// it as it was.
		result = (global::Sybase.PowerBuilder.PBLong)ids_data.SetItemStatus(new global::Sybase.PowerBuilder.PBInt(1), columnname, new PBDWBufferValue((PBDWBuffer)0), new PBDWItemStatusValue((PBDWItemStatus)0));
		return result;
	}

	[PBEventTokenAttribute((PBEventTokens)76)]
	[PBEventAttribute("constructor")]
	public override PBLong constructor()
	{
		// base.constructor runs first, so any value the base assigns to is_maintablename is
		// overwritten below.
		base.constructor();
		is_maintablename = (global::Sybase.PowerBuilder.PBString)"document_xtra";
		return new global::Sybase.PowerBuilder.PBLong(0);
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

	public c__n_intdata_document_xtra()
	{
		_init();
	}

	// A PBAny holding an unbounded any array becomes a new instance filled from it, or null when
	// FromUnboundedAnyArray reports 0 or less; any other value is cast directly.
	public static explicit operator c__n_intdata_document_xtra(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			c__n_intdata_document_xtra instance = new c__n_intdata_document_xtra();
			if (instance.FromUnboundedAnyArray((PBUnboundedAnyArray)v.Value) > 0)
			{
				return instance;
			}
			return null;
		}
		return (c__n_intdata_document_xtra)v.Value;
	}
}
