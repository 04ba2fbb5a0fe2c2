/*
 * Detail data object for contactauthorisation rows. The constructor sets the main table name and
 * primary key field, then points ids_data at a DataObject named from that table, so load retrieves
 * rows by limit id against that DataObject.
 */
using System;
using System.ComponentModel;
using Sybase.PowerBuilder;
[PBGroup("n_intdata_contactauthorisation", PBGroupType.Class, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class @c__n_intdata_contactauthorisation : c__n_internaldataobj_detail
{

	[PBFunction("load", new string[] { "long" }, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt load (PBLong limitid)
	{
		// The id is passed to Retrieve as a string argument; the return is Retrieve's row
		// count or error code.
		return ids_data.Retrieve(@PBSystemFunctions.String(@limitid));
	}

		[PBEvent("create")]
	override public void create ()
	{
		base.create ();
	}

	[PBEvent("destroy")]
	override public void destroy ()
	{
		base.destroy ();
	}

		[PBEvent("constructor", PBEventTokens.Script|PBEventTokens.Error)]
		override public PBLong constructor ()
		{
			PBLong returnresult = PBLong.DefaultValue;
			base.constructor();
		is_maintablename = "contactauthorisation";
		is_primarykeyfield = "limitid";
		// Built from the table name set just above, this gives "d_detail_contactauthorisation".
		ids_data.DataObject = "d_detail_" + this.is_maintablename;
		return 0;
		}

	public c__n_intdata_contactauthorisation() 
	{
		 _init();
	}
		public static explicit operator c__n_intdata_contactauthorisation(PBAny v)
		{
			// An unbounded any array is unpacked into a fresh instance, and a non-positive result
			// from FromUnboundedAnyArray yields null.
			if (v.Value is PBUnboundedAnyArray)
			{
				var pbunboundedanyarrayvalue = (PBUnboundedAnyArray)v.Value;
				c__n_intdata_contactauthorisation tmp = new c__n_intdata_contactauthorisation();
				var pbint__result = tmp.FromUnboundedAnyArray(pbunboundedanyarrayvalue);
				if (pbint__result > 0)
				{
					return tmp;
				}
				else
				{
					return null;
				}
			}
			else
			{
				// Any other value is cast directly, so a value of another type throws
				// InvalidCastException.
				return (c__n_intdata_contactauthorisation)v.Value;
			}
		}
}
