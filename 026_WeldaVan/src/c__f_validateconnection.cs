/*
 * Checks a transaction and returns false only when it is valid and non-null, its SQLDBCode is
 * -308, and the application's reconnect returns 1; every other path returns true.
 */
using System;
using Sybase.PowerBuilder;

[PBGroup("f_validateconnection",PBGroupType.FUNCTION,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
internal class c__f_validateconnection : Sybase.PowerBuilder.PBFunction_Object
{
	/// <summary>
	/// Casts the argument to c__n_tr, so a transaction of another type fails the cast before any
	/// check runs.
	/// </summary>
	public static PBBoolean f_validateconnection(PBTransaction ao_tr) { return f_validateconnection((c__n_tr)ao_tr); }
	[PBFunction("f_validateconnection",new String[] {"n_tr"},PBModifier.Public,PBFunctionType.GlobalFunction)]
	public static PBBoolean f_validateconnection(c__n_tr ao_tr)
	{
		PBInt li_rtn= PBInt.DefaultValue;
		if((PBSystemFunctions.IsValid(ao_tr) & ! PBSystemFunctions.IsNull(new PBAny((PBPowerObject)((c__n_tr)PBSystemFunctions.PBCheckNull(ao_tr))))))
		{
			if((ao_tr.SQLDBCode == (PBLong)(new PBInt(- 308))))
			{
				li_rtn = ao_tr.of_getapplication().reconnect();
				if((li_rtn == new PBInt(1)))
				{
					return new PBBoolean(false);
				}
				return new PBBoolean(true);
			}
			else
			{
				return new PBBoolean(true);
			}
		}
		return new PBBoolean(true);
	}
}
