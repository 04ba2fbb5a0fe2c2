	/*
	 * Manages one company row through the d_detail_company datastore. load retrieves by company id
	 * through a helper that copies the arguments into an any array. setprimarykey fills
	 * company_compno from the application's autoincrement counter, or nulls it. save always
	 * commits, fails unless exactly one row remains, and after saving a new company adds a
	 * matching company_xtra row. The insert skips that row if it already exists.
	 */
	using System;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using Sybase.PowerBuilder;
	using Sybase.PowerBuilder.Win;
	using Sybase.PowerBuilder.Interop;
	using Sybase.PowerBuilder.WinWebDataWindowCommon;
	
	[PBGroup("n_intdata_company", PBGroupType.DATAOBJECT, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal class c__n_intdata_company : c__n_internaldataobj_detail
	{
		[PBFunction("load", new string[] {"long"}, PBModifier.PUBLIC, PBFunctionType.USEREVENT)]
		public virtual Sybase.PowerBuilder.PBLong load(Sybase.PowerBuilder.PBLong companyid)
		{
			// The id is wrapped in a one-element string array with bounds 1 to 1, so companyid 7
			// gives {"7"}, and that array is made unbounded for the retrieve.
			return (Sybase.PowerBuilder.PBLong)this.of_saferetrieve_1_1875022546_1583897533(this.ids_data, new Sybase.PowerBuilder.PBBoundedStringArray(new Sybase.PowerBuilder.PBArray.ArrayBounds(new int[] {1, 1}, false), new Sybase.PowerBuilder.PBString[] {Sybase.PowerBuilder.PBSystemFunctions.String(companyid)}).ToUnbounded(typeof (Sybase.PowerBuilder.PBAny)));
		}
		
		[PBFunction("setprimarykey", new string[] {"boolean"}, PBModifier.PROTECTED, PBFunctionType.USEREVENT)]
		public override Sybase.PowerBuilder.PBInt setprimarykey(Sybase.PowerBuilder.PBBoolean state)
		{
			c__n_autoincrement lnv_pre_increment;
			lnv_pre_increment = default(c__n_autoincrement);
			Sybase.PowerBuilder.PBLong l_autoincrement;
			l_autoincrement = Sybase.PowerBuilder.PBLong.DefaultValue;
			Sybase.PowerBuilder.PBLong l_rowcount;
			l_rowcount = Sybase.PowerBuilder.PBLong.DefaultValue;
			// Without a current row (GetRow below 1), nothing is set and 0 is returned.
			l_rowcount = this.ids_data.GetRow();
			if ((bool)(l_rowcount < new Sybase.PowerBuilder.PBInt(1)))
			{
				return new Sybase.PowerBuilder.PBInt(0);
			}
			if ((bool)state)
			{
				lnv_pre_increment = this.getappobj().getautoincrement();
				// The next key comes from the shared autoincrement object for table
				// is_maintablename, using the datastore's transaction passed by reference.
				l_autoincrement = lnv_pre_increment.of_increment_2_1438818035<c__n_tr>(ref this.ids_data.itr_object, this.is_maintablename);
			}
			else
			{
				// With state false the key is set to null, which clears compno.
				l_autoincrement = new Sybase.PowerBuilder.PBInt(0);
				l_autoincrement.SetNull();
			}
			((Sybase.PowerBuilder.PBExtObject)this.ids_data.Object)[new Sybase.PowerBuilder.PBString("company_compno"), new Sybase.PowerBuilder.PBUInt(1), new Sybase.PowerBuilder.PBUnboundedLongArray(new Sybase.PowerBuilder.PBLong[] {new Sybase.PowerBuilder.PBInt(1)})] = l_autoincrement;
			// The method returns -1 only when a key was requested and the counter gave null; a
			// deliberate clear still returns 1.
			if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull(l_autoincrement) & state))
			{
				return new Sybase.PowerBuilder.PBInt(- 1);
			}
			else
			{
				return new Sybase.PowerBuilder.PBInt(1);
			}
		}
		
		[PBFunction("save", new string[] {"boolean"}, PBModifier.PUBLIC, PBFunctionType.USEREVENT)]
		public override Sybase.PowerBuilder.PBInt save(Sybase.PowerBuilder.PBBoolean autocommit)
		{
			Sybase.PowerBuilder.PBInt l_success;
			l_success = Sybase.PowerBuilder.PBInt.DefaultValue;
			Sybase.PowerBuilder.PBLong l_compno;
			l_compno = Sybase.PowerBuilder.PBLong.DefaultValue;
			Sybase.PowerBuilder.PBDWItemStatusValue l_status;
			l_status = default(Sybase.PowerBuilder.PBDWItemStatusValue);
			// The caller's autocommit value is discarded, so the base save always runs with true.
			autocommit = new Sybase.PowerBuilder.PBBoolean(true);
			// Row status is captured before base.save, because the save can reset it. NewModified
			// here means the company is being inserted.
			l_status = this.ids_data.GetItemStatus(new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBInt(0), new Sybase.PowerBuilder.PBDWBufferValue(PBDWBuffer.PBED_PRIMARY));
			l_success = base.save(new Sybase.PowerBuilder.PBBoolean(true));
			// Any row count other than one forces -1, even after a successful base save, and this
			// also skips the company_xtra insert.
			if ((bool)(this.rowcount() != new Sybase.PowerBuilder.PBInt(1)))
			{
				l_success = new Sybase.PowerBuilder.PBInt(- 1);
			}
			if ((bool)(l_success >= new Sybase.PowerBuilder.PBInt(0)))
			{
				l_compno = Sybase.PowerBuilder.PBSystemFunctions.Long(this.getitem(new Sybase.PowerBuilder.PBInt(1), new Sybase.PowerBuilder.PBString("company_compno")));
				if ((bool)(l_status == new Sybase.PowerBuilder.PBDWItemStatusValue(PBDWItemStatus.NEWMODIFIED)))
				{
					// ON EXISTING SKIP leaves an existing company_xtra row in place. This insert's
					// SQLCode is not checked and does not affect l_success.
					Sybase.PowerBuilder.DB.PBSQL.Insert(
						((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis,
						new Sybase.PowerBuilder.DB.DBStatement(
							new string[] {"insert INTO dba.company_xtra (compno)ON EXISTING SKIP VALUES (", ")"},
							new Sybase.PowerBuilder.IPBValue[] {l_compno}),
						new Sybase.PowerBuilder.IPBValue[] {l_compno},
						this.ids_data.itr_object);
				}
			}
			return l_success;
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
		
		[PBEventToken(PBEventTokens.CREATE)]
		[PBEvent("constructor")]
		public override Sybase.PowerBuilder.PBLong constructor()
		{
			base.constructor();
			// This fixes the datastore layout that load and save work on.
			this.ids_data.DataObject = new Sybase.PowerBuilder.PBString("d_detail_company");
			this.is_maintablename = new Sybase.PowerBuilder.PBString("company");
			return new Sybase.PowerBuilder.PBInt(0);
		}
		
		/// <summary>
		/// args is copied into a fresh unbounded any array, and the retrieve runs on the datastore
		/// passed as this__object.
		/// </summary>
		public Sybase.PowerBuilder.PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, Sybase.PowerBuilder.PBArray args)
		{
			Sybase.PowerBuilder.PBArray l_args;
			l_args = new Sybase.PowerBuilder.PBUnboundedAnyArray();
			l_args.AssignFrom(args);
			return this__object.of_saferetrieve_1_1875022546(l_args);
		}
		
		public c__n_intdata_company()
		{
			this._init();
		}
		
		/// <summary>
		/// An unbounded any array produces a new instance filled by FromUnboundedAnyArray, or null
		/// when that returns zero or less. Any other value is cast directly, which throws
		/// InvalidCastException if the value is of another type.
		/// </summary>
		public static explicit operator c__n_intdata_company(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray args;
				args = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_company data;
				data = new c__n_intdata_company();
				if (data.FromUnboundedAnyArray(args) > 0)
				{
					return data;
				}
				else
				{
					return null;
				}
			}
			else
			{
				return (c__n_intdata_company)v.Value;
			}
		}
	}

