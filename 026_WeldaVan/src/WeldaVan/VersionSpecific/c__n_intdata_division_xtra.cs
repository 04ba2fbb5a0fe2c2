/*
 * Handles the single division_xtra row that belongs to a division. load retrieves the row by
 * division number. When none exists but the parent division row does, load creates a local row
 * holding that number and reports 1, so callers still see a row. overrideinsert writes the key
 * straight to the table with an SQL insert instead of the datastore's normal insert. It then
 * resets the key column's status so the later commit handles the rest.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Inet;
using Sybase.PowerBuilder.RichTextEdit;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

	[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_division_xtra", Sybase.PowerBuilder.PBGroupType.ExpressionService, "", "PL\\intnlOBJ.PBL", null, "dotnetxmlapi")]
	[PBFieldInfoCollectionAttribute(new object[] {"is_maintablename", "company_xtra", typeof (Sybase.PowerBuilder.PBString)})]
	class c__n_intdata_division_xtra : c__n_internaldataobj_detail_xtra
	{
		[PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong id)
		{
			Sybase.PowerBuilder.PBLong l_ret;
			Sybase.PowerBuilder.PBInt li_rowcount;
			//
			li_rowcount = PBInt.DefaultValue;
			// override load trigger event
			// uses the row number to determine if the row exists
			clearselectcriteria();
			// division number as selection criteria
			addselectcriteria("divno", Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)id), 1);
			// A result of 0 means no division_xtra row exists yet for this number.
			l_ret = (Sybase.PowerBuilder.PBLong)ids_data.of_saferetrieve();
			//
			if (l_ret == 0)
			{
				// check if the parent exists, as the child wont be added if the parent doesnt exist and nothing can be done about it
				do
				{
					IPBValue[] lo_into = new IPBValue[] { li_rowcount };
					// The count query is repeated until the connection check returns true; the id
					// is bound as the one parameter, and the count is read back from the first
					// slot of the into-array.
					PBSQL.Select(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new String[] {"select count (*) from dba.division where divno = " , "    " },new IPBValue[] { id }), new DBOutputVarInfo[] { new DBOutputVarInfo(false) }), new IPBValue[] { id }, lo_into, new PBDataType[] {PBDataType.PBLong}, ids_data.itr_object );
					li_rowcount = (Sybase.PowerBuilder.PBInt)lo_into[0];
				}
				while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
				// If the parent division does not exist, l_ret stays 0 and no row is created.
				if (li_rowcount > (int)0)
				{
					this.@new();
					((Sybase.PowerBuilder.PBExtObject)this.ids_data.Object)[new Sybase.PowerBuilder.PBString("division_xtra_divno"), new Sybase.PowerBuilder.PBUInt(1), new Sybase.PowerBuilder.PBUnboundedLongArray(new Sybase.PowerBuilder.PBLong[] { new Sybase.PowerBuilder.PBLong(1) })] = (Sybase.PowerBuilder.PBAny)id;
					// The key column was just set, and resetting the row status to NotModified
					// records that the row has no edits yet.
					ids_data.SetItemStatus(1, 0, Sybase.PowerBuilder.PBDWBuffer.Primary, Sybase.PowerBuilder.PBDWItemStatus.NotModified );
					l_ret = new Sybase.PowerBuilder.PBLong(1);
				}
			}
			return l_ret;
		}
		[PBFunctionAttribute("overrideinsert", new string[] {}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public override Sybase.PowerBuilder.PBLong overrideinsert()
		{
			Sybase.PowerBuilder.PBLong l_ret;
			Sybase.PowerBuilder.PBLong l_fringebenefitid;
			Sybase.PowerBuilder.PBString ls_pkfield;
			//
			ls_pkfield=("division_xtra_divno");
			// The key comes from row 1, the only row this object works with.
			l_fringebenefitid = (Sybase.PowerBuilder.PBLong)this.ids_data.GetItemNumber(1, ls_pkfield);
			// Needed to allow the PK to be save back into the related table
			// insert update needed as id is not identity on the database
			do
			{
				// The insert is retried until the connection check returns true, and the SQLCode
				// from the last attempt decides success.
				Sybase.PowerBuilder.DB.PBSQL.Insert(((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new String[] {"insert INTO \"dba\".\"division_xtra\" (\"divno\")" + "VALUES ("  , ")" },new IPBValue[] { (Sybase.PowerBuilder.PBLong) l_fringebenefitid}), new IPBValue[] {(Sybase.PowerBuilder.PBLong) l_fringebenefitid}, ids_data.itr_object );
			}
			while (!c__f_validateconnection.f_validateconnection(ids_data.itr_object));
			l_ret = ids_data.itr_object.SQLCode;
			if (l_ret != 0)
			{
				// A nonzero SQLCode is passed to the datastore's dberror for row 1 of the primary
				// buffer, and -1 is returned.
				ids_data.dberror(ids_data.itr_object.SQLCode, ids_data.itr_object.SQLErrText, "", Sybase.PowerBuilder.PBDWBuffer.Primary, 1 );
				return new Sybase.PowerBuilder.PBLong(-1);
			}
			else
			{
				// set update flags back to default to tell the nvo to save later in this the of_commit function
				l_ret = (Sybase.PowerBuilder.PBLong)ids_data.SetItemStatus(1, ls_pkfield, Sybase.PowerBuilder.PBDWBuffer.Primary, Sybase.PowerBuilder.PBDWItemStatus.NotModified);
			}
			// On success the SetItemStatus result is returned.
			return l_ret;
		}
		[PBEventAttribute("constructor"), PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.autocreate)]
		public override Sybase.PowerBuilder.PBLong constructor()
		{
			Sybase.PowerBuilder.PBLong l_ret;
			//
			base.constructor();
			is_maintablename = "division_xtra";
			return new Sybase.PowerBuilder.PBLong(0);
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
		//***********************************************
		//		CASTING OPERATORS
		//***********************************************
		public c__n_intdata_division_xtra() {_init();}
		public static explicit operator c__n_intdata_division_xtra(Sybase.PowerBuilder.PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray combinedArgsArray = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_division_xtra ret = new c__n_intdata_division_xtra();
				if( ret.FromUnboundedAnyArray(combinedArgsArray) > 0)
					return ret;
				else
					return null;
			}
			else
				return (c__n_intdata_division_xtra) v.Value;
		}
	}

