/*
 * Loads a single divisionbudget row by its budget id. The constructor names the main table and its
 * key field budgetid, and derives the DataWindow object name from the table name. load then passes
 * the id, converted to a string, as the only retrieval argument.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Inet;
using Sybase.PowerBuilder.RichTextEdit;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

	
	[Sybase.PowerBuilder.PBGroupAttribute("n_intdata_divisionbudget", Sybase.PowerBuilder.PBGroupType.ExpressionService, "", "PL\\intnlOBJ.PBL", null, "dotnetxmlapi")]
	class c__n_intdata_divisionbudget : c__n_internaldataobj_detail
	{
		[PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.InstanceFunction)]
		public virtual Sybase.PowerBuilder.PBInt load(Sybase.PowerBuilder.PBLong budgetid)
		{
			Sybase.PowerBuilder.PBInt l_ret;
			//
			l_ret=(Sybase.PowerBuilder.PBInt)ids_data.Retrieve((Sybase.PowerBuilder.PBAny)Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)budgetid), new Sybase.PowerBuilder.PBAny[0]);
			return (Sybase.PowerBuilder.PBInt)l_ret;
		}

		[PBEventAttribute("constructor"), PBEventTokenAttribute(Sybase.PowerBuilder.PBEventTokens.autocreate)]
		public override Sybase.PowerBuilder.PBLong constructor()
		{
			Sybase.PowerBuilder.PBLong l_ret;
			//
			base.constructor();
			is_maintablename = "divisionbudget";
			is_primarykeyfield = "budgetid";
			// Built from the table name set two lines above, giving "d_detail_divisionbudget", so
			// this line must follow that assignment.
			ids_data.DataObject = "d_detail_" + is_maintablename;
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
		public c__n_intdata_divisionbudget() {_init();}
		/// <summary>
		/// An unbounded any array builds a new instance from its contents, returning null when that
		/// fails; any other value is cast directly.
		/// </summary>
		public static explicit operator c__n_intdata_divisionbudget(Sybase.PowerBuilder.PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray combinedArgsArray = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_divisionbudget ret = new c__n_intdata_divisionbudget();
				if( ret.FromUnboundedAnyArray(combinedArgsArray) > 0)
					return ret;
				else
					return null;
			}
			else
				return (c__n_intdata_divisionbudget) v.Value;
		}
	}

