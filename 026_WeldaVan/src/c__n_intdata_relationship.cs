/*
 * Wraps the d_detail_relationship datastore for the relationships table. Rows are loaded by
 * relationship type plus from and to ids, and the relationships_from_object_id key is handled
 * here. load packs its three strings into an any array and goes through of_saferetrieve on
 * ids_data. setprimarykey returns 0 unless the datastore has a current row.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
using Sybase.PowerBuilder.WinWebDataWindowCommon;

[PBGroupAttribute("n_intdata_relationship", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intdata_relationship : c__n_internaldataobj_detail
{
	[PBFunction("setprimarykey", new string[] {"boolean"}, PBModifier.Protected, PBFunctionType.kUserFunction)]
	public override PBInt setprimarykey(PBBoolean state)
	{
		PBLong ll_null = PBLong.DefaultValue;
		PBLong ll_row = PBLong.DefaultValue;
		ll_row = ids_data.GetRow();
		if (ll_row < 1)
		{
			return 0;
		}
		else
		{
			// With state false, row 1's relationships_from_object_id is set to null. With state
			// true, the method returns -1 when ll_null is null, and 1 otherwise.
			if (!(bool)state)
			{
				ll_null.SetNull();
				((PBExtObject)ids_data.Object)[new PBString("relationships_from_object_id"), new PBUInt(1), new PBUnboundedLongArray(new PBLong[1]{new PBLong(1)})] = (PBAny)ll_null;
			}
			if ((bool)PBSystemFunctions.IsNull(ll_null) && (bool)state)
			{
				return -1;
			}
		}
		return 1;
	}

	/// <summary>
	/// Assigns args into a new unbounded any array and forwards it to the datastore's
	/// of_saferetrieve_1_1875022546, returning that result unchanged.
	/// </summary>
	public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
	{
		PBArray powerBuilderArray = new PBUnboundedAnyArray();
		powerBuilderArray.AssignFrom(args);
		PBInt pBInt = this__object.of_saferetrieve_1_1875022546(powerBuilderArray);
		return pBInt;
	}

	[PBFunction("load", new string[] {"string", "string", "string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong load(PBString relationshiptype, PBString fromid, PBString toid)
	{
		// The bounded array has bounds 1 to 3, so relationshiptype, fromid and toid become
		// retrieve arguments 1, 2 and 3 in that order.
		return of_saferetrieve_1_1875022546_1583897533(ids_data, (PBUnboundedAnyArray) new PBBoundedStringArray(
																							new PBArray.ArrayBounds(new []{1,3}, false), new PBString[3]{relationshiptype,fromid,toid}).ToUnbounded(typeof(PBAny)));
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
	
	[PBEventAttribute("constructor")]
	[PBEventToken(PBEventTokens.pbm_constructor)]
	public override PBLong constructor()
	{
		base.constructor();
		// This data object supplies the columns and retrieve arguments that load and setprimarykey
		// rely on.
		ids_data.DataObject = "d_detail_relationship";
		is_maintablename = "relationships";
		return 0;
	}
	
	public c__n_intdata_relationship()
	{ 
		_init();
	}

	public static explicit operator c__n_intdata_relationship(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray)v.Value;
			var nv = new c__n_intdata_relationship();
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
			return (c__n_intdata_relationship)v.Value;
		}
	}
}
